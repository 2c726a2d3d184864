' Counts how often each distinct value of one chosen field occurs across contacts, companies or
' groups, shows the counts in a grid, and turns chosen values into a new lookup or a CSV file. The
' constructor fixes the view mode, and Load fills the field list with table.column keys for that
' mode and builds the three-column table. Choosing a field or pressing refresh runs Start, which
' refills that shared table and binds it to the grid. Double-click or the lookup button runs
' StartLookUp on the selected rows, and export writes the grid rows out. Running and RunAgain keep
' Start from overlapping itself.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Act.Framework
Imports Act.Framework.MutableEntities
Imports Act.Framework.Contacts
Imports Act.Framework.Lookups
Imports Act.Framework.Groups
Imports Act.Framework.Companies


Partial Public Class formMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Supplies the framework, app state, licence data, language and the helpers nz and
    ''' IsMultiSelect used throughout the form.
    ''' </summary>
    Private AM As ActManager
    ''' <summary>
    ''' Fixed at construction; every Select Case in the form branches on it to pick which of the
    ''' three record kinds is read and searched.
    ''' </summary>
    Private VM As enumViewMode
    ''' <summary>
    ''' Created once in Load and reused by every count, which clears its rows rather than making a
    ''' new table, so the grid and the export always read the latest run. Start writes cells by
    ''' index 0, 1, 2 and export reads them by name, so both depend on the column order and names
    ''' set in Load.
    ''' </summary>
    Private DT As DataTable
    ' Set while a count runs. A field chosen or refresh pressed meanwhile only asks for another
    ' run once this one is done.
    Private Running, RunAgain As Boolean

    ''' <summary>
    ''' Takes the manager and view mode from the caller and stores them after the controls exist;
    ''' Load relies on both.
    ''' </summary>
    Public Sub New(ByVal ActManager As ActManager, ByVal ViewMode As enumViewMode)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.AM = ActManager
        Me.VM = ViewMode

    End Sub

