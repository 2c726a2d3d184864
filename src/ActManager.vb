Imports System.Globalization
Imports System.IO
Imports Act.UI
Imports Act.Framework

#Region "Enumerations"
''' <summary>
''' Wraps the host application for the plug-in: it exposes the framework and application state, maps
''' the UI culture to a language, finds named host controls, adds and removes keyed toolbar buttons,
''' loads embedded icons and checks whether a field is multi-select. The constructor also creates
''' the licenser, which reads its key file at once, so the license state is settled when this object
''' is built. Control lookups go through the default property, whose enum member names must match
''' the host's control names. Toolbar buttons are identified by their Key, stored as the item Name,
''' and ButtonExists and RemoveButton search on that Key.
''' </summary>
Public Enum enumNames
    ContactDetailView
    ContactDetailToolBar
    ContactListView
    ContactListToolBar
    GroupDetailView
    GroupDetailToolBar
    GroupListView
    GroupListToolBar
    CompanyDetailView
    CompanyDetailToolBar
    CompanyListView
    CompanyListToolBar
    OpportunityToolBar
    OpportunityView
    TaskView
    TaskToolBar
    CalendarView
    CalendarToolBar
    CockpitToolBar
End Enum
Public Enum enumPath
    Attachments
    Backup
    Layouts
    Queries
    Reports
    Templates
    PAD
    InstallPath
End Enum
Public Enum enumActElementType
    Notes
    Histories
    Activities
    Opportunities
    Contacts
    Groups
    Companies
    SecondaryContacts
    Documents
End Enum
Public Enum enumActVersion
    German
    US
    Dutch
    French
    Spanish
End Enum
Public Enum enumViewMode
    Contacts
    Companies
    Groups
End Enum
Public Enum enumLanguage
    de
    en
End Enum
#End Region

Public Delegate Sub ButtonClickHandler(ByVal Text As String)

Public Class ActManager
    'Produktnummer der Lizenzschlüssel und Schlüsseldatei neben der Plug-in-DLL
    Private Const ProductID As Integer = 23
    Private Const KeyFileName As String = "FieldStatistic.lic"

    Public App As ActApplication
    Public gLicenser As Licenser

    Public Sub New(ByVal actApp As ActApplication)
        App = actApp
        ' The key file is looked for next to this assembly, not in the working directory. The
        ' Licenser constructor loads and checks it immediately, so a missing or unreadable file
        ' already leaves the license unset here.
        gLicenser = New Licenser(ProductID, Path.Combine(Path.GetDirectoryName(GetType(ActManager).Assembly.Location), KeyFileName))
    End Sub
    Public ReadOnly Property AppFramework() As ActFramework
        Get
            AppFramework = App.ActFramework
        End Get
    End Property
    Public ReadOnly Property AppState() As ApplicationState
        Get
            AppState = App.ApplicationState
        End Get
    End Property
    'Sprache der Benutzeroberfläche
    Public Function GetLanguage() As enumActVersion
        ' Only the two-letter code counts, so for example de-AT and de-CH both map to German. Any
        ' language other than the four listed falls back to US.
        Select Case CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
            Case "de" : GetLanguage = enumActVersion.German
            Case "nl" : GetLanguage = enumActVersion.Dutch
            Case "fr" : GetLanguage = enumActVersion.French
            Case "es" : GetLanguage = enumActVersion.Spanish
            Case Else : GetLanguage = enumActVersion.US
        End Select
    End Function
    Public ReadOnly Property Language() As enumLanguage
        Get
            ' Collapses the five versions to two: German gives de, and all others, including
            ' Dutch, French and Spanish, give en.
            If GetLanguage() = enumActVersion.German Then Language = enumLanguage.de Else Language = enumLanguage.en
        End Get
    End Property
    'Hauptversion des Hosts
    Public ReadOnly Property ActVersion() As Integer
        Get
            ' Takes the major number of the assembly that defines ActApplication, so an 11.x host
            ' gives 11. The logon check in the plug-in compares this number with the version in
            ' the key.
            ActVersion = GetType(ActApplication).Assembly.GetName().Version.Major
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Name As enumNames) As Control
        Get
            ' Searches all host controls recursively for one whose name equals the enum member's
            ' name. If no control has that name, the result is Nothing.
            Item = App.Controls.Find(Name.ToString(), True).FirstOrDefault()
        End Get
    End Property
    'Schaltfläche ersetzen bzw. neu anlegen, ein Klick ruft den Handler mit dem Text der Schaltfläche
    Public Sub AddButton(ByVal ToolBar As ToolStrip, ByVal Key As String, ByVal Text As String, ByVal ToolTip As String, ByVal Icon As Icon, ByVal Handler As ButtonClickHandler)
        ' Removing first keeps keys unique, so calling AddButton again with the same key replaces
        ' the button instead of adding a second one.
        RemoveButton(ToolBar, Key)
        Dim Button As New ToolStripButton(Text, Icon.ToBitmap()) With {.Name = Key, .ToolTipText = ToolTip}
        ' The lambda reads Button.Text at click time, so the handler receives the text the button
        ' has when it is clicked.
        AddHandler Button.Click, Sub() Handler(Button.Text)
        ToolBar.Items.Add(Button)
    End Sub
    Public Function ButtonExists(ByVal ToolBar As ToolStrip, ByVal Key As String) As Boolean
        ' Matches on the item Name that AddButton sets from Key, not on the visible text.
        ButtonExists = ToolBar.Items.ContainsKey(Key)
    End Function
    Public Sub RemoveButton(ByVal ToolBar As ToolStrip, ByVal Key As String)
        ToolBar.Items.RemoveByKey(Key)
    End Sub
    Public Function GetIconFromRessource(ByVal Name As String) As Icon
        GetIconFromRessource = New Icon(GetType(ActManager).Assembly.GetManifestResourceStream(GetType(ActManager), Name))
    End Function
    Public Function nz(ByVal Value As Object, ByVal [Default] As Object) As Object
        ' Treats both Nothing and DBNull as missing, so a database value can be defaulted in one
        ' call; for example, nz(DBNull.Value, 0) returns 0.
        If Value Is Nothing OrElse IsDBNull(Value) Then nz = [Default] Else nz = Value
    End Function
    'Mehrfachauswahlfeld? Field ist "Tabelle.Spalte"
    Public Function IsMultiSelect(ByVal Field As String) As Boolean
        ' Searches contact, then company, then group descriptors and returns the first match, so
        ' if a Table.Column pair appeared twice, the earlier descriptor decides. No match gives
        ' False.
        For Each fd In AppFramework.Contacts.GetFieldDescriptors().Concat(AppFramework.Companies.GetFieldDescriptors()).Concat(AppFramework.Groups.GetFieldDescriptors())
            If fd.TableName & "." & fd.ColumnName = Field Then Return fd.IsMultiSelect
        Next
        Return False
    End Function
End Class
