' Shows a list of devices to import in a grid and checks each one over SNMP on a background worker
' before the wizard may go on. Reflesh takes the list from the parent wizard, rebuilds the rows
' and starts the worker. The worker queries each device, updates its bean from the reply and sends
' the result back to the UI thread, where the row with the same Key gets its status. Each row's
' Tag holds a CRowStatus whose LoadResult decides both whether Next is enabled and what
' ImportedDeviceList returns.
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.ImportFromPlugin
Namespace UI.DeviceRegist.Import
Public Class ImportDeviceWizardPanel2
    Implements IWizardPanel
    Dim m_AppContext As DataContainer.BeanDefine.Bean

    Private m_ImportedList As List(Of DataContainer.BeanDefine.Bean)
    Private m_LoadButton As Button
    Private m_BackButton As Button
    Private m_CancelButton As Button
    ''' <summary>
    ''' Built in the Load handler from the settings file named below; the worker hands its
    ''' SettingList to the SNMP client once per run.
    ''' </summary>
    Private m_SnmpSettingManager As Library.DeviceDiscoveryLib.DataModel.CSnmpSettingManager
    ''' <summary>
    ''' Used with Invoke so that the worker thread can update grid rows on the UI thread.
    ''' </summary>
    Private Delegate Sub updateDeviceStatusDelegate(ByVal info As DataContainer.BeanDefine.Bean, ByVal isSuccess As Boolean)
    ''' <summary>
    ''' The path is computed when the panel is constructed, from the app context's core document
    ''' folder.
    ''' </summary>
    Private m_SettingFileName As String = MyApp.AppContext.GetValueAsString("CoreDocumentFolder") + "\searchsetting.bin"
    ''' <summary>
    ''' The address setting names, in order of preference; refilled before each run and read by the
    ''' worker thread.
    ''' </summary>
    Private m_AddressNameList() As String
    ''' <summary>
    ''' The parent form must be an ImportDeviceWizard that also implements IWizard, because the
    ''' wizard's Next, Back and Cancel buttons are taken from it here.
    ''' </summary>
    Private Sub ImportDeviceWizardPanel2_Load(sender As Object, e As EventArgs) Handles Me.Load
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
        Utility.UIUtility.CCommonUI.InitLabel(New Control() {lblDeviceList}, Nothing)

        Dim frame As IWizard = CType(Me.ParentForm, IWizard)

        m_LoadButton = CType(Me.ParentForm, ImportDeviceWizard).btnNext
        m_BackButton = CType(Me.ParentForm, ImportDeviceWizard).btnBack
        m_CancelButton = CType(Me.ParentForm, ImportDeviceWizard).btnCancel
        m_AppContext = frame.AppContext
        InitGrid()

        m_SnmpSettingManager = New Library.DeviceDiscoveryLib.DataModel.CSnmpSettingManager(m_SettingFileName)
        m_SnmpSettingManager.Init()
    End Sub
    '-----------------------------------------------------------------------
    'この画面に表示されているデバイスの数を設定するメソッド
    '-----------------------------------------------------------------------
    Private Sub updateCountLabel()
        ' Counts every row shown, whether or not its check succeeded.
        lblCount.Text = String.Format(My.Resources.COMMON_COUNTLABEL, Me.DeviceDataGridView.Rows.Count)
    End Sub

    '-----------------------------------------------------------------------
    'この画面のデータグリッドの初期化(ヘッダ名称の設定)
    '-----------------------------------------------------------------------
    Private Sub InitGrid()
        Me.DeviceDataGridView.Columns.Add("Status", My.Resources.DEVICE_ITEMNAME_STATUS)
        Me.DeviceDataGridView.Columns.Add("GroupName", My.Resources.DEVICE_ITEMNAME_GROUPNAME)
        Me.DeviceDataGridView.Columns.Add("RegistName", My.Resources.DEVICE_ITEMNAME_REGISTRATIONNAME)
        Me.DeviceDataGridView.Columns.Add("HostAddress", My.Resources.DEVICE_ITEMNAME_HOSTADDRESS)
        Me.DeviceDataGridView.Columns.Add("ModelName", My.Resources.DEVICE_ITEMNAME_MODELNAME)

        ' Widths match the five columns above by index, so adding a column means adding a width
        ' here.
        Dim cellWidthList() As Integer = New Integer() {60, 100, 100, 180, 180}
        For cellIndex As Integer = 0 To cellWidthList.Length - 1
            Me.DeviceDataGridView.Columns(cellIndex).Width = cellWidthList(cellIndex)
        Next
    End Sub

    '-----------------------------------------------------------------------
    'この画面のデータグリッドの初期化と表示データの設定
    '-----------------------------------------------------------------------
    Private Sub updateList()
        ' One array is reused for every row, because Rows.Add copies the values into the new row's
        ' cells.
        Dim rowInfoList = New Object() {Nothing, Nothing, Nothing, Nothing, Nothing}
        Me.DeviceDataGridView.SuspendLayout()
        Me.DeviceDataGridView.Rows.Clear()
        For Each device As DataContainer.BeanDefine.Bean In Me.m_ImportedList
            rowInfoList(0) = My.Resources.STATUS_WAITCONFIRM
            rowInfoList(1) = device.GetValue("GroupName")
            rowInfoList(2) = device.GetValue("RegistrationName")
            rowInfoList(3) = device.GetValue("HostAddress")
            rowInfoList(4) = device.GetValue("ModelName")
            Dim index As Integer = Me.DeviceDataGridView.Rows.Add(rowInfoList)
            ' The Tag links the row to its bean; updateButtonEnable, ImportedDeviceList and
            ' updateDeviceStatus all read it back from here.
            Me.DeviceDataGridView.Rows(index).Tag = New CRowStatus(True, False, device)
        Next
        Me.DeviceDataGridView.ResumeLayout()
    End Sub
    '-----------------------------------------------------------------------
    'このUCの下部固定位置に存在するボタンのEnable状態を設定するメソッド
    '-----------------------------------------------------------------------
    Private Sub updateButtonEnable()
        Dim ableToLoad As Boolean = True
        Dim ableToBack As Boolean = True
        Dim ableToCancel As Boolean = True
        ' Next is disabled if any selected row has not loaded; for example, two selected rows with
        ' one failure disable it, and with no selection it stays enabled.
        For Each row As DataGridViewRow In Me.DeviceDataGridView.SelectedRows
            Dim selectedRowStatus As CRowStatus = CType(row.Tag, CRowStatus)
            If selectedRowStatus.LoadResult = False Then
                ableToLoad = False
                Exit For
            End If
        Next
        ' All three wizard buttons stay disabled while a check is running.
        If OnlineCheckBackgroundWorker.IsBusy Then
            ableToLoad = False
            ableToBack = False
            ableToCancel = False
        End If
        m_LoadButton.Enabled = ableToLoad
        m_BackButton.Enabled = ableToBack
        m_CancelButton.Enabled = ableToCancel
    End Sub

    Private Sub DeviceDataGridView_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DeviceDataGridView.CellMouseUp
        updateButtonEnable()
    End Sub

    Private Sub DeviceDataGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles DeviceDataGridView.KeyUp
        updateButtonEnable()
    End Sub

    '-----------------------------------------------------------------------
    'この画面にデータを設定するメソッド
    '-----------------------------------------------------------------------
    Public Property ImportedDeviceList() As List(Of DataContainer.BeanDefine.Bean) Implements IWizardPanel.ImportedDeviceList
        Get
            ' Only rows whose check succeeded are returned, in grid order, each as Copy() of its
            ' bean.
            Dim result = New List(Of DataContainer.BeanDefine.Bean)
            For Each row As DataGridViewRow In Me.DeviceDataGridView.Rows
                Dim rowStatus As CRowStatus = CType(row.Tag, CRowStatus)
                If rowStatus.LoadResult Then
                    result.Add(rowStatus.Device.Copy())
                End If
            Next
            Return result
        End Get
        Set(value As List(Of DataContainer.BeanDefine.Bean))
            ' Only stores the list; the grid is rebuilt by Reflesh, which takes the list from the
            ' wizard instead.
            Me.m_ImportedList = value
        End Set
    End Property

    '-----------------------------------------------------------------------
    'この画面を再表示するメソッド
    'キャンセル、戻るボタンで次の画面から遷移した際にコールされる
    '-----------------------------------------------------------------------
    Public Sub Reflesh() Implements IWizardPanel.Reflesh
        ' Any list given through the setter is replaced by the wizard's list here.
        Dim frame As IWizard = CType(Me.ParentForm, IWizard)
        Me.m_ImportedList = frame.ImportedDeviceList
        updateList()
        updateButtonEnable()
        updateCountLabel()
        ' The grid must be rebuilt first, because the check resets and reads the rows' Tags.
        startConnectDevice()
    End Sub
    ''' <summary>
    ''' Disables navigation, resets every row to waiting, and then runs the worker over the same
    ''' list that built the rows.
    ''' </summary>
    Private Sub startConnectDevice()
        btnReflesh.Enabled = False
        btnAbort.Enabled = True
        m_BackButton.Enabled = False
        m_LoadButton.Enabled = False
        m_CancelButton.Enabled = False

        For Each row As DataGridViewRow In Me.DeviceDataGridView.Rows
            Dim item As CRowStatus = CType(row.Tag, CRowStatus)
            '検出状態初期化
            item.LoadResult = False
            row.Cells(0).Value = My.Resources.STATUS_WAITCONFIRM
        Next
        ' Read again on every run, so "a;b" gives {"a", "b"} and a changed setting applies on
        ' retry.
        m_AddressNameList = MyApp.AppContext.GetValueAsString("DeviceRegistAddressOrder").Split(";"c)


        ' RunWorkerAsync throws if the worker is still busy; the retry button is disabled while a
        ' run is in progress.
        Me.OnlineCheckBackgroundWorker.RunWorkerAsync(m_ImportedList)
    End Sub
    '操作パネルのエラーからのリトライボタンイベント
    Private Sub btnReflesh_Click(sender As Object, e As EventArgs) Handles btnReflesh.Click
        startConnectDevice()
    End Sub
    '操作パネルの中断ボタン
    Private Sub btnAbort_Click(sender As Object, e As EventArgs) Handles btnAbort.Click
        If Me.OnlineCheckBackgroundWorker.IsBusy Then
            ' Only sets a flag; the worker sees it before each device and each address name, so a
            ' query already running still finishes.
            Me.OnlineCheckBackgroundWorker.CancelAsync()

        End If
        btnAbort.Enabled = False

        ' IsBusy is usually still true here, so the buttons stay disabled until RunWorkerCompleted
        ' checks them again.
        updateButtonEnable()
    End Sub

    Private Sub OnlineCheckBackgroundWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles OnlineCheckBackgroundWorker.DoWork
        Dim snmp As New DRADEVIO.bt.psa.v3.Library.Sdk2Snmp.CGetMibValueForImport
        Dim dev As DRADEVIO.bt.psda.Core.Library.SnmpLib.CSNMPDevice = Nothing
        Try
            Dim list As List(Of DataContainer.BeanDefine.Bean) = CType(e.Argument, List(Of DataContainer.BeanDefine.Bean))
            ' The discovery settings are converted once for the whole run.
            snmp.SnmpSettingList = Utility.DataConvert.CSnmpDeviceConverter.DiscoverSettingListToSdkSettingList(m_SnmpSettingManager.SettingList)
            Dim beansnmp As DataContainer.BeanDefine.Bean
            For Each info As DataContainer.BeanDefine.Bean In list
                dev = Nothing
                Dim isSuccess As Boolean
                Try
                ' Each device is queried with its own SNMP settings, taken from a copy of its
                ' "SNMP" sub-bean.
                beansnmp = info.GetValueAsBean("SNMP").Copy()
                snmp.SnmpSetting = Utility.DataConvert.CSnmpDeviceConverter.SnmpBeanToSnmpSetting(beansnmp)
                If OnlineCheckBackgroundWorker.CancellationPending Then
                    e.Cancel = True
                    Return
                End If
                ' Tries HostAddress, then IPv4, IPv6Local and IPv6Global, and stops at the first
                ' address that returns a device.
                dev = snmp.GetSnmpDevice(Convert.ToString(info.GetValue("HostAddress")), False)

                If dev Is Nothing Then
                    dev = snmp.GetSnmpDevice(Convert.ToString(info.GetValue("IPv4")), False)
                End If
                If dev Is Nothing Then
                    dev = snmp.GetSnmpDevice(Convert.ToString(info.GetValue("IPv6Local")), False)
                End If
                If dev Is Nothing Then
                    dev = snmp.GetSnmpDevice(Convert.ToString(info.GetValue("IPv6Global")), False)
                End If
                ' A device that answers without a SysOID counts as failed.
                If dev Is Nothing OrElse dev.SysOID Is Nothing Then
                    isSuccess = False
                Else
                    isSuccess = True

                    Utility.DataConvert.CSnmpDeviceConverter.SnmpToBean(dev, info)
                    ' The first configured name whose value is non-empty and is accepted by
                    ' UpdateHostAddress becomes the host address; the rest are skipped.
                    For Each name As String In m_AddressNameList
                        If OnlineCheckBackgroundWorker.CancellationPending Then
                            e.Cancel = True
                            Return
                        End If
                        Dim addresss As String = info.GetValueAsString(name)
                        If Not addresss Is Nothing AndAlso Not "".Equals(addresss) _
                            AndAlso Utility.ComControl.CHostAddressCheck.UpdateHostAddress(info, addresss) Then
                            Exit For
                        End If
                    Next

                    Utility.ComControl.CGetOpenApiVersion.GetOpenApiVersion(info)
                End If
                Catch
                    isSuccess = False
                End Try
                ' Invoke waits until the UI thread has updated the row; while the panel is hidden,
                ' no row is updated.
                If Me.Visible Then Me.Invoke(New updateDeviceStatusDelegate(AddressOf updateDeviceStatus), info, isSuccess)

            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Runs on the UI thread and applies the result to every row whose bean has the same Key as the
    ''' checked bean.
    ''' </summary>
    Private Sub updateDeviceStatus(ByVal info As DataContainer.BeanDefine.Bean, ByVal isSuccess As Boolean)
        Dim item As CRowStatus
        Dim infoKey As String
        Dim rowKey As String
        For Each row As DataGridViewRow In Me.DeviceDataGridView.Rows
            item = CType(row.Tag, CRowStatus)
            infoKey = info.GetValueAsString("Key")

            rowKey = item.Device.GetValueAsString("Key")
            If infoKey.Equals(rowKey) Then
                If isSuccess Then
                    item.LoadResult = True
                    row.Cells(0).Value = My.Resources.STATUS_CONNECT_OK
                    ' On success the model name column shows the model from the checked bean,
                    ' which the SNMP reply may have updated.
                    row.Cells(4).Value = info.GetValueAsString("ModelName")
                Else
                    item.LoadResult = False
                    row.Cells(0).Value = My.Resources.STATUS_CONNECT_ERROR
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after a run finishes or is cancelled; IsBusy is now false, so the
    ''' buttons are checked again against the row results.
    ''' </summary>
    Private Sub OnlineCheckBackgroundWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles OnlineCheckBackgroundWorker.RunWorkerCompleted
        btnReflesh.Enabled = True
        btnAbort.Enabled = False
        updateButtonEnable()

    End Sub

End Class
End Namespace
