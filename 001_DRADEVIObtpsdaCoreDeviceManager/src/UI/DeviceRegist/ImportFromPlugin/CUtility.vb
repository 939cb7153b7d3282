' Finds whether a device clashes with registered ones and fills the import checklist. Two devices
' count as the same when any one of MacAddress, HostAddress or IPv4 holds the same non-empty
' string in both, and the list overload tests that against each registered device. ShowDeviceList
' rebuilds the checkbox items and a CRowStatus list in the same order, so index i in one matches
' index i in the other. GetSelectedDeviceList later turns the selected rows into the list of
' devices to import.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.ImportFromPlugin
    Public Class CUtility

        ''' <summary>
        '''重複チェックを行う
        ''' </summary>
        ''' <param name="target"></param>
        ''' <param name="sourceList"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsDuplicate(ByVal target As Bean, ByVal sourceList As List(Of Bean)) As Boolean
            ' Stops at the first match, and an empty sourceList gives False.
            For Each dest As Bean In sourceList
                If IsDuplicate(target, dest) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        '''重複チェックを行う
        ''' </summary>
        ''' <param name="source"></param>
        ''' <param name="dest"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsDuplicate(ByVal source As Bean, ByVal dest As Bean) As Boolean
            ' The fields are tried in this order and one match is enough. For example, MacAddress
            ' empty on one side but HostAddress "pc1" on both gives True.
            If IsDuplicate(source, dest, "MacAddress") Then
                Return True
            End If
            If IsDuplicate(source, dest, "HostAddress") Then
                Return True
            End If
            If IsDuplicate(source, dest, "IPv4") Then
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        '''項目が一致するかを返す、nullチェックも行う（IPV6未対応）
        ''' </summary>
        ''' <param name="source"></param>
        ''' <param name="dest"></param>
        ''' <param name="itemName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function IsDuplicate(ByVal source As Bean, ByVal dest As Bean, ByVal itemName As String) As Boolean
            Dim sourceValue As String = source.GetValueAsString(itemName)
            Dim destValue As String = dest.GetValueAsString(itemName)

            ' A missing or empty value on either side never counts as a match, so two devices that
            ' both lack a MacAddress are not duplicates by that field.
            If sourceValue Is Nothing OrElse String.Empty.Equals(sourceValue) Then
                Return False
            End If
            If destValue Is Nothing OrElse String.Empty.Equals(destValue) Then
                Return False
            End If

            ' String.Equals is ordinal and case-sensitive here, so "AA" and "aa" do not match.
            If sourceValue.Equals(destValue) Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' 取り込む機器を選ぶ一覧 (インポートの 1 ページ目) を devices で作り直す。
        ''' 登録済みの機器と同じもの (IsDuplicate) は IsRegistered にして、始めは選ばない。
        ''' </summary>
        Public Shared Sub ShowDeviceList(ByVal list As CheckedListBox, ByVal rows As List(Of CRowStatus), ByVal devices As List(Of Bean), ByVal registered As List(Of Bean))
            ' Both collections are cleared together, so rows and list items stay aligned by index.
            rows.Clear()
            list.Items.Clear()
            For Each device As Bean In devices
                Dim isRegistered As Boolean = IsDuplicate(device, registered)
                rows.Add(New CRowStatus(Not isRegistered, isRegistered, device))
                ' The second argument sets the checkbox state to match the row's IsSelected.
                list.Items.Add(String.Format("{0} ({1})", device.GetValueAsString("RegistrationName"), device.GetValueAsString("HostAddress")), Not isRegistered)
            Next
            list.Invalidate()
        End Sub

        ''' <summary>選んだ行の機器の写し</summary>
        Public Shared Function GetSelectedDeviceList(ByVal rows As List(Of CRowStatus)) As List(Of Bean)
            Dim result As New List(Of Bean)
            For Each row As CRowStatus In rows
                If row.IsSelected Then
                    ' Rows are walked in list order, and the result of Copy() is added instead of
                    ' the row's own Bean.
                    result.Add(row.Device.Copy())
                End If
            Next
            Return result
        End Function

    End Class
End Namespace
