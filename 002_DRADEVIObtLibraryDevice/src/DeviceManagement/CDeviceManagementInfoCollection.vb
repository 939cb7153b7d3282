Imports System.IO
Imports System.Xml.Linq
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace DeviceManagement
    ''' <summary>
    ''' 機器管理データの一覧
    ''' </summary>
    Public Class CDeviceManagementInfoCollection
        Inherits List(Of CDeviceManagementInfo)

        ''' <summary>
        ''' 機器リスト設定ファイルを読んで一覧を作る.
        ''' </summary>
        ''' <param name="filePath">デバイスマネージャーの機器リスト設定ファイル(&lt;DeviceList&gt;の下に機器ごとの&lt;Bean&gt;).</param>
        ''' <returns>機器管理データの一覧. ファイルが無ければ空.</returns>
        Public Shared Function CreateInstance(ByVal filePath As String) As CDeviceManagementInfoCollection
            Dim ret As New CDeviceManagementInfoCollection
            ' A missing file gives an empty collection instead of an exception.
            If File.Exists(filePath) Then
                ' Only direct Bean children of the root are read, each becoming one entry in file
                ' order. Malformed XML makes Load throw.
                For Each e As XElement In XElement.Load(filePath).Elements("Bean")
                    ret.Add(New CDeviceManagementInfo(Bean.FromXml(e)))
                Next
            End If
            Return ret
        End Function
    End Class
End Namespace
