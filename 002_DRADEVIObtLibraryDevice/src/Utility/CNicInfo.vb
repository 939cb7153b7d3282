' Holds one network interface's index and MAC address as public fields; Option Strict On forbids
' implicit narrowing conversions here.
Option Strict On

Namespace Utility
    ''' <summary>
    ''' NicIfoDataクラス
    ''' </summary>
    Friend Class CNicInfo
        Public Index As Integer
        Public MacAddress As String

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal MacAddress As String)
            Me.Index = index
            Me.MacAddress = MacAddress
        End Sub
    End Class
End Namespace
