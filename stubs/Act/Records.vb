' Stand-in for the CRM's SDK, not the CRM itself: records, record lists, field descriptors and the
' framework that reads them at logon from the plain data file described in the README.
Imports System.Xml
Imports Act.Framework.ComponentModel
Imports Act.Framework.MutableEntities
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups
Imports Act.Framework.Lookups

Namespace Act.Framework.ComponentModel
    Public Class DBFieldDescriptor
        Public Property DisplayName As String
        Public Property TableName As String
        Public Property ColumnName As String
        Public Property IsMultiSelect As Boolean
    End Class
End Namespace

Namespace Act.Framework.MutableEntities
    ' The values of one record, by "Table.Column".
    Public Class EntityFields
        Friend ReadOnly Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(ByVal Name As String, ByVal RealName As Boolean) As Object
            Get
                Dim Value As String = Nothing
                Values.TryGetValue(Name, Value)
                Return Value
            End Get
        End Property
    End Class

    Public MustInherit Class MutableEntity
        Public ReadOnly Property ID As Guid = Guid.NewGuid()
        Public ReadOnly Property Fields As EntityFields = New EntityFields()
        Public ReadOnly Property RecordCreator As String
            Get
                Return UserName("CREATEUSERNAME")
            End Get
        End Property
        Public ReadOnly Property LastEditor As String
            Get
                Return UserName("EDITUSERNAME")
            End Get
        End Property
        Public ReadOnly Property RecordManager As String
            Get
                Return UserName("MANAGERUSERNAME")
            End Get
        End Property
        Private Function UserName(ByVal Column As String) As String
            Return Fields.Values.Where(Function(v) v.Key.EndsWith("." & Column, StringComparison.OrdinalIgnoreCase)).Select(Function(v) v.Value).FirstOrDefault()
        End Function
    End Class

    ' The records and field descriptors of one kind.
    Public MustInherit Class EntityManager(Of TRecord As {MutableEntity, New}, TField As {DBFieldDescriptor, New})
        Friend ReadOnly Records As New List(Of TRecord)
        Friend ReadOnly Descriptors As New List(Of TField)
        Public Function GetFieldDescriptors() As DBFieldDescriptor()
            Return Descriptors.Cast(Of DBFieldDescriptor)().ToArray()
        End Function
        Friend Sub AddField(ByVal Element As XmlElement)
            Descriptors.Add(New TField With {.TableName = Element.GetAttribute("table"), .ColumnName = Element.GetAttribute("column"),
                            .DisplayName = Element.GetAttribute("name"), .IsMultiSelect = Element.GetAttribute("multiselect") = "true"})
        End Sub
        ' Every attribute of the element is a value, named "Table.Column".
        Friend Function AddRecord(ByVal Element As XmlElement) As TRecord
            Dim Record As New TRecord()
            For Each Attribute As XmlAttribute In Element.Attributes
                Record.Fields.Values(Attribute.Name) = Attribute.Value
            Next
            Records.Add(Record)
            Return Record
        End Function
    End Class
End Namespace

Namespace Act.Framework.Contacts
    Public Class Contact
        Inherits MutableEntity
    End Class
    Public Class ContactList
        Inherits List(Of Contact)
        Public Sub New(ByVal Items As IEnumerable(Of Contact))
            MyBase.New(Items)
        End Sub
    End Class
    Public Class ContactFieldDescriptor
        Inherits DBFieldDescriptor
    End Class
    Public Class ContactManager
        Inherits EntityManager(Of Contact, ContactFieldDescriptor)
        Public Function GetContacts(ByVal SortCriteria As Object) As ContactList
            Return New ContactList(Records)
        End Function
        Public Function GetContactsByID(ByVal SortCriteria As Object, ByVal IDs() As Guid) As ContactList
            Return New ContactList(Records.Where(Function(c) IDs.Contains(c.ID)))
        End Function
    End Class
End Namespace

Namespace Act.Framework.Companies
    Public Class Company
        Inherits MutableEntity
        Friend ReadOnly Contacts As New List(Of Contact)
        Public Function GetContacts(ByVal SortCriteria As Object) As ContactList
            Return New ContactList(Contacts)
        End Function
    End Class
    Public Class CompanyList
        Inherits List(Of Company)
        Public Sub New(ByVal Items As IEnumerable(Of Company))
            MyBase.New(Items)
        End Sub
    End Class
    Public Class CompanyFieldDescriptor
        Inherits DBFieldDescriptor
    End Class
    Public Class CompanyManager
        Inherits EntityManager(Of Company, CompanyFieldDescriptor)
        Public Function GetCompanies(ByVal SortCriteria As Object) As CompanyList
            Return New CompanyList(Records)
        End Function
    End Class
End Namespace

Namespace Act.Framework.Groups
    Public Class Group
        Inherits MutableEntity
    End Class
    Public Class GroupList
        Inherits List(Of Group)
        Public Sub New(ByVal Items As IEnumerable(Of Group))
            MyBase.New(Items)
        End Sub
    End Class
    Public Class GroupFieldDescriptor
        Inherits DBFieldDescriptor
    End Class
    Public Class GroupManager
        Inherits EntityManager(Of Group, GroupFieldDescriptor)
        Public Function GetGroups(ByVal SortCriteria As Object) As GroupList
            Return New GroupList(Records)
        End Function
    End Class
End Namespace

Namespace Act.Framework
    Public Class ActFramework
        Public ReadOnly Property Contacts As ContactManager = New ContactManager()
        Public ReadOnly Property Companies As CompanyManager = New CompanyManager()
        Public ReadOnly Property Groups As GroupManager = New GroupManager()
        Public ReadOnly Property Lookups As LookupManager

        ' Reads the data file: <field kind=".." table=".." column=".." name=".." multiselect="true"/>,
        ' <contact/>, <company> holding its <contact/>s, and <group/>, each with "Table.Column" attributes.
        Public Sub New(ByVal DataFile As String)
            Lookups = New LookupManager(Me)
            Dim Doc As New XmlDocument()
            Doc.Load(DataFile)
            For Each Element As XmlElement In Doc.DocumentElement.SelectNodes("*")
                Select Case Element.Name
                    Case "field"
                        Select Case Element.GetAttribute("kind")
                            Case "contact" : Contacts.AddField(Element)
                            Case "company" : Companies.AddField(Element)
                            Case "group" : Groups.AddField(Element)
                        End Select
                    Case "contact"
                        Contacts.AddRecord(Element)
                    Case "company"
                        Dim Company As Company = Companies.AddRecord(Element)
                        For Each Child As XmlElement In Element.SelectNodes("contact")
                            Company.Contacts.Add(Contacts.AddRecord(Child))
                        Next
                    Case "group"
                        Groups.AddRecord(Element)
                End Select
            Next
        End Sub
    End Class
End Namespace
