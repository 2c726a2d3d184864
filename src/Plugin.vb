Imports System.Windows.Forms
Imports Act.UI
Imports Act.Framework
Imports Act.Framework.Configuration
Imports Act.Framework.Administration
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups
Imports Act.Framework.MutableEntities
Imports Act.Shared.Collections

''' <summary>
''' Adds toolbar buttons to the host's contact, company and group views, opens the statistics form
''' from them, and offers a lookup of all contacts of the companies in the current company list.
''' OnLoad builds the ActManager, which loads the license, and keeps the application object so that
''' its events reach the handlers here. Buttons are re-added on view changes when missing and
''' removed before logoff. After logon, the license is withdrawn when the key's version does not
''' cover the host version. The form buttons only warn about an invalid key, while the company
''' lookup refuses to run without a license.
''' </summary>
Public Class Plugin
    Implements IPlugin
    Private AM As ActManager
    Private WithEvents _App As ActApplication
    ''' <summary>
    ''' Makes the first view change re-add every button even if one with the same key already
    ''' exists.
    ''' </summary>
    Dim FirstTime As Boolean = True
    Public Sub OnLoad(ByVal actApp As ActApplication) Implements IPlugin.OnLoad
        AM = New ActManager(actApp)
        ' Assigning the WithEvents field attaches the Handles methods below to this application's
        ' events.
        _App = actApp
    End Sub
    Public Sub OnUnLoad() Implements IPlugin.OnUnLoad
    End Sub
    Public Sub ContactButtonClick(ByVal Text As String)
        ' The warning does not block: the form opens afterwards in every case.
        If AM.gLicenser.KeyNotValid Then
            Dim s1 As String
            ' The # placeholder is replaced by the plug-in's display name before showing.
            If AM.GetLanguage = enumActVersion.German Then s1 = "Ihre # Lizenz ist für diese Act Version nicht gültig. Bitte aktualisieren Sie Ihre Lizenz bei Ihrem Händler." Else s1 = "Your # license is not valid for this Act version. Please upgrade your license by your local dealer."
            MsgBox(s1.Replace("#", "Field Statistic"), MsgBoxStyle.Exclamation, "Field Statistic")
        End If
        Dim frmMain As New formMain(AM, enumViewMode.Contacts)
        ' ShowDialog blocks the host window until the form closes.
        frmMain.ShowDialog()
    End Sub
    ''' <summary>
    ''' Same flow as ContactButtonClick; only the message text and the company view mode differ.
    ''' </summary>
    Public Sub CompanyButtonClick(ByVal Text As String)
        If AM.gLicenser.KeyNotValid Then
            Dim s1 As String
            If AM.GetLanguage = enumActVersion.German Then s1 = "Ihre # Lizenz ist für diese Act Version nicht gültig. Bitte aktualisieren Sie Ihre Lizenz [vertrieb@vendor.example]." Else s1 = "Your # license is not valid for this Act version. Please upgrade your license [sales@vendor.example]."
            MsgBox(s1.Replace("#", "Field Statistic"), MsgBoxStyle.Exclamation, "Field Statistic")
        End If
        Dim frmMain As New formMain(AM, enumViewMode.Companies)
        frmMain.ShowDialog()
    End Sub
    ''' <summary>
    ''' Same flow again, opening the form in group view mode.
    ''' </summary>
    Public Sub GroupButtonClick(ByVal Text As String)
        If AM.gLicenser.KeyNotValid Then
            Dim s1 As String
            If AM.GetLanguage = enumActVersion.German Then s1 = "Ihre # Lizenz ist für diese Act Version nicht gültig. Bitte aktualisieren Sie Ihre Lizenz [vertrieb@vendor.example]." Else s1 = "Your # license is not valid for this Act version. Please upgrade your license [sales@vendor.example]."
            MsgBox(s1.Replace("#", "Field Statistic"), MsgBoxStyle.Exclamation, "Field Statistic")
        End If
        Dim frmMain As New formMain(AM, enumViewMode.Groups)
        frmMain.ShowDialog()
    End Sub
    Private Sub _App_BeforeLogoff(ByVal sender As Object, ByVal e As EventArgs) Handles _App.BeforeLogoff
        ' Each key here must match the one used in _App_CurrentViewChanged. The company list
        ' toolbar carries two of them.
        AM.RemoveButton(AM(enumNames.ContactDetailToolBar), "ContactFieldStatistic")
        AM.RemoveButton(AM(enumNames.ContactListToolBar), "ContactListFieldStatistic")
        AM.RemoveButton(AM(enumNames.CompanyDetailToolBar), "CompanyFieldStatistic")
        AM.RemoveButton(AM(enumNames.CompanyListToolBar), "CompanyListFieldStatistic")
        AM.RemoveButton(AM(enumNames.GroupDetailToolBar), "GroupFieldStatistic")
        AM.RemoveButton(AM(enumNames.GroupListToolBar), "GroupListFieldStatistic")
        AM.RemoveButton(AM(enumNames.CompanyListToolBar), "CompaniesToContact")
    End Sub
    Public Sub CompaniesToContact(ByVal Text As String)
        ' A trial past its date and a license withdrawn at logon both fail here, because Licensed
        ' already covers both cases.
        If Not AM.gLicenser.Licensed Then
            If AM.Language = enumLanguage.de Then MsgBox("Nur in der Field Statistic Vollversion verfügbar.") Else MsgBox("Only available in the full version of Field Statistic.")
            Exit Sub
        End If
        ' Relies on a form being active; the cursor is reset only after the contacts have been
        ' fetched.
        Windows.Forms.Form.ActiveForm.Cursor = Cursors.WaitCursor
        Dim contacts As ContactList, conlist As New ArrayList, i1 As Integer, n1 As Integer
        conlist.Clear()
        ' Collects the contact IDs of every company in the current company list and skips
        ' duplicates, so a contact linked to two companies appears once.
        For n1 = 0 To _App.ApplicationState.CurrentCompanyList.Count - 1
            contacts = _App.ApplicationState.CurrentCompanyList.Item(n1).GetContacts(Nothing)
            For i1 = 0 To contacts.Count - 1
                If conlist.Contains(contacts.Item(i1).ID) = False Then conlist.Add(contacts.Item(i1).ID)
            Next i1
        Next n1
        ' With no IDs the bounds are 0 To -1, which VB accepts as an empty array.
        Dim ids(0 To conlist.Count - 1) As Guid
        For i1 = 0 To conlist.Count - 1
            ids(i1) = conlist.Item(i1)
        Next i1
        ' Reloads the contacts by ID as a single list that the host can show as a lookup result.
        contacts = _App.ActFramework.Contacts.GetContactsByID(Nothing, ids)
        Windows.Forms.Form.ActiveForm.Cursor = Cursors.Default
        If contacts.Count > 0 Then
            ' Makes these contacts the current lookup, then switches to the contact detail view.
            _App.UILookupManager.LookupContacts(contacts)
            _App.UIContactManager.ShowDetailView()
        Else
            If AM.Language = enumLanguage.de Then MsgBox("Keine Kontakte gefunden.") Else MsgBox("No contacts found.")
        End If
    End Sub
    Private Sub _App_CurrentViewChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _App.CurrentViewChanged
        Try
            ' A button is re-added only when its key is missing or on the first call. Because
            ' AddButton removes by key first, re-adding never creates a duplicate.
            If Not AM.ButtonExists(AM(enumNames.ContactDetailToolBar), "ContactFieldStatistic") Or FirstTime Then _
                AM.AddButton(AM(enumNames.ContactDetailToolBar), "ContactFieldStatistic", "Field Statistic", "Field Statistic", AM.GetIconFromRessource("FieldStatistic.ico"), AddressOf ContactButtonClick)
            If Not AM.ButtonExists(AM(enumNames.ContactListToolBar), "ContactListFieldStatistic") Or FirstTime Then _
                AM.AddButton(AM(enumNames.ContactListToolBar), "ContactListFieldStatistic", "Field Statistic", "Field Statistic", AM.GetIconFromRessource("FieldStatistic.ico"), AddressOf ContactButtonClick)

            If Not AM.ButtonExists(AM(enumNames.CompanyDetailToolBar), "CompanyFieldStatistic") Or FirstTime Then _
                AM.AddButton(AM(enumNames.CompanyDetailToolBar), "CompanyFieldStatistic", "Field Statistic", "Field Statistic", AM.GetIconFromRessource("FieldStatistic.ico"), AddressOf CompanyButtonClick)
            If Not AM.ButtonExists(AM(enumNames.CompanyListToolBar), "CompanyListFieldStatistic") Or FirstTime Then _
                AM.AddButton(AM(enumNames.CompanyListToolBar), "CompanyListFieldStatistic", "Field Statistic", "Field Statistic", AM.GetIconFromRessource("FieldStatistic.ico"), AddressOf CompanyButtonClick)

            If Not AM.ButtonExists(AM(enumNames.GroupDetailToolBar), "GroupFieldStatistic") Or FirstTime Then _
                AM.AddButton(AM(enumNames.GroupDetailToolBar), "GroupFieldStatistic", "Field Statistic", "Field Statistic", AM.GetIconFromRessource("FieldStatistic.ico"), AddressOf GroupButtonClick)
            If Not AM.ButtonExists(AM(enumNames.GroupListToolBar), "GroupListFieldStatistic") Or FirstTime Then _
                AM.AddButton(AM(enumNames.GroupListToolBar), "GroupListFieldStatistic", "Field Statistic", "Field Statistic", AM.GetIconFromRessource("FieldStatistic.ico"), AddressOf GroupButtonClick)
            ' Only the tooltip depends on the language; the button text is the same in both
            ' branches.
            If AM.Language = enumLanguage.de Then
                If Not AM.ButtonExists(AM(enumNames.CompanyListToolBar), "CompaniesToContact") Or FirstTime Then AM.AddButton(AM(enumNames.CompanyListToolBar), "CompaniesToContact", "Companies to Contact", "Kontakte zu Firmen suchen", AM.GetIconFromRessource("CompanyToContactView.ico"), AddressOf CompaniesToContact)
            Else
                If Not AM.ButtonExists(AM(enumNames.CompanyListToolBar), "CompaniesToContact") Or FirstTime Then AM.AddButton(AM(enumNames.CompanyListToolBar), "CompaniesToContact", "Companies to Contact", "Companies to Contact Lookup", AM.GetIconFromRessource("CompanyToContactView.ico"), AddressOf CompaniesToContact)
            End If

            ' If an exception is raised, for example because a toolbar is not present, the
            ' remaining buttons are skipped and FirstTime stays set, so the next view change tries
            ' all of them again.
            FirstTime = False
        Catch ex As Exception
        End Try
    End Sub
    Private Sub _App_AfterLogon(ByVal sender As Object, ByVal e As System.EventArgs) Handles _App.AfterLogon
        ' Hosts below major version 11 skip the version check entirely.
        If AM.ActVersion >= 11 Then
            If AM.gLicenser.Licensed Then
                ' And binds tighter than Or, so each pair is one rule: a key below the host
                ' version and below 11, or a host of at least 15, 19 or 21 with a key below 15, 19
                ' or 20 respectively. For example, host 19 with key version 15 matches the third
                ' rule and is withdrawn.
                If AM.gLicenser.KeyData.VersionMajor < AM.ActVersion And AM.gLicenser.KeyData.VersionMajor < 11 Or AM.ActVersion >= 15 And AM.gLicenser.KeyData.VersionMajor < 15 Or AM.ActVersion >= 19 And AM.gLicenser.KeyData.VersionMajor < 19 Or AM.ActVersion >= 21 And AM.gLicenser.KeyData.VersionMajor < 20 Then
                    ' This sets the stored flag, so Licensed stays False for the rest of the
                    ' session, and KeyNotValid makes the form buttons show their warning.
                    AM.gLicenser.Licensed = False
                    AM.gLicenser.KeyNotValid = True
                End If
            End If
        End If
    End Sub

End Class
