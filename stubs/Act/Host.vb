' Stand-in for the CRM host program, not the CRM itself: a main window with the contact, company and
' group detail and list views, their toolbars, the records of the current lookup, logon and logoff.
Imports Act.Framework
Imports Act.Framework.MutableEntities
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups
Imports Act.Framework.Lookups

Namespace Act.UI
    Public Interface IPlugin
        Sub OnLoad(ByVal actApp As ActApplication)
        Sub OnUnLoad()
    End Interface

    Public Class ApplicationState
        Public Property CurrentContactList As ContactList
        Public Property CurrentCompanyList As CompanyList
        Public Property CurrentGroupList As GroupList
        Public Property CurrentContactQuery As Object
        Public Property CurrentCompanyQuery As Object
        Public Property CurrentGroupQuery As Object
    End Class

    ' Makes a result the current lookup of its kind.
    Public Class UILookupManager
        Private ReadOnly App As ActApplication
        Friend Sub New(ByVal App As ActApplication)
            Me.App = App
        End Sub
        Public Sub LookupContacts(ByVal Lookup As ContactLookup, ByVal Flag As Boolean)
            App.ApplicationState.CurrentContactQuery = Lookup
            App.ApplicationState.CurrentContactList = New ContactList(Lookup.Records)
            App.ShowRecords()
        End Sub
        Public Sub LookupContacts(ByVal Contacts As ContactList)
            LookupContacts(New ContactLookup(Contacts), False)
        End Sub
        Public Sub LookupCompanies(ByVal Lookup As CompanyLookup, ByVal Flag As Boolean)
            App.ApplicationState.CurrentCompanyQuery = Lookup
            App.ApplicationState.CurrentCompanyList = New CompanyList(Lookup.Records)
            App.ShowRecords()
        End Sub
        Public Sub LookupGroups(ByVal Groups As GroupList)
            App.ApplicationState.CurrentGroupQuery = New GroupLookup(Groups)
            App.ApplicationState.CurrentGroupList = Groups
            App.ShowRecords()
        End Sub
    End Class

    Public Class UIContactManager
        Private ReadOnly App As ActApplication
        Friend Sub New(ByVal App As ActApplication)
            Me.App = App
        End Sub
        Public Sub ShowDetailView()
            App.ShowView("ContactDetailView")
        End Sub
    End Class

    Public Class ActApplication
        Inherits Form
        Public Event AfterLogon As EventHandler
        Public Event BeforeLogoff As EventHandler
        Public Event CurrentViewChanged As EventHandler
        Public ReadOnly Property ApplicationState As ApplicationState = New ApplicationState()
        Public ReadOnly Property UILookupManager As UILookupManager
        Public ReadOnly Property UIContactManager As UIContactManager
        Public Property ActFramework As ActFramework
        Public Property CurrentView As String = ViewNames(0)
        Private Shared ReadOnly ViewNames() As String = {"ContactDetailView", "ContactListView", "CompanyDetailView", "CompanyListView", "GroupDetailView", "GroupListView"}
        Private ReadOnly MainMenu As New MenuStrip()
        Private ReadOnly LogItem As ToolStripMenuItem
        Private ReadOnly Records As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        Private DataFile As String

        Public Sub New()
            UILookupManager = New UILookupManager(Me)
            UIContactManager = New UIContactManager(Me)
            Size = New Size(1000, 600)
            Controls.Add(Records)
            ' Each view has its toolbar, named after the view; only the toolbar of the view shown is visible.
            For Each View As String In ViewNames
                Controls.Add(New ToolStrip With {.Name = View.Replace("View", "ToolBar"), .Visible = False})
                Dim Item As ToolStripItem = MainMenu.Items.Add(System.Text.RegularExpressions.Regex.Replace(View, "\B([A-Z])", " $1").Replace(" View", ""))
                AddHandler Item.Click, Sub() ShowView(View)
            Next
            LogItem = CType(MainMenu.Items.Add("Log off"), ToolStripMenuItem)
            AddHandler LogItem.Click, Sub() If ActFramework Is Nothing Then Logon(DataFile) Else Logoff()
            Controls.Add(MainMenu)
        End Sub

        ' Reads the data file; the current lookups hold all records.
        Public Sub Logon(ByVal DataFile As String)
            Me.DataFile = DataFile
            ActFramework = New ActFramework(DataFile)
            UILookupManager.LookupContacts(ActFramework.Contacts.GetContacts(Nothing))
            UILookupManager.LookupCompanies(New CompanyLookup(ActFramework.Companies.GetCompanies(Nothing)), False)
            UILookupManager.LookupGroups(ActFramework.Groups.GetGroups(Nothing))
            LogItem.Text = "Log off"
            RaiseEvent AfterLogon(Me, EventArgs.Empty)
            ShowView(ViewNames(0))
        End Sub

        Public Sub Logoff()
            RaiseEvent BeforeLogoff(Me, EventArgs.Empty)
            ActFramework = Nothing
            LogItem.Text = "Log on"
            ShowRecords()
        End Sub

        Public Sub ShowView(ByVal View As String)
            If ActFramework Is Nothing Then Exit Sub
            CurrentView = View
            For Each Bar As ToolStrip In Controls.OfType(Of ToolStrip)().Where(Function(c) c IsNot MainMenu)
                Bar.Visible = Bar.Name = View.Replace("View", "ToolBar")
            Next
            ShowRecords()
            RaiseEvent CurrentViewChanged(Me, EventArgs.Empty)
        End Sub

        ' Shows the records of the current lookup of the view shown, a column for each field.
        Friend Sub ShowRecords()
            Dim Table As New DataTable()
            Dim Fields() As ComponentModel.DBFieldDescriptor = {}
            Dim List As IEnumerable(Of MutableEntity) = {}
            If ActFramework IsNot Nothing Then
                If CurrentView.StartsWith("Contact") Then
                    Fields = ActFramework.Contacts.GetFieldDescriptors()
                    List = ApplicationState.CurrentContactList
                ElseIf CurrentView.StartsWith("Company") Then
                    Fields = ActFramework.Companies.GetFieldDescriptors()
                    List = ApplicationState.CurrentCompanyList
                Else
                    Fields = ActFramework.Groups.GetFieldDescriptors()
                    List = ApplicationState.CurrentGroupList
                End If
            End If
            For Each Field In Fields
                Table.Columns.Add(Field.DisplayName)
            Next
            For Each Record In List
                Table.Rows.Add(Fields.Select(Function(f) Record.Fields.Item(f.TableName & "." & f.ColumnName, True)).ToArray())
            Next
            Records.DataSource = Table
            Text = "CRM host (stand-in) - " & If(ActFramework Is Nothing, "logged off", CurrentView & ": " & Table.Rows.Count & " records")
        End Sub
    End Class
End Namespace
