' Holds the state of one row of the import list: its device, whether it is ticked, whether it
' matches a device already registered, and a load result. CUtility.ShowDeviceList builds one per
' device with IsSelected set to the opposite of IsRegistered, so registered devices start
' unticked. CUtility.GetSelectedDeviceList reads IsSelected to collect the devices to import.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.ImportFromPlugin
    ''' <summary>
    '''行の状態を管理する為のクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CRowStatus
        ''' <summary>
        '''行が選択されているか
        ''' </summary>
        ''' <remarks></remarks>
        Private m_IsSelected As Boolean
        ''' <summary>
        '''行が登録されているか
        ''' </summary>
        ''' <remarks></remarks>
        Private m_IsRegistered As Boolean

        ''' <summary>
        ''' 行の機器情報
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Device As Bean
        ''' <summary>
        '''読み込みに成功したか
        ''' </summary>
        ''' <remarks></remarks>
        Private m_LoadResult As Boolean


        ''' <summary>
        ''' LoadResult is not set here, so it starts as False until its setter is called.
        ''' </summary>
        Public Sub New(ByVal _isSelected As Boolean, ByVal _IsRegistered As Boolean, ByVal _device As Bean)
            Me.m_IsSelected = _isSelected
            Me.m_IsRegistered = _IsRegistered
            Me.m_Device = _device
        End Sub

        ''' <summary>
        '''行が選択されているか
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsSelected() As Boolean
            Get
                ' GetSelectedDeviceList returns only the rows where this is True.
                Return Me.m_IsSelected
            End Get
            Set(ByVal value As Boolean)
                m_IsSelected = value
            End Set
        End Property

        ''' <summary>
        '''行が読込済みであるか
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsRegistered() As Boolean
            Get
                ' ShowDeviceList sets this to True when CUtility.IsDuplicate finds a registered
                ' device that shares MacAddress, HostAddress or IPv4 with this row's device.
                Return Me.m_IsRegistered
            End Get
            Set(ByVal value As Boolean)
                m_IsRegistered = value
            End Set
        End Property

        ''' <summary>
        '''機器情報
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Device() As Bean
            Get
                ' The Bean passed to the constructor is kept as is, and GetSelectedDeviceList
                ' calls Copy() on it when it collects the devices to import.
                Return Me.m_Device
            End Get
            Set(ByVal value As Bean)
                m_Device = value
            End Set
        End Property

        ''' <summary>
        '''読込結果
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LoadResult() As Boolean
            Get
                Return Me.m_LoadResult
            End Get
            Set(ByVal value As Boolean)
                m_LoadResult = value
            End Set
        End Property

    End Class
End Namespace
