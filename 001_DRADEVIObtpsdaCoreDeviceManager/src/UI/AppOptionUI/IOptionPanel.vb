Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.AppOptionUI

''' <summary>オプション画面のページ</summary>
Public Interface IOptionPanel
    ''' <summary>入力をコンテキストに書く。入力エラーなら False。</summary>
    Function UpdateData(ByVal oAppContext As Bean) As Boolean
    ''' <summary>コンテキストの値を表示する</summary>
    Sub UpdateUI(ByVal oAppContext As Bean)
    ''' <summary>
    ''' The control to focus after UpdateData returns False. It may be Nothing, and callers check
    ''' for that.
    ''' </summary>
    Function GetErrorControl() As Control
    ''' <summary>
    ''' The text GeneralOptionDialog shows in an exclamation box when UpdateData fails.
    ''' </summary>
    Function GetErrorMessage() As String
End Interface

End Namespace
