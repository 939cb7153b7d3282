Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace plugin.utility

''' <summary>
''' アクションの対象機器の範囲。MDIMainForm が処理メニューを作るときに生成する (今はアクションを持つだけ)。
''' </summary>
Public Class CMfpRangeUtility

    Private m_Action As CAction

    Public Sub New(ByVal action As CAction)
        m_Action = action
    End Sub

End Class

End Namespace
