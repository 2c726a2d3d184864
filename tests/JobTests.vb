' One test a job, through the plug-in as the stand-in host joins it, then the rules and branches the
' jobs rest on.
Imports System.IO
Imports Act.Framework.Companies
Imports Xunit

Public Class JobTests
    ''' <summary>
    ''' Fields known to the data file: each maps a record kind and TABLE.COLUMN to the name shown in
    ''' the window; only Status is marked multiselect, so Note's "x;y" stays one value while Status
    ''' "A;B" can split.
    ''' </summary>
    Private Const Fields As String =
        "<field kind='contact' table='CONTACT' column='CONTACT' name='Contact'/>" &
        "<field kind='contact' table='CONTACT' column='CITY' name='City'/>" &
        "<field kind='contact' table='CONTACT' column='STATUS' name='Status' multiselect='true'/>" &
        "<field kind='contact' table='CONTACT' column='NOTE' name='Note'/>" &
        "<field kind='company' table='COMPANY' column='NAME' name='Company'/>" &
        "<field kind='company' table='COMPANY' column='CREATEUSERNAME' name='Record Creator'/>" &
        "<field kind='group' table='GROUPS' column='NAME' name='Group'/>" &
        "<field kind='group' table='GROUPS' column='MANAGERUSERNAME' name='Record Manager'/>"
    ''' <summary>
    ''' Three companies (Acme and Gamma share a creator), six contacts (c1 to c3 under companies, c4
    ''' to c6 on their own) and three groups (g1 and g2 share a manager); attribute names are
    ''' TABLE.COLUMN as declared in Fields.
    ''' </summary>
    Private Const Data As String = Fields &
        "<company COMPANY.NAME='Acme' COMPANY.CREATEUSERNAME='Ann'>" &
        "  <contact CONTACT.CONTACT='c1' CONTACT.CITY='Berlin' CONTACT.STATUS='A;B' CONTACT.NOTE='x;y'/>" &
        "  <contact CONTACT.CONTACT='c2' CONTACT.CITY='Berlin' CONTACT.STATUS='A'/></company>" &
        "<company COMPANY.NAME='Beta' COMPANY.CREATEUSERNAME='Bob'><contact CONTACT.CONTACT='c3' CONTACT.CITY='Bonn' CONTACT.STATUS='B'/></company>" &
        "<company COMPANY.NAME='Gamma' COMPANY.CREATEUSERNAME='Ann'/>" &
        "<contact CONTACT.CONTACT='c4' CONTACT.CITY='Berlin' CONTACT.NOTE='x;y'/>" &
        "<contact CONTACT.CONTACT='c5' CONTACT.CITY='Bonn' CONTACT.STATUS='C'/>" &
        "<contact CONTACT.CONTACT='c6' CONTACT.STATUS='A'/>" &
        "<group GROUPS.NAME='g1' GROUPS.MANAGERUSERNAME='Ann'/><group GROUPS.NAME='g2' GROUPS.MANAGERUSERNAME='Ann'/><group GROUPS.NAME='g3' GROUPS.MANAGERUSERNAME='Bob'/>"
    ''' <summary>
    ''' Each toolbar and the button names it must hold, in order; only the company list toolbar
    ''' carries two buttons.
    ''' </summary>
    Private Shared ReadOnly ToolBars As New Dictionary(Of String, String()) From {
        {"ContactDetailToolBar", {"ContactFieldStatistic"}}, {"ContactListToolBar", {"ContactListFieldStatistic"}},
        {"CompanyDetailToolBar", {"CompanyFieldStatistic"}}, {"CompanyListToolBar", {"CompanyListFieldStatistic", "CompaniesToContact"}},
        {"GroupDetailToolBar", {"GroupFieldStatistic"}}, {"GroupListToolBar", {"GroupListFieldStatistic"}}}

    ''' <summary>
    ''' Runs once per culture: the tooltip of the companies button is localised, while the statistic
    ''' button text checked below stays the same English text in both.
    ''' </summary>
    <Theory>
    <InlineData("en-US", "Companies to Contact Lookup")>
    <InlineData("de-DE", "Kontakte zu Firmen suchen")>
    Public Sub Logon_PutsTheButtonsOnTheToolbars_ViewChangeRestoresThem_LogoffTakesThemOff(ByVal Culture As String, ByVal ToolTip As String)
        ' Using disposes the host, which stops the answer timer and closes the application before
        ' the next test starts.
        Using Host As New HostRun(Data, Culture)
            For Each Bar In ToolBars
                ' Find with True searches nested controls, and (0) assumes each toolbar name
                ' occurs exactly once in the form.
                Dim Items As ToolStripItemCollection = CType(Host.App.Controls.Find(Bar.Key, True)(0), ToolStrip).Items
                Assert.Equal(Bar.Value, Items.Cast(Of ToolStripItem)().Select(Function(i) i.Name).ToArray())
            Next
            Assert.Equal(ToolTip, Host.Button("CompanyListToolBar", "CompaniesToContact").ToolTipText)
            Assert.Equal("Field Statistic", Host.Button("GroupListToolBar", "GroupListFieldStatistic").Text)

            ' Takes one button off by hand; the next view change must put it back, which proves
            ' the plug-in restores its buttons on each view change rather than only at logon.
            Host.AM.RemoveButton(Host.AM(enumNames.ContactListToolBar), "ContactListFieldStatistic")
            Host.App.ShowView("CompanyListView")
            Assert.NotNull(Host.Button("ContactListToolBar", "ContactListFieldStatistic"))
            ' Two items means the view change re-added nothing to a toolbar that already had both
            ' buttons, so no duplicates appear.
            Assert.Equal(2, CType(Host.AM(enumNames.CompanyListToolBar), ToolStrip).Items.Count)

            ' After logoff every toolbar in the map must be empty, not just the ones of the shown
            ' view.
            Host.App.Logoff()
            For Each Bar In ToolBars
                Assert.Empty(CType(Host.App.Controls.Find(Bar.Key, True)(0), ToolStrip).Items)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each row names a toolbar button, a culture, the field names expected in the combo joined by
    ''' "|", and the localised texts of the All option and the lookup button.
    ''' </summary>
    <Theory>
    <InlineData("ContactDetailToolBar", "ContactFieldStatistic", "en-US", "City|Contact|Note|Status", "All records", "Build lookup")>
    <InlineData("CompanyListToolBar", "CompanyListFieldStatistic", "de-DE", "Company|Record Creator", "Alle Datensätze", "Suche aufbauen")>
    <InlineData("GroupDetailToolBar", "GroupFieldStatistic", "en-US", "Group|Record Manager", "All records", "Build lookup")>
    Public Sub Button_OpensTheDemoWindowWithTheFieldsOfItsKind(ByVal ToolBar As String, ByVal Key As String, ByVal Culture As String, ByVal FieldNames As String, ByVal AllText As String, ByVal LookupText As String)
        ' No licence is set, so the window must open in demo mode in every culture.
        Using Host As New HostRun(Data, Culture)
            ' Click returns quietly if no window ever shows, so this flag is what proves Body ran
            ' at all.
            Dim Opened As Boolean = False
            Host.Click(ToolBar, Key, Sub(Window)
                                         Opened = True
                                         Assert.Equal("Field Statistic (DEMO)", Window.Text)
                                         ' The expected lists are in name order, not in the order
                                         ' Fields declares them (Contact, City, Status, Note), and
                                         ' hold only fields of the button's kind.
                                         Assert.Equal(FieldNames, String.Join("|", CType(Window.comboFields, ComboBox).Items.Cast(Of Object)()))
                                         Assert.Equal(AllText, Window.optAll.Text)
                                         Assert.Equal(LookupText, Window.cmdLookup.Text)
                                     End Sub)
            Assert.True(Opened)
            ' Opening the window in demo mode must raise no message box.
            Assert.Empty(Host.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' Licensed:=True is set before logon; the logon check must still judge the key not valid for
    ''' this host, clearing Licensed and setting KeyNotValid.
    ''' </summary>
    <Fact>
    Public Sub Licence_KeyForAnOlderHostIsNotValidAtLogon_AndTheButtonWarnsBeforeTheWindow()
        Using Host As New HostRun(Data, Licensed:=True)
            Assert.True(Host.AM.gLicenser.KeyNotValid)
            Assert.False(Host.AM.gLicenser.Licensed)
            Dim Title As String = Nothing
            ' The warning box comes first and is closed by the answer timer; the window still
            ' opens afterwards, in demo mode.
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window) Title = Window.Text)
            Assert.Equal({"Your Field Statistic license is not valid for this Act version. Please upgrade your license by your local dealer."}, Host.Messages)
            Assert.Equal("Field Statistic (DEMO)", Title)
        End Using
    End Sub

    ''' <summary>
    ''' Builds Licenser directly, outside any host, with 23 as its first argument and a key file
    ''' path as its second.
    ''' </summary>
    <Fact>
    Public Sub Licenser_RefusesAMissingKeyFile_AWrongKey_AndAnExpiredTrial()
        ' A random name in the temp folder gives a path that does not exist, so no key can be
        ' read.
        Dim Missing As New Licenser(23, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()))
        Assert.False(Missing.Licensed)

        Dim KeyFile As String = Path.GetTempFileName()
        File.WriteAllText(KeyFile, "<license><name1>Someone</name1><name2>Town</name2><name3>x</name3><regkey>0000-1700-0186-4E20</regkey></license>")
        ' The key is parsed (the test expects product 23 and major version 20 from it) yet still
        ' refused, so reading the key alone does not license.
        Dim Wrong As New Licenser(23, KeyFile)
        Assert.Equal(23, Wrong.KeyData.ProductID)
        Assert.Equal(20, Wrong.KeyData.VersionMajor)
        Assert.False(Wrong.Licensed)

        ' Same key, but name3 now carries trial text; the licenser reads that as a time-limited
        ' trial that is already over.
        File.WriteAllText(KeyFile, "<license><name1>Someone</name1><name2>Town</name2><name3>Full Demo until : 01.02.2020</name3><regkey>0000-1700-0186-4E20</regkey></license>")
        Dim Trial As New Licenser(23, KeyFile)
        Assert.True(Trial.IsTrialLimited)
        Assert.True(Trial.IsTrialOver)
        ' Setting Licensed on an expired trial must not stick: the getter still returns False.
        Trial.Licensed = True
        Assert.False(Trial.Licensed)
    End Sub

    ''' <summary>
    ''' Percent is count over all six contacts: Berlin has c1, c2 and c4, so 3 of 6 gives 50.00 %;
    ''' Bonn 2 of 6 is 33.33 %; c6 has no city and shows as a blank value, 1 of 6 is 16.67 %.
    ''' </summary>
    <Fact>
    Public Sub Count_ShowsValueCountAndShareOfAllContacts_HighestFirst()
        Using Host As New HostRun(Data)
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window)
                                                                             HostRun.Choose(Window, "City")
                                                                             Assert.Equal({"Berlin|3|50.00 %", "Bonn|2|33.33 %", "|1|16.67 %"}, HostRun.Rows(Window))
                                                                             ' The progress bar ends at 100 once the count is
                                                                             ' done.
                                                                             Assert.Equal(100, Window.ProgBar.Value)
                                                                             Assert.Equal({"Value", "Count", "%"}, Window.Grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray())
                                                                         End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Count_AFieldChosenWhileTheCountRuns_IsCountedOnceItIsDone()
        ' 200 contacts with only a city: every fourth is "b", giving 50 "b" and 150 "a"; none has
        ' a status.
        Dim Cities As String = String.Concat(Enumerable.Range(0, 200).Select(Function(i) "<contact CONTACT.CITY='" & If(i Mod 4 = 0, "b", "a") & "'/>"))
        Using Host As New HostRun(Fields & Cities)
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window)
                                                                             Dim Clicked As Boolean = False
                                                                             ' The choice waits in the queue until the run, half done, lets input through.
                                                                             AddHandler Window.ProgBar.Invalidated, Sub()
                                                                                                                        ' Invalidated fires on each repaint of the bar; the
                                                                                                                        ' flag and the check for 50 post the second choice
                                                                                                                        ' exactly once, halfway through the City count.
                                                                                                                        If Clicked OrElse Window.ProgBar.Value <> 50 Then Exit Sub
                                                                                                                        Clicked = True
                                                                                                                        ' BeginInvoke only queues the Status choice; it runs
                                                                                                                        ' when the count lets messages through, so it must
                                                                                                                        ' wait and be counted after City finishes.
                                                                                                                        Window.BeginInvoke(New Action(Sub() HostRun.Choose(Window, "Status")))
                                                                                                                    End Sub
                                                                             HostRun.Choose(Window, "City")
                                                                             Assert.True(Clicked)
                                                                             ' The rows shown are from the Status count, not
                                                                             ' City: all 200 contacts lack a status, so one blank
                                                                             ' row of 200, 100.00 %.
                                                                             Assert.Equal({"|200|100.00 %"}, HostRun.Rows(Window))
                                                                         End Sub)
            Assert.Empty(Host.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' In de-DE the percent uses a comma; two of three companies share a creator and two of three
    ''' groups share a manager, so both give 66,67 % and 33,33 %.
    ''' </summary>
    <Fact>
    Public Sub Count_OfCompaniesAndGroups_ReadsTheUserNamesOfTheRecords()
        Using Host As New HostRun(Data, "de-DE")
            Host.Click("CompanyDetailToolBar", "CompanyFieldStatistic", Sub(Window)
                                                                             HostRun.Choose(Window, "Record Creator")
                                                                             Assert.Equal({"Ann|2|66,67 %", "Bob|1|33,33 %"}, HostRun.Rows(Window))
                                                                             ' The column headers are localised too.
                                                                             Assert.Equal("Wert", Window.Grid.Columns(0).HeaderText)
                                                                         End Sub)
            Host.Click("GroupListToolBar", "GroupListFieldStatistic", Sub(Window)
                                                                          HostRun.Choose(Window, "Record Manager")
                                                                          Assert.Equal({"Ann|2|66,67 %", "Bob|1|33,33 %"}, HostRun.Rows(Window))
                                                                      End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' With splitting on, "A;B" on c1 counts once for A and once for B: A has c1, c2 and c6 (3), B
    ''' has c1 and c3 (2), C has c5, c4 is blank; percents stay over the six contacts, so they sum
    ''' past 100.
    ''' </summary>
    <Fact>
    Public Sub Count_SplitsOnlyMultiselectFields_AndOnlyWhenChecked()
        Using Host As New HostRun(Data)
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window)
                                                                             HostRun.Choose(Window, "Status")
                                                                             ' C and the blank row tie at 1, so the rows are
                                                                             ' sorted before comparing; ordinal order puts "|"
                                                                             ' after the letters.
                                                                             Assert.Equal({"A|3|50.00 %", "B|2|33.33 %", "C|1|16.67 %", "|1|16.67 %"}, HostRun.Rows(Window).OrderBy(Function(r) r, StringComparer.Ordinal).ToArray())
                                                                             Window.chkParseMultiSelect.Checked = False
                                                                             ' Unchecking alone is not enough here; the refresh
                                                                             ' reruns the count, after which "A;B" is one value
                                                                             ' held by one contact.
                                                                             Window.cmdRefresh.PerformClick()
                                                                             Assert.Contains("A;B|1|16.67 %", HostRun.Rows(Window))
                                                                             Window.chkParseMultiSelect.Checked = True
                                                                             HostRun.Choose(Window, "Note")
                                                                             ' Note is not multiselect, so "x;y" stays whole even
                                                                             ' with splitting checked: c1 and c4 hold it (2 of
                                                                             ' 6), the other four are blank.
                                                                             Assert.Equal({"|4|66.67 %", "x;y|2|33.33 %"}, HostRun.Rows(Window))
                                                                         End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Double-clicking Bonn makes the current lookup c3 and c5; counting over that lookup then
    ''' divides by its size, so Bonn is 2 of 2, 100.00 %.
    ''' </summary>
    <Fact>
    Public Sub Count_OverTheCurrentLookup_SharesOfItsSize()
        Using Host As New HostRun(Data)
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window)
                                                                             HostRun.Choose(Window, "City")
                                                                             HostRun.DoubleClick(Window, "Bonn")
                                                                             Window.optCurrentLookup.Checked = True
                                                                             Window.cmdRefresh.PerformClick()
                                                                             Assert.Equal({"Bonn|2|100.00 %"}, HostRun.Rows(Window))
                                                                         End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Seven contacts with cities a to f and a second a; the demo keeps only the first five values,
    ''' so f gets no row, yet the second a still counts and the percents are over all seven: a is 2
    ''' of 7, 28.57 %, the rest 1 of 7, 14.29 %.
    ''' </summary>
    <Fact>
    Public Sub Count_InTheDemo_KeepsTheFirstFiveValues_AndCountsThemOn()
        Dim Cities As String = String.Concat({"a", "b", "c", "d", "e", "f", "a"}.Select(Function(c) "<contact CONTACT.CITY='" & c & "'/>"))
        Using Host As New HostRun(Fields & Cities)
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window)
                                                                             HostRun.Choose(Window, "City")
                                                                             Assert.Equal({"a|2|28.57 %", "b|1|14.29 %", "c|1|14.29 %", "d|1|14.29 %", "e|1|14.29 %"}, HostRun.Rows(Window).OrderBy(Function(r) r).ToArray())
                                                                         End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' A double-click with no field chosen yet looks up all six contacts.
    ''' </summary>
    <Fact>
    Public Sub Lookup_DoubleClickFindsTheRecordsOfTheValue_NarrowedWithinTheCurrentLookup()
        Using Host As New HostRun(Data)
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Sub(Window)
                                                                             HostRun.DoubleClick(Window, Nothing)
                                                                             Assert.Equal(6, Host.Current(enumViewMode.Contacts, "CONTACT.CONTACT").Length)
                                                                             HostRun.Choose(Window, "City")
                                                                             HostRun.DoubleClick(Window, "Berlin")
                                                                             Assert.Equal({"c1", "c2", "c4"}, Host.Current(enumViewMode.Contacts, "CONTACT.CONTACT"))
                                                                             HostRun.Choose(Window, "Status")
                                                                             Window.optCurrentLookup.Checked = True
                                                                             ' With the current lookup checked, A is looked for
                                                                             ' only within Berlin's c1, c2 and c4; c4 has no
                                                                             ' status, which leaves c1 and c2.
                                                                             HostRun.DoubleClick(Window, "A")
                                                                             Assert.Equal({"c1", "c2"}, Host.Current(enumViewMode.Contacts, "CONTACT.CONTACT"))
                                                                             Window.optAll.Checked = True
                                                                             ' Back on all records, A finds every contact holding
                                                                             ' it, which adds c6.
                                                                             HostRun.DoubleClick(Window, "A")
                                                                             Assert.Equal({"c1", "c2", "c6"}, Host.Current(enumViewMode.Contacts, "CONTACT.CONTACT"))
                                                                         End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Rows are Berlin, Bonn and blank in that order, so indexes 1 and 2 select Bonn and the blank
    ''' value: c3 and c5 for Bonn and c6 with no city.
    ''' </summary>
    <Fact>
    Public Sub Lookup_OfSelectedRows_FindsRecordsOfAnyValue_AndBlankForTheEmptyValue()
        Using Host As New HostRun(Data)
            Host.Click("ContactListToolBar", "ContactListFieldStatistic", Sub(Window)
                                                                               HostRun.Choose(Window, "City")
                                                                               Window.Grid.SelectedItems.Clear()
                                                                               Window.Grid.SelectedItems.Add(1)
                                                                               Window.Grid.SelectedItems.Add(2)
                                                                               Window.cmdLookup.PerformClick()
                                                                               Assert.Equal({"c3", "c5", "c6"}, Host.Current(enumViewMode.Contacts, "CONTACT.CONTACT"))
                                                                           End Sub)
            Host.Click("CompanyListToolBar", "CompanyListFieldStatistic", Sub(Window)
                                                                               HostRun.Choose(Window, "Record Creator")
                                                                               ' The company and group lookups read the user-name
                                                                               ' columns, like the counts do.
                                                                               HostRun.DoubleClick(Window, "Ann")
                                                                               Assert.Equal({"Acme", "Gamma"}, Host.Current(enumViewMode.Companies, "COMPANY.NAME"))
                                                                           End Sub)
            Host.Click("GroupListToolBar", "GroupListFieldStatistic", Sub(Window)
                                                                           HostRun.Choose(Window, "Record Manager")
                                                                           HostRun.DoubleClick(Window, "Bob")
                                                                           Assert.Equal({"g3"}, Host.Current(enumViewMode.Groups, "GROUPS.NAME"))
                                                                       End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' The target is a fresh name in the temp folder so the first export creates the file.
    ''' </summary>
    <Fact>
    Public Sub Export_WritesTheRowsShownAsCsv()
        Dim CsvFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Using Host As New HostRun(Data)
            Dim Export As Action(Of formMain) = Sub(Window)
                                                    HostRun.Choose(Window, "City")
                                                    ' The answer timer clears SaveAs once it has typed
                                                    ' it, so each export must set it again.
                                                    Host.SaveAs = CsvFile
                                                    Window.SaveFileDialog.OverwritePrompt = False ' as if the user agreed to replace the file
                                                    Window.cmdExport.PerformClick()
                                                End Sub
            Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Export)
            ' Each row is written as a quoted value, a semicolon, the count and the percent text
            ' as shown; the blank value becomes an empty quoted string.
            Assert.Equal({"""Berlin"";3;50.00 %", """Bonn"";2;33.33 %", """"";1;16.67 %"}, File.ReadAllLines(CsvFile))
            ' A successful export ends with one message box, which the timer notes and closes.
            Assert.Equal({"Ready."}, Host.Messages)
            ' A file that another program holds can't be written, and the window says so.
            Using Lock As New FileStream(CsvFile, FileMode.Open, FileAccess.Read, FileShare.None)
                Host.Click("ContactDetailToolBar", "ContactFieldStatistic", Export)
            End Using
            Assert.Equal(2, Host.Messages.Count)
            ' The failure is reported in a box of its own that begins "Export -> ", after the
            ' earlier "Ready.".
            Assert.StartsWith("Export -> ", Host.Messages(1))
        End Using
    End Sub

    ''' <summary>
    ''' Without a licence the companies button shows a refusal and leaves the state alone: the
    ''' contact lookup stays at all six and the view does not change.
    ''' </summary>
    <Fact>
    Public Sub CompaniesToContact_IsRefusedInTheDemo()
        Using Host As New HostRun(Data)
            Host.Click("CompanyListToolBar", "CompaniesToContact")
            Assert.Equal({"Only available in the full version of Field Statistic."}, Host.Messages)
            Assert.Equal(6, Host.App.ApplicationState.CurrentContactList.Count)
            Assert.Equal("CompanyListView", Host.App.CurrentView)
        End Using
    End Sub

    ''' <summary>
    ''' Licensed is set after logon here, which the logon check does not undo, so the button runs in
    ''' full.
    ''' </summary>
    <Fact>
    Public Sub CompaniesToContact_Licensed_LooksUpTheContactsOfTheCurrentCompanies_OrSaysThereAreNone()
        Using Host As New HostRun(Data)
            Host.AM.gLicenser.Licensed = True
            Dim Companies As CompanyList = Host.App.ActFramework.Companies.GetCompanies(Nothing)
            ' The current companies become Acme and Beta; their contacts c1, c2 and c3 are the
            ' expected lookup, and the view switches to the contact detail view.
            Host.App.ApplicationState.CurrentCompanyList = New CompanyList(Companies.Where(Function(c) CStr(c.Fields.Item("COMPANY.NAME", True)) <> "Gamma"))
            Host.Click("CompanyListToolBar", "CompaniesToContact")
            Assert.Equal({"c1", "c2", "c3"}, Host.Current(enumViewMode.Contacts, "CONTACT.CONTACT"))
            Assert.Equal("ContactDetailView", Host.App.CurrentView)
            Assert.Empty(Host.Messages)

            ' Gamma alone has no contacts, so the button reports that in a message box.
            Host.App.ApplicationState.CurrentCompanyList = New CompanyList(Companies.Where(Function(c) CStr(c.Fields.Item("COMPANY.NAME", True)) = "Gamma"))
            Host.Click("CompanyListToolBar", "CompaniesToContact")
            Assert.Equal({"No contacts found."}, Host.Messages)
        End Using
    End Sub
End Class
