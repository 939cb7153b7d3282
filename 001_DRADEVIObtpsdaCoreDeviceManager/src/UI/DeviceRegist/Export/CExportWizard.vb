' Runs a device export: it asks for a target file, shows the export wizard over the application's
' device list, and then writes the chosen devices to a password-encrypted file. Execute drives the
' whole flow. The wizard's results are copied into the fields, and doExport reads them, so
' doExport depends on the wizard having returned OK first.
Namespace UI.DeviceRegist.Export
Public Class CExportWizard
    Private m_FileName As String
    Private m_RegisteredDeviceList As List(Of DataContainer.BeanDefine.Bean)
    Private m_SelectedDeviceList As New Specialized.StringCollection
    Private m_Password As String
    Public Sub Execute()
        Dim strFileName As String = getFileName()

        ' If the save dialog is cancelled, getFileName returns an empty string, and the export
        ' ends before the wizard opens.
        If "".Equals(strFileName) Then
            Return
        End If
        m_RegisteredDeviceList = MainModule.MyApp.DeviceList

        Using exportWizard = New ExportDeviceWizard
        exportWizard.RegisteredDeviceList = m_RegisteredDeviceList
        exportWizard.Filename = strFileName
        If exportWizard.ShowDialog() = DialogResult.OK Then
            ' These fields must be filled before doExport, which reads all three. The file name is
            ' read back because a wizard panel can change it.
            m_SelectedDeviceList = exportWizard.SelectedDeviceList
            m_Password = exportWizard.Password
            m_FileName = exportWizard.Filename
            If Not doExport() Then
                Return
            End If
            MessageBox.Show(My.Resources.EXPORT_MESSAGE_COMPLETE, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        End Using

    End Sub

    Private Function getFileName() As String
        Dim dlg As New SaveFileDialog
        dlg.Title = My.Resources.EXPORT_MESSAGE_TITLE
        dlg.DefaultExt = "psa"
        dlg.Filter = My.Resources.EXPORT_MESSAGE_FILTER
        dlg.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        If dlg.ShowDialog() = DialogResult.Cancel Then
            Return ""
        End If
        Return dlg.FileName

    End Function

    Private Function doExport() As Boolean
        Dim selectedDeviceList = New List(Of DataContainer.BeanDefine.Bean)
        For Each device As DataContainer.BeanDefine.Bean In m_RegisteredDeviceList
            ' Devices are matched on their "Key" string, so selected keys with no registered
            ' device are ignored. The exported list keeps the registered order, not the order in
            ' which devices were selected.
            If m_SelectedDeviceList.Contains(device.GetValueAsString("Key")) Then
                selectedDeviceList.Add(device.Copy)
            End If
        Next

        Dim manager = New AppUtility.CDeviceListManager(MainModule.MyApp.AppContext, MainModule.MyApp.ManifestList)
        manager.DeviceList = selectedDeviceList
        manager.SaveAsWithCrypto(m_FileName, m_Password)
        Return True
    End Function

End Class
End Namespace
