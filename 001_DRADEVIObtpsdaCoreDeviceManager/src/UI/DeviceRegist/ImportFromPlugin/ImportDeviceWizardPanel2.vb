' A wizard step that lists devices handed over by the parent wizard, checks each one over SNMP on
' a background worker, and shows a per-row connection status. Reflesh takes the list from the
' wizard, rebuilds the grid and starts the check. DoWork queries each device and passes the result
' through Invoke to updateDeviceStatus, which finds the matching row by its "Key" value. Each
' row's Tag holds a CRowStatus whose LoadResult decides both whether Next is enabled and which
' devices the ImportedDeviceList getter returns. The Next, Back and Cancel buttons belong to the
' parent ImportDeviceWizard and are captured in Load, so Load must run before any code that
' enables or disables them.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Common

Namespace UI.DeviceRegist.ImportFromPlugin
Public Class ImportDeviceWizardPanel2
    Implements IWizardPanel
    Private m_AppContext As Bean

    ''' <summary>
    ''' Set by Reflesh or by the property setter, read by updateList to build the rows, and handed
    ''' to the worker as its argument.
    ''' </summary>
    Private m_ImportedList As List(Of Bean)

    Private m_LoadButton As Button

    Private m_BackButton As Button

    Private m_CancelButton As Button

    ''' <summary>
    ''' Built and initialised in Load; each check run converts its SettingList once into the SDK's
    ''' settings list.
    ''' </summary>
    Private m_SnmpSettingManager As Library.DeviceDiscoveryLib.DataModel.CSnmpSettingManager

    Private m_SettingFileName As String

    Public Sub New()
        ' The path is the "CoreDocumentFolder" context value joined with "\searchsetting.bin" by
        ' plain string concatenation, so the folder value must not end with a backslash.
        m_SettingFileName = MainModule.MyApp.AppContext.GetValueAsString("CoreDocumentFolder") + "\searchsetting.bin"
        InitializeComponent()
    End Sub

    Private Sub ImportDeviceWizardPanel2_Load(sender As Object, e As EventArgs) Handles Me.Load

        UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)

        ' ParentForm must be an ImportDeviceWizard that implements IWizard, or these CType casts
        ' throw InvalidCastException.
        Dim wizard As IWizard = CType(Me.ParentForm, IWizard)
        m_LoadButton = CType(Me.ParentForm, ImportDeviceWizard).btnNext
        m_BackButton = CType(Me.ParentForm, ImportDeviceWizard).btnBack
        m_CancelButton = CType(Me.ParentForm, ImportDeviceWizard).btnCancel

        m_AppContext = wizard.AppContext
        InitGrid()
        ' The manager must be initialised before the first check starts, because DoWork reads its
        ' SettingList.
        m_SnmpSettingManager = New Library.DeviceDiscoveryLib.DataModel.CSnmpSettingManager(m_SettingFileName)
        m_SnmpSettingManager.Init()
    End Sub


    Private Sub updateCountLabel()
        ' The count is the number of grid rows, so it must be refreshed after updateList.
        lblCount.Text = String.Format(My.Resources.Resources.COMMON_COUNTLABEL, DeviceDataGridView.Rows.Count)
    End Sub

    Private Sub InitGrid()
        DeviceDataGridView.Columns.Add("Status", My.Resources.Resources.DEVICE_ITEMNAME_STATUS)
        DeviceDataGridView.Columns.Add("GroupName", My.Resources.Resources.DEVICE_ITEMNAME_GROUPNAME)
        DeviceDataGridView.Columns.Add("RegistName", My.Resources.Resources.DEVICE_ITEMNAME_REGISTRATIONNAME)
        DeviceDataGridView.Columns.Add("HostAddress", My.Resources.Resources.DEVICE_ITEMNAME_HOSTADDRESS)
        DeviceDataGridView.Columns.Add("ModelName", My.Resources.Resources.DEVICE_ITEMNAME_MODELNAME)
        ' Widths are applied by index in the order the columns were added: Status 60, GroupName
        ' 100, RegistName 100, HostAddress 180, ModelName 180. InitGrid runs only from Load, and
        ' calling it again would add duplicate columns.
        Dim cellWidthList() As Integer = {60, 100, 100, 180, 180}

        For i = 0 To cellWidthList.Length - 1
            DeviceDataGridView.Columns(i).Width = cellWidthList(i)
        Next

    End Sub

    Private Sub updateList()
        ' One five-slot array (indices 0 to 4) is reused for every row, because Rows.Add copies
        ' the values into new cells.
        Dim newRowData(4) As Object
        Dim newIndex As Integer
        DeviceDataGridView.SuspendLayout()
        DeviceDataGridView.Rows.Clear()
        For Each device As Bean In m_ImportedList
            newRowData(0) = My.Resources.Resources.STATUS_WAITCONFIRM
            newRowData(1) = device.GetValue("GroupName")
            newRowData(2) = device.GetValue("RegistrationName")
            newRowData(3) = device.GetValue("HostAddress")
            newRowData(4) = device.GetValue("ModelName")

            newIndex = DeviceDataGridView.Rows.Add(newRowData)
            ' Every other method casts the row Tag to CRowStatus and reads its LoadResult and
            ' Device, so each row must get one here.
            DeviceDataGridView.Rows(newIndex).Tag = New CRowStatus(True, False, device)
        Next
        DeviceDataGridView.ResumeLayout()
    End Sub
    Private Sub updateButtonEnable()
        Dim nextButtonEnable As Boolean = False
        Dim backButtonEnable As Boolean = True
        Dim cancelButtonEnable As Boolean = True

        ' Next is enabled as soon as one row has LoadResult True, and an empty grid leaves it
        ' disabled.
        For Each rowData As DataGridViewRow In DeviceDataGridView.Rows
            Dim rowStatus As CRowStatus = rowData.Tag
            If rowStatus.LoadResult Then
                nextButtonEnable = True
                Exit For
            End If

        Next
        ' While the check runs, all three wizard buttons are disabled, whatever the loop found.
        If OnlineCheckBackgroundWorker.IsBusy Then
            nextButtonEnable = False
            backButtonEnable = False
            cancelButtonEnable = False
        End If
        m_LoadButton.Enabled = nextButtonEnable
        m_BackButton.Enabled = backButtonEnable
        m_CancelButton.Enabled = cancelButtonEnable
    End Sub
    Private Sub DeviceDataGridView_CellMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DeviceDataGridView.CellMouseUp
        updateButtonEnable()
    End Sub

    Private Sub DeviceDataGridView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DeviceDataGridView.KeyUp
        updateButtonEnable()
    End Sub

    Public Property ImportedDeviceList() As System.Collections.Generic.List(Of DRADEVIO.bt.psda.Core.DataContainer.BeanDefine.Bean) Implements IWizardPanel.ImportedDeviceList
        Get
            ' Returns copies of only the devices whose check succeeded, in grid order. Failed or
            ' unchecked rows are left out. The setter only stores the list, and the grid is
            ' rebuilt only by Reflesh.
            Dim list As New List(Of Bean)
            For Each rowData As DataGridViewRow In DeviceDataGridView.Rows
                Dim rowStatus As CRowStatus = rowData.Tag
                If rowStatus.LoadResult Then
                    list.Add(rowStatus.Device.Copy())
                End If
            Next
            Return list
        End Get
        Set(value As System.Collections.Generic.List(Of DRADEVIO.bt.psda.Core.DataContainer.BeanDefine.Bean))
            m_ImportedList = value
        End Set
    End Property

    Public Sub Reflesh() Implements IWizardPanel.Reflesh
        Dim wizard As IWizard = CType(Me.ParentForm, IWizard)

        ' Order matters: build the rows first, then set the buttons and count, and only then start
        ' the check that updates those rows.
        m_ImportedList = wizard.ImportedDeviceList

        updateList()
        updateButtonEnable()
        updateCountLabel()
        startConnectDevice()
    End Sub

    Private Sub startConnectDevice()
        btnReflesh.Enabled = False
        btnAbort.Enabled = True
        m_BackButton.Enabled = False
        m_LoadButton.Enabled = False
        m_CancelButton.Enabled = False

        ' Every row is reset to waiting with LoadResult False, so a rerun keeps no success from an
        ' earlier run.
        For Each rowData As DataGridViewRow In DeviceDataGridView.Rows
            Dim rowStatus As CRowStatus = rowData.Tag
            rowStatus.LoadResult = False
            rowData.Cells(0).Value = My.Resources.Resources.STATUS_WAITCONFIRM
        Next
        ' btnReflesh stays disabled from here until RunWorkerCompleted re-enables it.
        OnlineCheckBackgroundWorker.RunWorkerAsync(m_ImportedList)
    End Sub


    Private Sub btnReflesh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReflesh.Click
        startConnectDevice()
    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        ' CancelAsync only sets CancellationPending. DoWork checks it before each device, so the
        ' current SNMP query still finishes, and the wizard buttons stay disabled until
        ' RunWorkerCompleted.
        If OnlineCheckBackgroundWorker.IsBusy Then
            OnlineCheckBackgroundWorker.CancelAsync()
        End If
        btnAbort.Enabled = False
        updateButtonEnable()
    End Sub

    Private Sub OnlineCheckBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles OnlineCheckBackgroundWorker.DoWork

        Dim GetOnlineStatusTool As New DRADEVIO.bt.psa.v3.Library.Sdk2Snmp.CGetMibValueForImport
        Dim newSNMP As DRADEVIO.bt.psda.Core.Library.SnmpLib.CSNMPDevice = Nothing

        Try
            GetOnlineStatusTool.SnmpSettingList = DataConvert.CSnmpDeviceConverter.DiscoverSettingListToSdkSettingList(m_SnmpSettingManager.SettingList)
            Dim importList As List(Of Bean) = CType(e.Argument, System.Collections.Generic.List(Of DRADEVIO.bt.psda.Core.DataContainer.BeanDefine.Bean))
            For Each item As Bean In importList
                Dim deviceIsOnline As Boolean = False
                Try
                Dim snmpBean As Bean
                ' The copy is only read for conversion. A missing "SNMP" value or any failure in
                ' this block is caught below and marks the device offline.
                snmpBean = item.GetValueAsBean("SNMP").Copy()

                ' Return ends DoWork with e.Cancel set, so the remaining devices get no status
                ' update.
                If OnlineCheckBackgroundWorker.CancellationPending Then
                    e.Cancel = True
                    Return
                End If

                GetOnlineStatusTool.SnmpSetting = DataConvert.CSnmpDeviceConverter.SnmpBeanToSnmpSetting(snmpBean)
                newSNMP = GetOnlineStatusTool.GetSnmpDevice(Convert.ToString(item.GetValue("HostAddress")), False)
                ' A device counts as online only when a device object came back and its SysOID is
                ' set.
                If (newSNMP Is Nothing) OrElse (newSNMP.SysOID Is Nothing) Then
                    'デバイスがオフライン
                    deviceIsOnline = False
                Else
                    'デバイスがオンライン
                    deviceIsOnline = True
                    ' The SNMP result is written into item, and the OpenAPI version lookup then
                    ' works on that same item. An exception from either one marks the device
                    ' offline.
                    DataConvert.CSnmpDeviceConverter.SnmpToBean(newSNMP, item)

                    ComControl.CGetOpenApiVersion.GetOpenApiVersion(item)
                End If
                Catch ex As Exception
                    deviceIsOnline = False
                End Try
                ' Invoke runs updateDeviceStatus on the UI thread and waits for it. While the
                ' panel is hidden the update is skipped, so its rows keep their previous status.
                If Me.Visible Then
                    Me.Invoke(New updateDeviceStatusDelegate(AddressOf updateDeviceStatus), item, deviceIsOnline)
                End If
            Next
        Catch ex As Exception
            ' Rethrowing ends the run, and the exception reaches RunWorkerCompleted as e.Error.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Rows are matched by the string "Key" value, and every row with an equal key is updated. On
    ''' success, the ModelName column is refreshed from the data just written into the device.
    ''' </summary>
    Private Sub updateDeviceStatus(ByVal info As Bean, ByVal isSuccess As Boolean)
        For Each rowData As DataGridViewRow In DeviceDataGridView.Rows
            Dim rowStatus As CRowStatus = rowData.Tag
            Dim infoKey As String = info.GetValueAsString("Key")
            Dim rowKey As String = rowStatus.Device.GetValueAsString("Key")
            If infoKey.Equals(rowKey) Then
                If isSuccess Then
                    rowStatus.LoadResult = True
                    rowData.Cells(0).Value = My.Resources.Resources.STATUS_CONNECT_OK
                    rowData.Cells(4).Value = info.GetValueAsString("ModelName")
                Else
                    rowStatus.LoadResult = False
                    rowData.Cells(0).Value = My.Resources.Resources.STATUS_CONNECT_ERROR
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' The signature matches updateDeviceStatus so DoWork can pass it to Invoke.
    ''' </summary>
    Private Delegate Sub updateDeviceStatusDelegate(ByVal Info As Bean, ByVal isSuccess As Boolean)

    ''' <summary>
    ''' Runs on the UI thread after the worker finishes, is cancelled or fails. IsBusy is already
    ''' false, so Back and Cancel come back on, and Next does too if any row succeeded.
    ''' </summary>
    Private Sub OnlineCheckBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles OnlineCheckBackgroundWorker.RunWorkerCompleted
        btnReflesh.Enabled = True
        btnAbort.Enabled = False
        updateButtonEnable()
    End Sub
End Class
End Namespace
