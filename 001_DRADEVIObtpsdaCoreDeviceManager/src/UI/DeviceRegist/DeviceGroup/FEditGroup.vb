Imports DRADEVIO.bt.psda.Core.DeviceManager.AppOption.RegistGroup
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI

Namespace UI.DeviceRegist.DeviceGroup

''' <summary>グループ名の入力 (追加と編集)。OK で RegistGroup.GroupName に入る。</summary>
Public Class FEditGroup
    Inherits FSimpleInputDialog

    ''' <summary>
    ''' MaxLength limits typing to 64 characters.
    ''' </summary>
    Friend txtGroupName As New TextBox With {.Name = "txtGroupName", .MaxLength = 64}
    Private m_RegistGroup As CRegistGroup

    Public Sub New()
        AddRow(My.Resources.DEVICE_ITEMNAME_GROUPNAME, txtGroupName)
    End Sub

    ''' <summary>
    ''' Must be set before the dialog is shown: the setter reads value.GroupName, and ValidateInput
    ''' writes to m_RegistGroup.
    ''' </summary>
    Public Property RegistGroup() As CRegistGroup
        Get
            Return m_RegistGroup
        End Get
        Set(ByVal value As CRegistGroup)
            m_RegistGroup = value
            txtGroupName.Text = value.GroupName
        End Set
    End Property

    Protected Overrides Function ValidateInput() As Boolean
        ' Whitespace-only names are rejected, but the untrimmed text is stored, so " A " is saved
        ' as " A ".
        If txtGroupName.Text.Trim().Length = 0 Then
            Return ShowInputError(My.Resources.COMMON_INPUTERROR_REQUIRED, txtGroupName)
        End If
        ' Writes straight into the object the caller passed in, which the caller then reads after
        ' OK.
        m_RegistGroup.GroupName = txtGroupName.Text
        Return True
    End Function

End Class

End Namespace
