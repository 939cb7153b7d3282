Imports System.IO
Imports System.Xml.Linq

Namespace AppOption.RegistGroup

''' <summary>
''' デバイスのグループ一覧。CoreDocumentFolder の RegistGroupList.xml に保存する。
''' 形式: &lt;RegistGroupList&gt;&lt;Group name="..." default="true|false"/&gt;...&lt;/RegistGroupList&gt;
''' </summary>
Public Class CRegistGroupList
    Inherits List(Of CRegistGroup)

    Public Const FILE_NAME As String = "RegistGroupList.xml"

    ''' <summary>
    ''' The full path of the XML file is set only by Load, and Save writes back to that same path,
    ''' so Save needs a list that came from Load.
    ''' </summary>
    Private m_FileName As String

    ''' <summary>フォルダのグループ一覧を読む (無ければ既定グループ1つ: 既定グループは削除できないので常にある)</summary>
    Public Shared Function Load(ByVal folder As String) As CRegistGroupList
        Dim ret As New CRegistGroupList
        ret.m_FileName = Path.Combine(folder, FILE_NAME)
        If Not File.Exists(ret.m_FileName) Then
            ' With no file, the list holds a single group named Default that is marked as default,
            ' and nothing is written until Save is called.
            ret.Add(New CRegistGroup With {.GroupName = "Default", .IsDefault = True})
        Else
            ' Groups keep the order of their Group elements in the file; any other child elements
            ' are ignored.
            For Each e As XElement In XElement.Load(ret.m_FileName).Elements("Group")
                Dim g As New CRegistGroup
                g.GroupName = CStr(e.Attribute("name"))
                g.IsDefault = CBool(e.Attribute("default"))
                ret.Add(g)
            Next
        End If
        Return ret
    End Function

    Public Sub Save()
        Dim root As New XElement("RegistGroupList")
        For Each g As CRegistGroup In Me
            ' XAttribute writes the Boolean as lowercase true or false, which is the form Load
            ' reads back.
            root.Add(New XElement("Group", New XAttribute("name", g.GroupName), New XAttribute("default", g.IsDefault)))
        Next
        ' The whole file is overwritten each time with the current contents of the list.
        root.Save(m_FileName)
    End Sub

End Class

''' <summary>デバイスのグループ</summary>
Public Class CRegistGroup

    Private m_GroupName As String = ""
    Private m_IsDefault As Boolean

    Public Property GroupName() As String
        Get
            Return m_GroupName
        End Get
        Set(ByVal value As String)
            m_GroupName = value
        End Set
    End Property

    ''' <summary>新規登録で既定に選ばれるグループ</summary>
    Public Property IsDefault() As Boolean
        Get
            Return m_IsDefault
        End Get
        Set(ByVal value As Boolean)
            m_IsDefault = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, which fully separates the copy here because both
    ''' fields are a string and a Boolean.
    ''' </summary>
    Public Function Copy() As CRegistGroup
        Return CType(Me.MemberwiseClone(), CRegistGroup)
    End Function

End Class

End Namespace
