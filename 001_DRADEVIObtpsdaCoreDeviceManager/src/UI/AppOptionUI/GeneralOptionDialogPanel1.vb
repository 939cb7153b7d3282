' Shows and saves the general options: a tray-minimize flag kept in the application context Bean,
' and an online device-list check with its interval, kept in the CRegistry store opened with
' "onlinecheck". UpdateUI fills the controls from both stores and sets m_Showed. UpdateData writes
' the controls back, but only after that has happened. The interval combo lists 1, 2, 3, 5 and 10
' minutes while the store holds seconds, so initInterValCombo, updateGuiValueToReg and
' getValueAsMinutesIndex must keep the same five positions. The combo needs its items, which are
' added on Load, before UpdateUI can select one.
Option Explicit On
Option Strict On

Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility

Namespace UI.AppOptionUI

Public Class GeneralOptionDialogPanel1
    Implements IOptionPanel

#Region "Declarations"

    ''' <summary>
    ''' Stays False until UpdateUI has filled the controls. While it is False, UpdateData leaves
    ''' both stores alone, so the controls' default values never overwrite saved settings.
    ''' </summary>
    Private m_Showed As Boolean = False

#End Region

    Public Function UpdateData(ByVal oAppContext As Bean) As Boolean Implements IOptionPanel.UpdateData
        If Not m_Showed Then
            Return True
        End If

        oAppContext.SetValue("MinimizeToTaskTray", ShowOnlyTaskTrayCheckBox.Checked)

        updateGuiValueToReg()
        Return True
    End Function

    Public Sub UpdateUI(ByVal oAppContext As Bean) Implements IOptionPanel.UpdateUI
        m_Showed = True
        ShowOnlyTaskTrayCheckBox.Checked = oAppContext.GetValueAsBoolean("MinimizeToTaskTray")

        updateCurrentValueToGui()
    End Sub

    Public Function GetErrorControl() As System.Windows.Forms.Control Implements IOptionPanel.GetErrorControl
        Return Nothing
    End Function

    Public Function GetErrorMessage() As String Implements IOptionPanel.GetErrorMessage
        Return ""
    End Function

    Private Sub GeneralOptionDialogPanel1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)
        initInterValCombo()
    End Sub

    Private Sub initInterValCombo()
        Dim message As String = "{0} " & My.Resources.UI_AppOptionUI_GeneralOptionDialogPanel2_pnlProtectSetting_Label2
        ' Minutes shown to the user. Position N here pairs with intervalSeconds(N) in
        ' updateGuiValueToReg; for example, index 3 is "5" and is stored as 300 seconds.
        Dim items As String() = New String() {"1", "2", "3", "5", "10"}
        UpdateIntervalComboBox.Items.Clear()
        For cnt As Integer = 0 To items.Length - 1
            UpdateIntervalComboBox.Items.Add(String.Format(message, items(cnt)))
        Next

    End Sub

    Private Sub updateCurrentValueToGui()
        Dim reg As New Utility.CRegistry("onlinecheck")
        Dim Value_docheck As Object = reg.GetValue("docheck")
        Dim Value_interval As Object = reg.GetValue("interval")

        ' Selecting an index needs the items added by initInterValCombo. A missing or unreadable
        ' interval selects the 1-minute entry.
        UpdateIntervalComboBox.SelectedIndex = getValueAsMinutesIndex(Value_interval)
        UpdateDeviceListCheckBox.Checked = getValueAsBool(Value_docheck)

    End Sub

    Private Sub updateGuiValueToReg()
        Dim reg As New Utility.CRegistry("onlinecheck")
        Dim intervalSeconds As Integer() = New Integer() {60, 120, 180, 300, 600}

        reg.SetValue("docheck", UpdateDeviceListCheckBox.Checked)
        Dim selectedIndex As Integer = UpdateIntervalComboBox.SelectedIndex
        ' SelectedIndex is 0 to 4 here because UpdateUI set it before m_Showed allowed this call.
        ' For example, the "10" entry at index 4 stores 600.
        reg.SetValue("interval", intervalSeconds(selectedIndex))

    End Sub

    Private Function getValueAsBool(ByVal target As Object) As Boolean
        Try
            If target Is Nothing Then Return False
            Dim str_value As String = Convert.ToString(target)
            ' Any text that Boolean.TryParse does not accept counts as off, as do an empty value
            ' and a missing value. Accepted text includes "True" and "false".
            If str_value.Length = 0 Then Return False

            Dim value As Boolean
            If Boolean.TryParse(str_value, value) Then
                Return value
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function getValueAsMinutesIndex(ByVal target As Object) As Integer
        Try
            If target Is Nothing Then Return 0
            Dim str_value As String = Convert.ToString(target)
            If str_value.Length = 0 Then Return 0
            Dim value As Integer = 0
            If Integer.TryParse(str_value, value) Then
                ' Rounds up to the next listed interval. For example, 200 seconds gives index 3 (5
                ' minutes), zero or a negative value gives 0, and anything above 600 is capped at
                ' index 4.
                If value <= 60 Then
                    Return 0
                ElseIf value <= 120 Then
                    Return 1
                ElseIf value <= 180 Then
                    Return 2
                ElseIf value <= 300 Then
                    Return 3
                ElseIf value <= 600 Then
                    Return 4
                ElseIf value > 600 Then
                    Return 4
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub UpdateDeviceListCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateDeviceListCheckBox.CheckedChanged
        ' The interval only matters while the online check is on, so the combo is greyed out when
        ' the box is unchecked.
        UpdateIntervalComboBox.Enabled = UpdateDeviceListCheckBox.Checked
    End Sub

End Class

End Namespace