#End Region

    ''' <summary>
    ''' Sets the title suffix from the licence, fills the field list for the current view mode,
    ''' builds the count table, and switches labels to English when the language is not German.
    ''' </summary>
    Private Sub formMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Demomodus, oder Lizensierung ok?
        If Not Me.AM.gLicenser.Licensed Then
            'Demomodus
            Me.Text &= " (DEMO)"
        Else
            'Wenn in Kundenfeld1, Feld2 oder Feld3 der Wert "NFR" vorkommt ist es eine "Not for Resale" Lizenz
            If (CType(Me.AM.gLicenser.KeyData.Name1 & "|" & Me.AM.gLicenser.KeyData.Name2 & "|" & Me.AM.gLicenser.KeyData.Name3, String)).ToUpper.Trim.IndexOf("NFR") > -1 Then
                'Nicht zum weiterverkauf
                If Me.AM.Language = enumLanguage.de Then
                    ' Reached when "NFR" appears in any of the three key names in any letter case,
                    ' since they are joined and upper-cased before the search; such keys show this
                    ' notice instead of the customer name and licence count.
                    Me.Text &= " (Nicht zum Weiterverkauf)"
                Else
                    Me.Text &= " (Not for resale)"
                End If
            Else
                'Kunde und Anzahl Lizenzen anzeigen
                Me.Text &= " (" & Me.AM.gLicenser.KeyData.Name1 & ") - " & Me.AM.gLicenser.KeyData.Licenses
            End If
        End If

        'Feldliste ComboFields initialisieren
        comboFields.Items.Clear()

        ' Each entry shows the display name but carries "table.column" as its value; Start and
        ' StartLookUp take that string from SelectedValue as the field key, and Start also matches
        ' its ending against the user-name columns.
        Select Case Me.VM
            Case enumViewMode.Contacts
                'Kontakte
                Dim dbfd() As Act.Framework.ComponentModel.DBFieldDescriptor = Me.AM.AppFramework.Contacts.GetFieldDescriptors()
                For Each fd As Act.Framework.Contacts.ContactFieldDescriptor In dbfd
                    comboFields.Items.Add(fd.DisplayName, fd.TableName & "." & fd.ColumnName)
                Next

            Case enumViewMode.Companies
                'Firmen
                Dim dbfd() As Act.Framework.ComponentModel.DBFieldDescriptor = Me.AM.AppFramework.Companies.GetFieldDescriptors()
                For Each fd As Act.Framework.Companies.CompanyFieldDescriptor In dbfd
                    comboFields.Items.Add(fd.DisplayName, fd.TableName & "." & fd.ColumnName)
                Next

            Case enumViewMode.Groups
                'Gruppen
                Dim dbfd() As Act.Framework.ComponentModel.DBFieldDescriptor = Me.AM.AppFramework.Groups.GetFieldDescriptors()
                For Each fd As Act.Framework.Groups.GroupFieldDescriptor In dbfd
                    comboFields.Items.Add(fd.DisplayName, fd.TableName & "." & fd.ColumnName)
                Next

        End Select

        'Datatable
        DT = New DataTable()
        ' Value holds the field text, Count the number of occurrences, and Percent the share of
        ' records as a fraction from 0 to 1, which the grid's format string later shows as a
        ' percentage.
        DT.Columns.Add("Value", GetType(System.String))
        DT.Columns.Add("Count", GetType(System.Int64))
        DT.Columns.Add("Percent", GetType(System.Double))

        'Oberfläche in Englisch auf Anfrage
        If Me.AM.Language <> enumLanguage.de Then

            ' English texts are set only here; for German the labels keep their existing texts.
            optAll.Text = "All records"
            optCurrentLookup.Text = "All records of the current lookup"
            chkParseMultiSelect.Text = "Split content of multiselect fields"
            cmdLookup.Text = "Build lookup"
            lblMultiselect.Text = "Multi-Select with pressed CTRL key"

        End If

    End Sub

    ''' <summary>
    ''' Counts occurrences of each distinct value of the selected field over all records or over the
    ''' records of the current lookup, then rebinds and formats the grid. A hashtable built per run
    ''' maps each value to its table row, so a repeated value updates that row in place instead of
    ''' adding another. The three view-mode branches run the same steps and differ only in the list
    ''' and record types.
    ''' </summary>
    Private Sub Start()

        ' With nothing chosen there is no field key to read, so no count runs and the grid keeps
        ' its previous content.
        If Me.comboFields.SelectedValue Is Nothing Then Exit Sub
        ' A call made while DoEvents is handling input inside the loop lands here; it only flags a
        ' rerun, so the table is never cleared halfway through a count.
        If Running Then
            RunAgain = True
            Exit Sub
        End If
        Running = True

        Me.Cursor = Cursors.WaitCursor

        Try

            ' Read once per run; a different field picked during the run triggers a fresh Start
            ' afterwards rather than changing this one.
            Dim Field As String = CType(Me.comboFields.SelectedValue, String)
            Dim DR As DataRow
            Dim RecordCounter, PercentRecords, ActPercent, Quantity As Integer
            Dim ParseMultiSelect As Boolean
            Dim sValue As String
            Dim arValues() As String
            Dim htTest As Hashtable
            Dim bLicenseTest As Boolean = False

            ' The grid is unbound while the shared table is cleared and refilled, and is bound
            ' again only after counting finishes.
            Grid.DataSource = Nothing

            ' Splitting applies only when the box is ticked and the field is a multi-select field;
            ' for any other field a value containing semicolons stays one value.
            If Me.chkParseMultiSelect.Checked AndAlso Me.AM.IsMultiSelect(Field) Then
                ParseMultiSelect = True
            Else
                ParseMultiSelect = False
            End If

            ProgBar.Value = 0
            PercentRecords = 0
            ActPercent = 0
            RecordCounter = 0

            Select Case Me.VM

                Case enumViewMode.Contacts
                    Dim CL As ContactList
                    ' "All records" fetches every contact; otherwise the list currently shown in
                    ' the app is counted, so the result follows the active lookup.
                    If Me.optAll.Checked Then
                        CL = Me.AM.AppFramework.Contacts.GetContacts(Nothing)
                    Else
                        CL = Me.AM.AppState.CurrentContactList
                    End If
                    ' Quantity is the denominator of every percentage and counts records, not
                    ' values, so with splitting one record can add to several rows and the shares
                    ' can sum to more than 100 %.
                    Quantity = CL.Count

                    DT.Rows.Clear()

                    ' Skipping an empty list keeps Quantity from being zero in the divisions
                    ' below; the table then stays empty.
                    If CL.Count > 0 Then
                        Dim C As Contact

                        ' A new table per run means counts never carry over; keys compare as exact
                        ' strings, so "abc" and "ABC" get separate rows.
                        htTest = New Hashtable()

                        Dim maxCount = CL.Count
                        For Each C In CL

                            RecordCounter += 1

                            'ProgressBar
                            If maxCount \ 100 <> 0 Then  'nicht durch null, wenn es weniger als 100 Kontakte sind
                                ' maxCount / 100 is floating point and becomes a whole divisor for
                                ' the integer division. With 149 records the divisor is 1, so
                                ' record 149 gives 149 and the cap below holds it at 100; with 200
                                ' records the divisor is 2 and record 100 shows 50. Under 100
                                ' records the else branch keeps the bar at 0 until the final 100
                                ' after the loop.
                                PercentRecords = CType(RecordCounter \ (maxCount / 100), Integer)
                                If PercentRecords > 100 Then PercentRecords = 100
                            Else
                                PercentRecords = 0
                            End If
                            'Aktualisierung nur wenn sich der Wert geändert hat
                            If ActPercent <> PercentRecords Then
                                ProgBar.Value = PercentRecords
                                ' Runs only when the percent step changes, so at most about 100
                                ' times per run. Pending UI input is also processed here while the
                                ' loop is still going, so a new count asked for here waits for this one.
                                Application.DoEvents()
                                ActPercent = PercentRecords
                            End If

                            'Wert ermitteln
                            If Field.EndsWith(".CREATEUSERNAME") Then
                                ' Creator, last editor and manager columns are read from the
                                ' record's own properties rather than from Fields; nz turns a
                                ' missing value into "", so all empty values are counted together
                                ' in one row with empty text.
                                sValue = CType(Me.AM.nz(C.RecordCreator, ""), String)
                            ElseIf Field.EndsWith(".EDITUSERNAME") Then
                                sValue = CType(Me.AM.nz(C.LastEditor, ""), String)
                            ElseIf Field.EndsWith(".MANAGERUSERNAME") Then
                                sValue = CType(Me.AM.nz(C.RecordManager, ""), String)
                            Else
                                ' Every other field is read through the record's field collection
                                ' by the same table.column key that the combo holds.
                                sValue = CType(Me.AM.nz(C.Fields.Item(Field, True), ""), String)
                            End If
                            'Wert in mehrere Werte splitten wenn Mehrfachauswahlfeld
                            If ParseMultiSelect Then
                                If sValue.IndexOf(";") > -1 Then
                                    ' Split keeps spaces and empty pieces, so "A;B" counts A and
                                    ' B, while "A; B" counts "A" and " B", and "A;;B" also counts
                                    ' one empty value.
                                    arValues = sValue.Split(";"c)
                                Else
                                    ReDim arValues(0)
                                    arValues(0) = sValue
                                End If
                            Else
                                ' Without splitting, the whole text is one key even when it
                                ' contains semicolons.
                                ReDim arValues(0)
                                arValues(0) = sValue
                            End If

                            ' Each piece is one occurrence; a record whose value lists the same
                            ' piece twice adds two to that row.
                            For Each subValue As String In arValues

                                ' The hashtable is keyed by the value itself, and the row stored
                                ' under it holds the count for that value.
                                'Wert im Hashtable vorhanden?
                                If htTest.ContainsKey(subValue) Then

                                    'Vorhanden: Anzahl eins addieren und Prozent neu rechnen
                                    DR = CType(htTest.Item(subValue), System.Data.DataRow)
                                    ' The percent is recomputed from the new count on each hit:
                                    ' after 3 hits in 12 records Count is 3 and Percent is 3 / 12
                                    ' = 0.25, shown as 25.00 %.
                                    DR.Item(1) += 1
                                    DR.Item(2) = DR.Item(1) / Quantity

                                Else

                                    'Test auf Lizenz und Anzahl Einträge
                                    bLicenseTest = True

                                    ' Without a licence at most five distinct values get rows;
                                    ' later new values are dropped, while values already in the
                                    ' table keep counting and their shares still use the full
                                    ' record total.
                                    If Not Me.AM.gLicenser.Licensed Then
                                        If DT.Rows.Count >= 5 Then
                                            bLicenseTest = False
                                        End If
                                    End If

                                    If bLicenseTest Then

                                        'Nicht vorhanden: neu anlegen
                                        DR = DT.NewRow()
                                        DR(0) = subValue
                                        DR(1) = 1
                                        DR(2) = DR(1) / Quantity
                                        ' The row goes into the table and the hashtable together,
                                        ' so both hold the same set of values for the rest of the
                                        ' run.
                                        DT.Rows.Add(DR)

                                        'Und dem Hashtable zufügen
                                        htTest.Add(subValue, DR)

                                    End If

                                End If

                            Next       'For Each subValue
                        Next       'For Each

                    End If


                    'Contacts

                Case enumViewMode.Companies

                    Dim CL As CompanyList

                    If Me.optAll.Checked Then
                        ' Same steps as the contact branch with company lists and records; field
                        ' key, splitting, licence limit and percentages behave identically.
                        CL = Me.AM.AppFramework.Companies.GetCompanies(Nothing)
                    Else
                        CL = Me.AM.AppState.CurrentCompanyList
                    End If

                    ' As for contacts, the record count of the chosen list is the denominator for
                    ' every share.
                    Quantity = CL.Count

                    DT.Rows.Clear()

                    If CL.Count > 0 Then
                        Dim C As Company

                        htTest = New Hashtable()

                        Dim maxCount = CL.Count
                        For Each C In CL

                            RecordCounter += 1

                            'ProgressBar
                            If maxCount \ 100 <> 0 Then  'nicht durch null, wenn es weniger als 100 Firmen sind
                                PercentRecords = CType(RecordCounter \ (maxCount / 100), Integer)
                                If PercentRecords > 100 Then PercentRecords = 100
                            Else
                                PercentRecords = 0
                            End If
                            'Aktualisierung nur wenn sich der Wert geändert hat
                            If ActPercent <> PercentRecords Then
                                ' As in the contact branch, input handled by DoEvents here can
                                ' only flag a rerun for after this count.
                                ProgBar.Value = PercentRecords
                                Application.DoEvents()
                                ActPercent = PercentRecords
                            End If

                            'Wert ermitteln
                            If Field.EndsWith(".CREATEUSERNAME") Then
                                sValue = CType(Me.AM.nz(C.RecordCreator, ""), String)
                            ElseIf Field.EndsWith(".EDITUSERNAME") Then
                                sValue = CType(Me.AM.nz(C.LastEditor, ""), String)
                            ElseIf Field.EndsWith(".MANAGERUSERNAME") Then
                                sValue = CType(Me.AM.nz(C.RecordManager, ""), String)
                            Else
                                sValue = CType(Me.AM.nz(C.Fields.Item(Field, True), ""), String)
                            End If
                            'Wert in mehrere Werte splitten wenn Mehrfachauswahlfeld
                            If ParseMultiSelect Then
                                If sValue.IndexOf(";") > -1 Then
                                    arValues = sValue.Split(";"c)
                                Else
                                    ReDim arValues(0)
                                    arValues(0) = sValue
                                End If
                            Else
                                ReDim arValues(0)
                                arValues(0) = sValue
                            End If

                            For Each subValue As String In arValues

                                'Wert im Hashtable vorhanden?
                                If htTest.ContainsKey(subValue) Then

                                    'Vorhanden: Anzahl eins addieren und Prozent neu rechnen
                                    DR = CType(htTest.Item(subValue), System.Data.DataRow)
                                    ' Count and share update in place through the row stored in
                                    ' the hashtable.
                                    DR.Item(1) += 1
                                    DR.Item(2) = DR.Item(1) / Quantity

                                Else

                                    'Test auf Lizenz und Anzahl Einträge
                                    bLicenseTest = True

                                    If Not Me.AM.gLicenser.Licensed Then
                                        If DT.Rows.Count >= 5 Then
                                            bLicenseTest = False
                                        End If
                                    End If

                                    If bLicenseTest Then

                                        'Nicht vorhanden: neu anlegen
                                        DR = DT.NewRow()
                                        DR(0) = subValue
                                        DR(1) = 1
                                        DR(2) = DR(1) / Quantity
                                        DT.Rows.Add(DR)

                                        'Und dem Hashtable zufügen
                                        htTest.Add(subValue, DR)

                                    End If

                                End If

                            Next       'For Each subValue
                        Next       'For Each

                    End If


                    'Firmen

                Case enumViewMode.Groups

                    Dim GL As GroupList

                    If Me.optAll.Checked Then
                        ' Same steps again for groups, reading the group list and group records.
                        GL = Me.AM.AppFramework.Groups.GetGroups(Nothing)
                    Else
                        GL = Me.AM.AppState.CurrentGroupList
                    End If

                    Quantity = GL.Count

                    DT.Rows.Clear()

                    If GL.Count > 0 Then
                        Dim G As Group

                        htTest = New Hashtable()

                        Dim maxCount = GL.Count
                        For Each G In GL

                            RecordCounter += 1

                            'ProgressBar
                            If maxCount \ 100 <> 0 Then  'nicht durch null, wenn es weniger als 100 Gruppen sind
                                PercentRecords = CType(RecordCounter \ (maxCount / 100), Integer)
                                If PercentRecords > 100 Then PercentRecords = 100
                            Else
                                PercentRecords = 0
                            End If
                            'Aktualisierung nur wenn sich der Wert geändert hat
                            If ActPercent <> PercentRecords Then
                                ProgBar.Value = PercentRecords
                                Application.DoEvents()
                                ActPercent = PercentRecords
                            End If

                            'Wert ermitteln
                            If Field.EndsWith(".CREATEUSERNAME") Then
                                sValue = CType(Me.AM.nz(G.RecordCreator, ""), String)
                            ElseIf Field.EndsWith(".EDITUSERNAME") Then
                                sValue = CType(Me.AM.nz(G.LastEditor, ""), String)
                            ElseIf Field.EndsWith(".MANAGERUSERNAME") Then
                                sValue = CType(Me.AM.nz(G.RecordManager, ""), String)
                            Else
                                ' Group fields use the same table.column key and the same
                                ' empty-text handling as the other kinds.
                                sValue = CType(Me.AM.nz(G.Fields.Item(Field, True), ""), String)
                            End If
                            'Wert in mehrere Werte splitten wenn Mehrfachauswahlfeld
                            If ParseMultiSelect Then
                                If sValue.IndexOf(";") > -1 Then
                                    arValues = sValue.Split(";"c)
                                Else
                                    ReDim arValues(0)
                                    arValues(0) = sValue
                                End If
                            Else
                                ReDim arValues(0)
                                arValues(0) = sValue
                            End If

                            For Each subValue As String In arValues

                                'Wert im Hashtable vorhanden?
                                If htTest.ContainsKey(subValue) Then

                                    'Vorhanden: Anzahl eins addieren und Prozent neu rechnen
                                    DR = CType(htTest.Item(subValue), System.Data.DataRow)
                                    DR.Item(1) += 1
                                    DR.Item(2) = DR.Item(1) / Quantity

                                Else

                                    'Test auf Lizenz und Anzahl Einträge
                                    bLicenseTest = True

                                    If Not Me.AM.gLicenser.Licensed Then
                                        If DT.Rows.Count >= 5 Then
                                            bLicenseTest = False
                                        End If
                                    End If

                                    If bLicenseTest Then

                                        'Nicht vorhanden: neu anlegen
                                        DR = DT.NewRow()
                                        DR(0) = subValue
                                        DR(1) = 1
                                        DR(2) = DR(1) / Quantity
                                        DT.Rows.Add(DR)

                                        'Und dem Hashtable zufügen
                                        htTest.Add(subValue, DR)

                                    End If

                                End If

                            Next       'For Each subValue
                        Next       'For Each 

                    End If


                    'Groups

            End Select

            ' Set explicitly because the loop stops updating after the last percent step, and
            ' lists under 100 records never move the bar before this point.
            ProgBar.Value = 100


            ' Binding happens once per run after all rows are in, so the grid sees only the
            ' finished table.
            Grid.DataSource = DT
            Grid.DataMember = DT.TableName

            Grid.ColumnAutoResize = True
            ' Builds the grid columns from the table's three columns; the settings below address
            ' them by position 0, 1, 2 in the same order as DT.
            Grid.RetrieveStructure()

            Grid.RootTable.Columns(0).Caption = "Wert"
            Grid.RootTable.Columns(0).TextAlignment = Janus.Windows.GridEX.TextAlignment.Near
            Grid.RootTable.Columns(0).Width = 49

            Grid.RootTable.Columns(1).Caption = "Anzahl"
            Grid.RootTable.Columns(1).HeaderAlignment = Janus.Windows.GridEX.TextAlignment.Center
            Grid.RootTable.Columns(1).TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
            Grid.RootTable.Columns(1).Width = 11

            Grid.RootTable.Columns(2).Caption = "%"
            Grid.RootTable.Columns(2).HeaderAlignment = Janus.Windows.GridEX.TextAlignment.Center
            Grid.RootTable.Columns(2).TextAlignment = Janus.Windows.GridEX.TextAlignment.Far
            ' The percent format multiplies the stored fraction by 100, so 0.25 shows as 25.00 %
            ' while the table keeps 0.25.
            Grid.RootTable.Columns(2).FormatString = "##0.00 %"
            Grid.RootTable.Columns(2).FormatMode = Janus.Windows.GridEX.FormatMode.UseIFormattable
            Grid.RootTable.Columns(2).Width = 20

            'Oberfläche in Englisch auf Anfrage
            If Me.AM.Language <> enumLanguage.de Then
                ' Only the first two captions change; "%" is the same in both languages.
                Grid.RootTable.Columns(0).Caption = "Value"
                Grid.RootTable.Columns(1).Caption = "Count"
            End If

            'Nach Anzahl absteigend sortieren
            Grid.RootTable.SortKeys.Add(New Janus.Windows.GridEX.GridEXSortKey(Grid.RootTable.Columns(1), Janus.Windows.GridEX.SortOrder.Descending))

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so the lines after the block
            ' still run.
            MsgBox("Start -> " & ex.Message)
        End Try

        Me.Cursor = Cursors.Default
        ' Cleared after the Try block, so an error in one count does not block later runs.
        Running = False
        If RunAgain Then
            RunAgain = False
            ' The rerun reads the field and check boxes as they are now, so any number of requests
            ' made during one run collapse into one more count.
            Start()
        End If

    End Sub

    Private Sub comboFields_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboFields.SelectedValueChanged

        ' Each selection change starts a count at once, including the first selection.
        Start()

    End Sub

#Region " Lookup fahren nach Doppelklick in Grid "
    ''' <summary>
    ''' Replaces the selection with only the row under the pointer before building the lookup, so
    ''' double-click searches for that one value even if several rows were selected.
    ''' </summary>
    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.DoubleClick

        If Grid.GetRow Is Nothing Then Exit Sub
        Grid.SelectedItems.Clear()
        Grid.SelectedItems.Add(Grid.GetRow.Position)
        StartLookUp()

    End Sub

    ''' <summary>
    ''' Turns every selected grid row into one criterion on the selected field, joins them with Or,
    ''' then narrows the current lookup or replaces it and hands the result to the app's lookup
    ''' manager.
    ''' </summary>
    Private Sub StartLookUp()
        If Me.comboFields.SelectedValue Is Nothing Then Exit Sub
        ' With no selected rows there would be no criteria and the array below would have no
        ' slots.
        If Grid.SelectedItems.Count = 0 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        Try

            Dim Field As String = CType(Me.comboFields.SelectedValue, String)
            ' The criteria column comes from the same table.column key the count used, so the
            ' lookup searches the field the grid shows.
            Dim cc As CriteriaColumn = Me.AM.AppFramework.Lookups.GetCriteriaColumn(Field, True)
            Dim Crit() As Act.Framework.Lookups.Criteria
            Dim Cnt As Integer
            Dim ParseMultiSelect As Boolean

            ReDim Crit(Grid.SelectedItems.Count - 1)
            Cnt = 0

            ' Must match the choice made in Start: when rows hold split pieces, an equality test
            ' would miss records whose stored text lists several values, so Contains is used
            ' instead.
            If Me.chkParseMultiSelect.Checked AndAlso Me.AM.IsMultiSelect(Field) Then
                ParseMultiSelect = True
            Else
                ParseMultiSelect = False
            End If

            For Each row As Janus.Windows.GridEX.GridEXSelectedItem In Grid.SelectedItems
                ' An empty cell is the row that counted missing values, so it becomes an is-blank
                ' test rather than a comparison with "".
                If row.GetRow.Cells(0).Text = "" Then     'Keine Angabe/Leer
                    Crit(Cnt) = New Act.Framework.Lookups.Criteria(LogicalOperator.Or, 0, 0, cc, OperatorEnum.IsBlank, ValueEnum.FieldReference)
                ElseIf ParseMultiSelect Then    'Mehrfachauswahl
                    Crit(Cnt) = New Act.Framework.Lookups.Criteria(LogicalOperator.Or, 0, 0, cc, OperatorEnum.Contains, row.GetRow.Cells(0).Text)
                Else
                    Crit(Cnt) = New Act.Framework.Lookups.Criteria(LogicalOperator.Or, 0, 0, cc, OperatorEnum.EqualTo, row.GetRow.Cells(0).Text)
                End If
                Cnt += 1
            Next

            'last LogicalOperator to None
            Crit(Grid.SelectedItems.Count - 1).LogicalOperator = LogicalOperator.None

            ' For selected rows "Berlin" and the empty row, Crit now reads equal to Berlin Or is
            ' blank, with the last operator set to None so the chain ends there.
            Select Case Me.VM

                Case enumViewMode.Contacts
                    Dim NewLookup As ContactLookup
                    ' Narrowing needs the current query to be a contact lookup; with any other
                    ' current query, or with "all records" chosen, a new lookup replaces it.
                    If Me.optCurrentLookup.Checked And TypeOf Me.AM.AppState.CurrentContactQuery Is ContactLookup Then   'Suche in der Suche
                        NewLookup = Me.AM.AppFramework.Lookups.LookupContactsNarrow(Crit, CType(Me.AM.AppState.CurrentContactQuery, ContactLookup))
                    Else                        'Neue Suche
                        NewLookup = Me.AM.AppFramework.Lookups.LookupContactsReplace(Crit, True, True)
                    End If
                    ' The app's lookup manager receives the new lookup so the contact view shows
                    ' its result.
                    Me.AM.App.UILookupManager.LookupContacts(NewLookup, False)
                    'Contacts

                Case enumViewMode.Companies
                    Dim NewLookup As CompanyLookup
                    If Me.optCurrentLookup.Checked And TypeOf Me.AM.AppState.CurrentCompanyQuery Is CompanyLookup Then   'Suche in der Suche
                        ' Same narrow-or-replace rule as contacts, checked against the current
                        ' company query.
                        NewLookup = Me.AM.AppFramework.Lookups.LookupCompaniesNarrow(Crit, CType(Me.AM.AppState.CurrentCompanyQuery, CompanyLookup))
                    Else                        'Neue Suche
                        NewLookup = Me.AM.AppFramework.Lookups.LookupCompaniesReplace(Crit)
                    End If
                    Me.AM.App.UILookupManager.LookupCompanies(NewLookup, False)
                    'Firmen

                Case enumViewMode.Groups
                    Dim NewLookup As GroupLookup
                    If Me.optCurrentLookup.Checked And TypeOf Me.AM.AppState.CurrentGroupQuery Is GroupLookup Then   'Suche in der Suche
                        NewLookup = Me.AM.AppFramework.Lookups.LookupGroupsNarrow(Crit, CType(Me.AM.AppState.CurrentGroupQuery, GroupLookup))
                    Else                        'Neue Suche
                        NewLookup = Me.AM.AppFramework.Lookups.LookupGroupsReplace(Crit)
                    End If
                    ' For groups the manager receives the group list that the lookup returns
                    ' rather than the lookup itself.
                    Me.AM.App.UILookupManager.LookupGroups(NewLookup.GetGroups(Nothing))
                    'Groups

            End Select

        Catch ex As Exception
            ' As in Start, failures end in a message box and the cursor is still reset below.
            MsgBox("Start Lookup -> " & ex.Message)
        End Try


        Me.Cursor = Cursors.Default
    End Sub
