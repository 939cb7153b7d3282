Imports System.Xml.Linq

Namespace Utility
''' <summary>
''' Reads and writes the search settings file (XML, whatever its name): one Setting element per
''' Hashtable, one child element per key holding the value as text.
''' </summary>
Public Class CXmlUtil
    Private Const ELEMENT_LIST As String = "SettingList"
    Private Const ELEMENT_SETTING As String = "Setting"

    Public Shared Function LoadFrom(ByVal path As String) As List(Of Hashtable)
        Dim nList As New List(Of Hashtable)
        For Each nSetting As XElement In XDocument.Load(path).Root.Elements(ELEMENT_SETTING)
            Dim nTable As New Hashtable
            For Each nItem As XElement In nSetting.Elements()
                nTable(nItem.Name.LocalName) = nItem.Value
            Next
            nList.Add(nTable)
        Next
        Return nList
    End Function

    ''' <summary>
    ''' Keys must be valid XML names; a Nothing value is written, and read back, as "".
    ''' </summary>
    Public Shared Sub SaveTo(ByVal path As String, ByVal list As List(Of Hashtable))
        Dim nRoot As New XElement(ELEMENT_LIST)
        For Each nTable As Hashtable In list
            Dim nSetting As New XElement(ELEMENT_SETTING)
            For Each nEntry As DictionaryEntry In nTable
                nSetting.Add(New XElement(Convert.ToString(nEntry.Key), Convert.ToString(nEntry.Value)))
            Next
            nRoot.Add(nSetting)
        Next
        nRoot.Save(path)
    End Sub
End Class
End Namespace
