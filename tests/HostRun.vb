' Test helper: starts the stand-in host with the plug-in on data that the test writes, clicks the
' plug-in's toolbar buttons, and answers its window, message boxes and save dialog from timers.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Act.UI

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Class HostRun
    Implements IDisposable
    Public ReadOnly App As New ActApplication()
    Public ReadOnly Plugin As New Plugin()
    Public ReadOnly Messages As New List(Of String)
    ' The file that the next save dialog is answered with.
    Public SaveAs As String
    Private SaveDialog As SaveFileDialog
    Private ReadOnly Answerer As New Windows.Forms.Timer With {.Interval = 50}

    ' Licensed sets the licence before logon, as a key file would.
    Public Sub New(ByVal Data As String, Optional ByVal Culture As String = "en-US", Optional ByVal Licensed As Boolean = False)
        Thread.CurrentThread.CurrentCulture = New CultureInfo(Culture)
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
        Dim DataFile As String = Path.GetTempFileName()
        File.WriteAllText(DataFile, "<data>" & Data & "</data>")
        AddHandler Answerer.Tick, AddressOf Answer
        Answerer.Start()
        Plugin.OnLoad(App)
        If Licensed Then AM.gLicenser.Licensed = True
        App.Show()
        App.Logon(DataFile)
        App.Activate()
    End Sub

    Public ReadOnly Property AM As ActManager
        Get
            Return CType(GetType(Plugin).GetField("AM", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Plugin), ActManager)
        End Get
    End Property

    Public Function Button(ByVal ToolBar As String, ByVal Key As String) As ToolStripItem
        Return CType(App.Controls.Find(ToolBar, True)(0), ToolStrip).Items(Key)
    End Function

    ' Shows the toolbar's view and clicks the button; Body runs on the plug-in's window once it is shown.
    Public Sub Click(ByVal ToolBar As String, ByVal Key As String, Optional ByVal Body As Action(Of formMain) = Nothing)
        Dim Failure As Exception = Nothing
        Dim Finder As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler Finder.Tick, Sub()
                                    Dim Window As formMain = Application.OpenForms.OfType(Of formMain)().FirstOrDefault(Function(f) f.Visible)
                                    If Window Is Nothing Then Exit Sub
                                    Finder.Stop()
                                    SaveDialog = Window.SaveFileDialog
                                    Try
                                        If Body IsNot Nothing Then Body(Window)
                                    Catch ex As Exception
                                        Failure = ex
                                    End Try
                                    Window.Close()
                                End Sub
        Finder.Start()
        App.ShowView(ToolBar.Replace("ToolBar", "View"))
        Button(ToolBar, Key).PerformClick()
        Finder.Dispose()
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub

    ' Notes and closes message boxes; types SaveAs into an open save dialog and presses Save.
    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each Box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(CStr(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)))
            Box.Close()
        Next
        If SaveDialog Is Nothing OrElse SaveAs Is Nothing Then Exit Sub
        Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim NameBox As Control = CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(SaveDialog), Control)
        If NameBox.FindForm() Is Nothing OrElse Not NameBox.FindForm().Visible Then Exit Sub
        NameBox.Text = SaveAs
        SaveAs = Nothing
        CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(SaveDialog), Button).PerformClick()
    End Sub

    ' Picks a field as the user does, which starts the count.
    Public Shared Sub Choose(ByVal Window As formMain, ByVal Field As String)
        Dim Items As ComboBox.ObjectCollection = CType(Window.comboFields, ComboBox).Items
        Window.comboFields.SelectedIndex = Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToList().IndexOf(Field)
    End Sub

    ' The rows shown, as "value|count|percent".
    Public Shared Function Rows(ByVal Window As formMain) As String()
        Return Window.Grid.GetRows().Select(Function(r) r.Cells(0).Text & "|" & r.Cells(1).Text & "|" & r.Cells(2).Text).ToArray()
    End Function

    ' Double-clicks the row that shows the value; with Nothing, the grid wherever it stands.
    Public Shared Sub DoubleClick(ByVal Window As formMain, ByVal Value As String)
        If Value IsNot Nothing Then Window.Grid.CurrentCell = Window.Grid.GetRows().Where(Function(r) r.Cells(0).Text = Value).Select(Function(r) Window.Grid.Rows(r.Position).Cells(0)).First()
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window.Grid, {EventArgs.Empty})
    End Sub

    ' A field of each record in the current lookup of the kind.
    Public Function Current(ByVal Kind As enumViewMode, ByVal Field As String) As String()
        Dim State As ApplicationState = App.ApplicationState
        Dim List As IEnumerable(Of Act.Framework.MutableEntities.MutableEntity) = State.CurrentGroupList
        If Kind = enumViewMode.Contacts Then List = State.CurrentContactList
        If Kind = enumViewMode.Companies Then List = State.CurrentCompanyList
        Return List.Select(Function(r) CStr(r.Fields.Item(Field, True))).OrderBy(Function(s) s).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Answerer.Dispose()
        App.Dispose()
    End Sub
End Class
