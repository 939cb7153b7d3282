Imports System.Xml.Linq

Namespace DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

''' <summary>
''' 名前付きの値の入れ物。デバイス情報、アプリケーションコンテキスト、アクセス情報などに使う。
''' 値は String, Boolean, Integer と入れ子の Bean ("SNMP", "OpenAPI")。
''' 型付きの取得メソッドは文字列で保存された値 (例: " 161") も解釈する。
''' </summary>
<Serializable()> _
Public Class Bean

    ''' <summary>値の一覧 (名前は大文字小文字を区別する)</summary>
    Private m_Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)

    ''' <summary>値を設定する。Nothing は削除と同じ。</summary>
    Public Sub SetValue(ByVal name As String, ByVal value As Object)
        ' Nothing removes the name instead of storing it, so the dictionary never holds Nothing: a
        ' Nothing from GetValue always means the name is absent, and ToXml never has a null value
        ' to write.
        If value Is Nothing Then
            m_Values.Remove(name)
        Else
            m_Values(name) = value
        End If
    End Sub

    ''' <summary>値を取得する。無ければ Nothing。</summary>
    Public Function GetValue(ByVal name As String) As Object
        Dim value As Object = Nothing
        ' TryGetValue leaves value as Nothing when the name is missing; names are matched
        ' ordinally, so "snmp" does not find "SNMP".
        m_Values.TryGetValue(name, value)
        Return value
    End Function

    ''' <summary>文字列で取得する。無ければ Nothing。</summary>
    Public Function GetValueAsString(ByVal name As String) As String
        Dim value As Object = GetValue(name)
        If value Is Nothing Then Return Nothing
        ' Invariant culture keeps the text the same on every machine: Integer 161 gives "161" and
        ' Boolean True gives "True".
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>整数で取得する。無いか数値でなければ 0。</summary>
    Public Function GetValueAsInteger(ByVal name As String) As Integer
        Dim value As Object = GetValue(name)
        ' A stored Integer is returned as is; anything else goes through its text, where
        ' Integer.TryParse accepts surrounding blanks, so " 161" gives 161, while an absent name
        ' (text "") or "abc" leaves result at 0.
        If TypeOf value Is Integer Then Return CInt(value)
        Dim result As Integer = 0
        Integer.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), result)
        Return result
    End Function

    ''' <summary>真偽値で取得する。無いか解釈できなければ False。</summary>
    Public Function GetValueAsBoolean(ByVal name As String) As Boolean
        Dim value As Object = GetValue(name)
        ' Boolean.TryParse ignores case and surrounding blanks, so "true " gives True, but "1" or
        ' "yes" give False.
        If TypeOf value Is Boolean Then Return CBool(value)
        Dim result As Boolean = False
        Boolean.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), result)
        Return result
    End Function

    ''' <summary>入れ子の Bean を取得する。無ければ Nothing。</summary>
    Public Function GetValueAsBean(ByVal name As String) As Bean
        ' TryCast gives Nothing both when the name is absent and when it holds a non-Bean value
        ' such as a String.
        Return TryCast(GetValue(name), Bean)
    End Function

    ''' <summary>深いコピー。入れ子の Bean も複製する。</summary>
    Public Function Copy() As Bean
        Dim ret As New Bean
        For Each pair As KeyValuePair(Of String, Object) In m_Values
            ' Nested Beans are copied recursively, so editing the copy's "SNMP" Bean leaves the
            ' original alone; other values are shared as they are, and a String, Boolean or
            ' Integer cannot be changed in place.
            Dim child As Bean = TryCast(pair.Value, Bean)
            If child IsNot Nothing Then
                ret.m_Values(pair.Key) = child.Copy()
            Else
                ret.m_Values(pair.Key) = pair.Value
            End If
        Next
        Return ret
    End Function

#Region " XML "

    ''' <summary>
    ''' XML 形式: &lt;Bean&gt;&lt;Value name="Key" type="String"&gt;text&lt;/Value&gt;&lt;Bean name="SNMP"&gt;...&lt;/Bean&gt;&lt;/Bean&gt;
    ''' type は String, Boolean, Int32 (その他の値は String として書く)。
    ''' </summary>
    Public Function ToXml() As XElement
        Dim root As New XElement("Bean")
        For Each pair As KeyValuePair(Of String, Object) In m_Values
            Dim child As Bean = TryCast(pair.Value, Bean)
            If child IsNot Nothing Then
                Dim e As XElement = child.ToXml()
                ' The name goes on the nested Bean's root after its ToXml returns, so only the
                ' outermost Bean element has no name attribute.
                e.SetAttributeValue("name", pair.Key)
                root.Add(e)
            Else
                Dim typeName As String = "String"
                ' The type name comes from GetType().Name, giving exactly "Boolean" or "Int32" for
                ' FromXml's cases; any other type, e.g. a Long 5, is written as String and reads
                ' back as the String "5".
                If TypeOf pair.Value Is Boolean OrElse TypeOf pair.Value Is Integer Then typeName = pair.Value.GetType().Name
                root.Add(New XElement("Value", New XAttribute("name", pair.Key), New XAttribute("type", typeName), _
                                      Convert.ToString(pair.Value, Globalization.CultureInfo.InvariantCulture)))
            End If
        Next
        Return root
    End Function

    ''' <summary>ToXml で書いた要素から Bean を作る。</summary>
    Public Shared Function FromXml(ByVal element As XElement) As Bean
        Dim ret As New Bean
        For Each e As XElement In element.Elements()
            Dim name As String = CStr(e.Attribute("name"))
            If e.Name.LocalName = "Bean" Then
                ret.SetValue(name, FromXml(e))
            Else
                ' A missing type attribute converts to Nothing and falls to Case Else, so the text
                ' is kept as a String.
                Select Case CStr(e.Attribute("type"))
                    Case "Boolean"
                        ' Unlike GetValueAsBoolean, Parse throws FormatException on text other
                        ' than true or false, so one bad value fails the whole FromXml call.
                        ret.SetValue(name, Boolean.Parse(e.Value))
                    Case "Int32"
                        ret.SetValue(name, Integer.Parse(e.Value, Globalization.CultureInfo.InvariantCulture))
                    Case Else
                        ret.SetValue(name, e.Value)
                End Select
            End If
        Next
        Return ret
    End Function

#End Region

End Class

End Namespace

Namespace DRADEVIO.bt.psda.Core.DataContainer.DataArray
    ''' <summary>Bean の並び。プラグイン (TeldaDor) がこの名前空間を using するので、名前空間を置くための型。</summary>
    Friend Class BeanArray
        Inherits List(Of BeanDefine.Bean)
    End Class
End Namespace
