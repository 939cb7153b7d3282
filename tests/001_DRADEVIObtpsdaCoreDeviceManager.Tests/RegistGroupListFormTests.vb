Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.DeviceGroup

''' <summary>
''' Drives the group list form through its buttons. Two groups are appended through the edit dialog,
''' the selected one is renamed and made default, and a third is appended and then deleted after the
''' confirmation box. OK saves the list, and a restarted application reads it back from disk. Rows
''' and indexes include the group a fresh start already has, so index 2 is the second appended
''' group.
''' </summary>
Public Class RegistGroupListFormTests

    ''' <summary>
    ''' The handler is armed before the click because btnAppend opens FEditGroup modally, and
    ''' PerformClick does not return until that dialog closes.
    ''' </summary>
    Private Shared Sub appendGroup(ByVal form As RegistGroupListForm, ByVal name As String)
        TestApp.OnDialog(Of FEditGroup)(Sub(d)
                                            d.txtGroupName.Text = name
                                            d.AcceptButton.PerformClick()
                                        End Sub)
        form.btnAppend.PerformClick()
    End Sub

    <Fact>
    Public Sub GroupsAreAddedEditedDeletedAndTheDefaultSetThenSaved()
        TestApp.FreshStart()
        Using form As New RegistGroupListForm
            form.Show()
            Application.DoEvents()
            appendGroup(form, "Office A")
            appendGroup(form, "Office B")

            ' 選択中 (追加した B) の名前を変えて既定にする
            TestApp.OnDialog(Of FEditGroup)(Sub(d)
                                                d.txtGroupName.Text = "Office B2"
                                                d.AcceptButton.PerformClick()
                                            End Sub)
            form.btnEdit.PerformClick()
            form.btnSetDefault.PerformClick()
            Assert.Equal("Office B2 (*)", form.GroupList.Rows(2).Cells(1).Value)

            ' 既定のグループは削除できない
            Assert.False(form.btnDelete.Enabled)
            appendGroup(form, "Office C")
            ' The answer is queued before the click for the same reason; Yes confirms deleting the
            ' selected Office C, which leaves three rows.
            TestApp.AnswerMessageBox(DialogResult.Yes)
            form.btnDelete.PerformClick()
            Assert.Equal(3, form.GroupList.Rows.Count)
            form.btnOK.PerformClick()
        End Using

        ' 最初の起動で既定グループが1つある
        Dim groups = TestApp.Restart().RegistGroupList
        Assert.Equal(3, groups.Count)
        Assert.False(groups(0).IsDefault)
        Assert.Equal("Office A", groups(1).GroupName)
        Assert.False(groups(1).IsDefault)
        Assert.Equal("Office B2", groups(2).GroupName)
        Assert.True(groups(2).IsDefault)
    End Sub

End Class
