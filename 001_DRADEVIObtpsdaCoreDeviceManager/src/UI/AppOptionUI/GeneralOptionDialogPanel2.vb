' Lets the user turn automatic protection on or off and change its timeout and password, working
' on the shared MainModule.MyApp.AutoProtectSetting. Each change goes through a modal dialog. On
' OK, the panel reloads from the shared setting through myUpdateUI; on cancel, the checkbox is put
' back. UpdateData copies the current state into the application context Bean under the
' Autoprotect keys, but only after UpdateUI has loaded m_ProtectSetting.
Option Explicit On
Option Strict On

Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI

Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppOption.AutoProtect
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.AppOptionUI.AutoProtect
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.AppOptionUI
Public Class GeneralOptionDialogPanel2
    Implements IOptionPanel

    ''' <summary>
    ''' Holds Nothing until UpdateUI runs. UpdateData uses that to skip saving a panel that was
    ''' never loaded.
    ''' </summary>
    Private m_ProtectSetting As CProtectSetting

    Public Function UpdateData(ByVal oAppContext As Bean) As Boolean Implements IOptionPanel.UpdateData
        If m_ProtectSetting Is Nothing Then Return True

        m_ProtectSetting.UseProtect = chkPasswordLock_Acs.Checked
        ' The label is only ever set from TimeoutMinutes in myUpdateUI, so it holds integer text
        ' that Convert.ToInt32 can parse.
        m_ProtectSetting.TimeoutMinutes = System.Convert.ToInt32(lblTimeOutValue_No.Text)

        oAppContext.SetValue("AutoprotectEnable", m_ProtectSetting.UseProtect)
        ' The password is not edited on this panel; it is taken as-is from the shared setting.
        oAppContext.SetValue("AutoprotectPassword", m_ProtectSetting.Password)
        oAppContext.SetValue("AutoprotectTimeout", m_ProtectSetting.TimeoutMinutes)

        Return True
    End Function

    Public Sub UpdateUI(ByVal oAppContext As Bean) Implements IOptionPanel.UpdateUI
        Me.myUpdateUI()
    End Sub

    Private Sub myUpdateUI()
        m_ProtectSetting = MainModule.MyApp.AutoProtectSetting

        ' The handler is detached while Checked is set from stored data, so loading the panel does
        ' not open the enable or disable dialog.
        RemoveHandler Me.chkPasswordLock_Acs.CheckedChanged, AddressOf chkPasswordLock_Acs_CheckedChanged
        chkPasswordLock_Acs.Checked = m_ProtectSetting.UseProtect
        pnlProtectSetting.Enabled = chkPasswordLock_Acs.Checked
        lblTimeOutValue_No.Text = m_ProtectSetting.TimeoutMinutes.ToString()
        AddHandler Me.chkPasswordLock_Acs.CheckedChanged, AddressOf chkPasswordLock_Acs_CheckedChanged
    End Sub

    Private Sub chkPasswordLock_Acs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkPasswordLock_Acs.Click
        ' Click is raised after the checkbox has toggled and CheckedChanged has run its dialog.
        ' This handler therefore reads the final state, including a revert after a cancelled
        ' dialog.
        pnlProtectSetting.Enabled = chkPasswordLock_Acs.Checked
    End Sub

    Private Sub chkPasswordLock_Acs_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPasswordLock_Acs.CheckedChanged
        ' Turning protection on requires completing FAutoProtectSetting. On OK, the panel reloads
        ' from the shared setting.
        If chkPasswordLock_Acs.Checked Then
            Dim dlg As New FAutoProtectSetting
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                myUpdateUI()
            Else
                ' Cancelled: revert to unchecked with the handler detached, so the revert itself
                ' does not run this handler again.
                RemoveHandler chkPasswordLock_Acs.CheckedChanged, AddressOf chkPasswordLock_Acs_CheckedChanged
                chkPasswordLock_Acs.Checked = False
                AddHandler chkPasswordLock_Acs.CheckedChanged, AddressOf chkPasswordLock_Acs_CheckedChanged
            End If
            dlg.Dispose()
        Else
            ' Turning protection off requires FProtect to return OK. Only then is UseProtect
            ' cleared on the shared setting; the checkbox stays unchecked and UpdateData later
            ' saves that.
            Dim dlg As New FProtect
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                MainModule.MyApp.AutoProtectSetting.UseProtect = False
            Else
                RemoveHandler chkPasswordLock_Acs.CheckedChanged, AddressOf chkPasswordLock_Acs_CheckedChanged
                ' Cancelled: re-check the box without re-entering this handler, so protection
                ' stays on.
                chkPasswordLock_Acs.Checked = True
                AddHandler chkPasswordLock_Acs.CheckedChanged, AddressOf chkPasswordLock_Acs_CheckedChanged
            End If
            dlg.Dispose()
        End If
    End Sub

    Private Sub btnChangeTimeout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnChangeTimeout.Click
        Dim dlg As New FChangeTimeout
        ' Reload from the shared setting after OK, so the label and checkbox reflect whatever the
        ' dialog changed.
        If dlg.ShowDialog(Me) = DialogResult.OK Then myUpdateUI()
        dlg.Dispose()
    End Sub

    Private Sub bnChangePassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bnChangePassword.Click
        Dim dlg As New FChangePassword
        If dlg.ShowDialog(Me) = DialogResult.OK Then myUpdateUI()
        dlg.Dispose()
    End Sub

#Region "Sub Form Events"

    Private Sub GeneralOptionDialogPanel2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)
    End Sub

#End Region

    ''' <summary>
    ''' Always reports no error control here, and an empty message below, so this panel never blocks
    ''' the dialog with an error.
    ''' </summary>
    Public Function GetErrorControl() As System.Windows.Forms.Control Implements IOptionPanel.GetErrorControl
        Return Nothing
    End Function

    Public Function GetErrorMessage() As String Implements IOptionPanel.GetErrorMessage
        Return ""
    End Function
End Class

End Namespace
