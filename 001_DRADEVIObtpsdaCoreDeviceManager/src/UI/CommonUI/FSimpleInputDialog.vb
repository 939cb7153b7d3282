Namespace UI.CommonUI

''' <summary>
''' 入力欄を縦に並べ OK/キャンセルを持つ小さなダイアログの土台 (FProtect, 画面保護の設定画面, FEditGroup)。
''' OK ボタンで ValidateInput が True を返したときだけ DialogResult.OK で閉じる。
''' </summary>
Public Class FSimpleInputDialog
    Inherits Form

    ''' <summary>
    ''' WithEvents lets btnOK_Click in this class handle the button. Subclasses change behaviour by
    ''' overriding ValidateInput, not by handling the click.
    ''' </summary>
    Protected WithEvents btnOK As New Button
    Protected btnCancel As New Button
    ''' <summary>
    ''' The table has two columns, and added controls fill row by row. Each AddRow therefore fills
    ''' exactly one row with a caption and an input.
    ''' </summary>
    Private m_Table As New TableLayoutPanel

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        ' The form grows and shrinks to fit the table, so no size is set here.
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.Text = Application.ProductName

        m_Table.ColumnCount = 2
        m_Table.AutoSize = True
        m_Table.Padding = New Padding(8)
        m_Table.Dock = DockStyle.Fill
        Me.Controls.Add(m_Table)

        btnOK.Name = "btnOK"
        btnOK.Text = "OK"
        btnCancel.Name = "btnCancel"
        btnCancel.Text = "Cancel"
        ' Cancel closes directly through its DialogResult. OK has none and closes only through
        ' btnOK_Click.
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    ''' <summary>見出しと入力欄を一行追加する</summary>
    Protected Sub AddRow(ByVal caption As String, ByVal input As Control)
        m_Table.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        ' Every input is forced to a width of 200, whatever width it had before.
        input.Width = 200
        m_Table.Controls.Add(input)
    End Sub

    ''' <summary>パスワード入力欄を作る</summary>
    Protected Shared Function NewPasswordBox(ByVal name As String) As TextBox
        Return New TextBox With {.Name = name, .UseSystemPasswordChar = True}
    End Function

    ''' <summary>
    ''' Subclass constructors call AddRow after this base constructor runs, so the buttons are added
    ''' here at load time to land in the last row. The empty Label fills the caption column, which
    ''' puts the buttons in the second column.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right}
        buttons.Controls.AddRange(New Control() {btnOK, btnCancel})
        m_Table.Controls.Add(New Label)
        m_Table.Controls.Add(buttons)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>入力を確かめて反映する。False なら閉じない。</summary>
    Protected Overridable Function ValidateInput() As Boolean
        ' The base version accepts everything.
        Return True
    End Function

    ''' <summary>入力エラーを表示して、その欄にフォーカスを移す</summary>
    Protected Function ShowInputError(ByVal message As String, ByVal target As Control) As Boolean
        MessageBox.Show(Me, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ' Always returns False, so callers can write Return ShowInputError(...).
        target.Focus()
        Return False
    End Function

    ''' <summary>新しいパスワードとその確認を確かめる (空でなく、二つが同じ)</summary>
    Protected Function ValidateNewPassword(ByVal password As TextBox, ByVal confirm As TextBox) As Boolean
        ' An empty password is checked first and puts focus on the password box. A mismatch, such
        ' as "abc" and "abd", puts focus on the confirmation box. A whitespace-only password
        ' passes both checks.
        If password.Text.Length = 0 Then Return ShowInputError(My.Resources.COMMON_INPUTERROR_REQUIRED, password)
        If password.Text <> confirm.Text Then Return ShowInputError(My.Resources.COMMON_INPUTERROR_PASSWORD_NOTSAME, confirm)
        Return True
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' A False result keeps the dialog open. Any message comes from ValidateInput itself.
        If ValidateInput() Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

End Class

''' <summary>
''' パスワードロック: 画面保護のパスワードを入力させる。正しいときだけ OK。
''' ロック画面 (起動時・無操作時) は結果を見ないので、正しいパスワード以外では閉じない。
''' </summary>
Public Class FProtect
    Inherits FSimpleInputDialog

    Friend txtPassword As TextBox = NewPasswordBox("txtPassword")

    Public Sub New()
        AddRow("Password:", txtPassword)
        ' Hiding Cancel, clearing CancelButton so Esc does nothing, and removing the control box
        ' leave OK as the only way out for the user.
        btnCancel.Visible = False
        Me.CancelButton = Nothing
        Me.ControlBox = False
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Only user-initiated closes, such as Alt+F4, are blocked until OK. Other close reasons,
        ' such as Windows shutdown, still go through.
        If Me.DialogResult <> DialogResult.OK AndAlso e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        If txtPassword.Text <> MainModule.MyApp.AutoProtectSetting.Password Then
            ' A wrong entry is cleared before the message, and focus returns to the empty box.
            txtPassword.Clear()
            Return ShowInputError("The password is incorrect.", txtPassword)
        End If
        Return True
    End Function

End Class

End Namespace
