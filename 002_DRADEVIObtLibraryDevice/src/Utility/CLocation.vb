Imports System.IO

Namespace Utility
    ''' <summary>
    ''' デバイスマネージャーのファイルの場所
    ''' </summary>
    Friend Class CLocation

        ''' <summary>
        ''' 機器リスト設定ファイルのパスを取得する.
        ''' </summary>
        ''' <returns>デバイスマネージャー(CMyApp.SaveDeviceList)が保存する DeviceList.xml のパス.</returns>
        Public Shared Function GetDataListFilePath() As String
            ' ApplicationData is the per-user roaming folder, for example
            ' C:\Users\<user>\AppData\Roaming.
            Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ' Path.Combine is nested because it takes two parts here. The result ends in
            ' ...\DRADEVIO\DeviceManager\DeviceList.xml.
            Return Path.Combine(Path.Combine(Path.Combine(appData, "DRADEVIO"), "DeviceManager"), "DeviceList.xml")
        End Function
    End Class
End Namespace
