' Shows the outcome of a device registration as a grid with one row per device. The caller assigns
' the list of registered device beans and the collection of keys that failed before the form
' loads. On Load, the shared UI setup runs, then the columns are built, then the rows are filled,
' and finally the count label is refreshed. A device is shown as an error when its "Key" value is
' found in the failed-key collection, otherwise as a success.
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Component
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility


Namespace UI.DeviceRegist.DeviceSearch

Public Class ConfirmRegistDialog
    Inherits System.Windows.Forms.Form

#Region "Fields"
    ''' <summary>
    ''' Format string used by updateCountLabel, which fills it with the grid's row count.
    ''' </summary>
    Private COUNT_LABEL As String = My.Resources.COMMON_COUNTLABEL
    ''' <summary>
    ''' Has no initial value, so it must be assigned before Load because updateDeviceList calls
    ''' Contains on it.
    ''' </summary>
    Private m_AppendErrorDeviceKeyList As System.Collections.Specialized.StringCollection
    ''' <summary>
    ''' Starts as an empty list, so if the caller never assigns it the grid shows no rows and the
    ''' count reflects zero.
    ''' </summary>
    Private m_AppendedDeviceList As List(Of Bean) = New List(Of Bean)

#End Region

#Region "Properties"
    ''' <summary>
    ''' 正常に登録されたデバイスの Bean 情報リスト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppendedDeviceList() As List(Of Bean)
        Get
            Return m_AppendedDeviceList
        End Get
        Set(ByVal Value As List(Of Bean))
            m_AppendedDeviceList = Value
        End Set
    End Property

    ''' <summary>
    ''' 登録できなかったデバイスの Key リスト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppendErrorDeviceKeyList() As System.Collections.Specialized.StringCollection
        Get
            Return m_AppendErrorDeviceKeyList
        End Get
        Set(ByVal Value As System.Collections.Specialized.StringCollection)
            m_AppendErrorDeviceKeyList = Value
        End Set
    End Property
#End Region

#Region "Private Method"
    ''' <summary>
    ''' 一覧のカラムタイトル名
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub initDeviceListColumn()
        DeviceDataGridView.Columns.Add(New DataGridViewImageColumn())
        '「正常に登録できた結果」一覧は登録結果ステータス１つ
        DeviceDataGridView.Columns.Add("Status", My.Resources.DEVICE_ITEMNAME_STATUS)
        DeviceDataGridView.Columns.Add("HostAddress", My.Resources.DEVICE_ITEMNAME_HOSTADDRESS)
        DeviceDataGridView.Columns.Add("ModelName", My.Resources.DEVICE_ITEMNAME_MODELNAME)

        ' Widths are applied by position to the four columns added above: image, status, host
        ' address and model name.
        Dim columnSizes() As Integer = {40, 80, 180, 180}

        For ix As Integer = 0 To columnSizes.Length - 1
            DeviceDataGridView.Columns(ix).Width = columnSizes(ix)
        Next
    End Sub

    ''' <summary>
    ''' デバイス一覧更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateDeviceList()
        ' Sized from the column count, so the columns must already exist; with four columns this
        ' gives slots 0 to 3. The array is reused, and every slot is overwritten on each pass.
        Dim row(DeviceDataGridView.Columns.Count - 1) As Object
        Dim rindex As Integer
        Dim keystr As String

        ' グリッド行をすべて削除
        DeviceDataGridView.Rows.Clear()

        ' 一覧更新処理
        For Each result As Bean In m_AppendedDeviceList
            keystr = result.GetValueAsString("Key")
            ' Image index 1 with the error text marks a failed key, and index 0 with the success
            ' text marks the rest.
            If m_AppendErrorDeviceKeyList.Contains(keystr) Then
                row(0) = DeviceStatusImageList.Images(1)
                row(1) = My.Resources.STATUS_ERROR
            Else
                row(0) = DeviceStatusImageList.Images(0)
                row(1) = My.Resources.STATUS_SUCCESS
            End If
            row(2) = result.GetValue("HostAddress")
            row(3) = result.GetValue("ModelName")
            rindex = DeviceDataGridView.Rows.Add(row)
            ' The row keeps the device key in its Tag, so a row can be matched back to its bean.
            DeviceDataGridView.Rows(rindex).Tag = result.GetValueAsString("Key")
        Next

        '件数表示
        updateCountLabel()

    End Sub


    ''' <summary>
    ''' 件数表示更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateCountLabel()
        lblCount.Text = String.Format(COUNT_LABEL, DeviceDataGridView.Rows.Count)
    End Sub
#End Region

#Region "Event Handler"
    ''' <summary>
    ''' フォームロード
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ConfirmRegistDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'コントロールの共通初期化
        CCommonUI.InitFormCommonUi(Me, ToolTip1)
        ' Runs before the columns are built, because updateDeviceList depends on the columns
        ' already existing.
        CCommonUI.InitLabel(New Control() {lblDeviceList}, New Control() {})
        ''デバイス一覧の項目名の初期化
        initDeviceListColumn()
        ''デバイス一覧の更新
        updateDeviceList()
    End Sub
#End Region

End Class
End Namespace