#End Region
    

    Private Sub cmdLookup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLookup.Click

        ' Uses whatever rows are selected, possibly several, each becoming one Or-joined
        ' criterion.
        StartLookUp()

    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click

        ' Recounts the current field, for example after the active lookup or the scope options
        ' changed.
        Start()

    End Sub

    Private Sub cmdExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExport.Click

        'Nur wenn Datatable (Grid) gefüllt ist
        If DT.Rows.Count = 0 Then Exit Sub

        ' Reached only when the last count produced rows; the dialog texts follow the language
        ' setting.
        If Me.AM.Language = enumLanguage.de Then
            Me.SaveFileDialog.Filter = "csv Dateien|*.csv"
            Me.SaveFileDialog.Title = "Field Statistic Daten als CSV speichern"
        Else
            Me.SaveFileDialog.Filter = "csv Files|*.csv"
            Me.SaveFileDialog.Title = "Save Field Statistic data as CSV file"
        End If
        If Me.SaveFileDialog.ShowDialog() = DialogResult.OK Then

            Try

                ' False overwrites an existing file, and Encoding.Default writes in the system's
                ' ANSI code page rather than UTF-8.
                Using sw As New System.IO.StreamWriter(Me.SaveFileDialog.FileName, False, System.Text.Encoding.Default)

                    ' Rows come from the grid, not the table; each line holds the quoted value,
                    ' the count and the percent as cell Text, separated by semicolons, with no
                    ' header line.
                    For Each row As Janus.Windows.GridEX.GridEXRow In Me.Grid.GetRows
                        sw.WriteLine("""" & row.Cells("Value").Text & """" & ";" & row.Cells("Count").Text & ";" & row.Cells("Percent").Text)
                    Next

                End Using
                If Me.AM.Language = enumLanguage.de Then
                    MsgBox("Fertig.")
                Else
                    MsgBox("Ready.")
                End If

            Catch ex As Exception
                MsgBox("Export -> " & ex.Message)
            End Try
        End If


    End Sub
End Class
