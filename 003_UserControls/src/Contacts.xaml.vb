' Shows a WPF form for adding or editing one contact held in a ClsContacts object. ShowForAddNew
' or ShowForUpdate sets the mode, clears or fetches the record, and copies it onto the text boxes,
' combos and check box. save copies the controls back onto the record, refetching it first in
' update mode, then calls Update or AddNew followed by SaveAll. The OK, New and Cancel buttons end
' by raising HideScreenOk or HideScreenCancel so the host can react. Contacts must be assigned
' before any Show call or save, since those paths dereference it without a check.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Crm
Imports APCrmBl
Imports Crm.ClsGroupFields

Partial Public Class CtrlContactsDetail

#Region "Declaration"
    ''' <summary>
    ''' Raised after a successful OK save with the saved record's ContactID, and also by Cancel once
    ''' New has saved at least one record.
    ''' </summary>
    Public Event HideScreenOk(ByVal ContactID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Chooses whether save refetches _ContactID and calls Contacts.Update, or calls
    ''' Contacts.AddNew.
    ''' </summary>
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode
    ''' <summary>
    ''' Inserted into the form title, e.g. "Add new Contacts", or "Update Contacts " followed by the
    ''' contact's name.
    ''' </summary>
    Public WordObject As String = "Contacts"
    Private _Contacts As ClsContacts
    Private _ContactID As Guid
    ''' <summary>
    ''' Host-supplied defaults keyed by ClsContacts property name, which Correction applies to each
    ''' new record. Guid fields are parsed from the value's ToString, so a non-Guid string throws
    ''' there.
    ''' </summary>
    Public DefaulValues As New Hashtable
   
#End Region
#Region "Properties"
    Public Property Contacts() As ClsContacts
        Get
            Return _Contacts
        End Get
        Set(ByVal Value As ClsContacts)
            _Contacts = Value
        End Set
    End Property
    Public Property ContactID() As Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal Value As Guid)
            _ContactID = Value
        End Set
    End Property

  
#End Region
#Region "Correction"

    ''' <summary>
    ''' Copies only the keys present in DefaulValues onto Contacts and leaves other fields as Clear
    ''' left them. For example, a table holding just "GroupId" preselects that group when
    ''' PutInformationOnTheSreen fills the combo next. Non-Guid values are assigned as stored and
    ''' rely on implicit conversion.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("ContactID") Then
            Contacts.ContactID = New Guid(DefaulValues.Item("ContactID").ToString)
        End If
        If DefaulValues.ContainsKey("Name") Then
            Contacts.Name = DefaulValues.Item("Name")
        End If
        If DefaulValues.ContainsKey("Description") Then
            Contacts.Description = DefaulValues.Item("Description")
        End If
        If DefaulValues.ContainsKey("CloudWebSite") Then
            Contacts.CloudWebSite = DefaulValues.Item("CloudWebSite")
        End If
        If DefaulValues.ContainsKey("ViewWebCloud") Then
            Contacts.ViewWebCloud = DefaulValues.Item("ViewWebCloud")
        End If
        If DefaulValues.ContainsKey("Startpage") Then
            Contacts.Startpage = DefaulValues.Item("Startpage")
        End If
        If DefaulValues.ContainsKey("GroupId") Then
            Contacts.GroupId = New Guid(DefaulValues.Item("GroupId").ToString)
        End If
        If DefaulValues.ContainsKey("GuidSender") Then
            Contacts.GuidSender = New Guid(DefaulValues.Item("GuidSender").ToString)
        End If
        If DefaulValues.ContainsKey("GuidReceiver") Then
            Contacts.GuidReceiver = New Guid(DefaulValues.Item("GuidReceiver").ToString)
        End If
        If DefaulValues.ContainsKey("Sequence") Then
            Contacts.Sequence = DefaulValues.Item("Sequence")
        End If
        If DefaulValues.ContainsKey("ExcludeCloudWebsite") Then
            Contacts.ExcludeCloudWebsite = DefaulValues.Item("ExcludeCloudWebsite")
        End If
    End Sub
#End Region
#Region "Show Screen"
    Public Sub ShowForAddNew()
        status = Mode.Addnew

        ' Clear must come before Correction, or the defaults would be wiped, and the screen is
        ' filled last so it shows them.
        Contacts.Clear()
        Correction()
        Call PutInformationOnTheSreen()
       
        txtTitleForm.Text = "Add new " & WordObject

    End Sub
    Public Sub ShowForUpdate(ByVal ContactID As Guid)
        status = Mode.Update

        ' Kept so that save can refetch the same record before writing the edited fields onto it.
        _ContactID = ContactID

        Contacts.Fetch(ContactID)

        ' Built after Fetch so the title carries the stored name.
        txtTitleForm.Text = "Update " & WordObject & " " & Contacts.Name

        Call PutInformationOnTheSreen()
    End Sub
#End Region
#Region "put information"
    ''' <summary>
    ''' Both combos are rebuilt from freshly created ClsContactView and ClsGroups lists each time,
    ''' with the record's value as the initial selection. ViewWebCloud is passed as a string to
    ''' match the "Number" value column.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()


        TxtName.Text = Contacts.Name
        TxtName.Focus()
        TxtDescription.Text = Contacts.Description
        TxtCloudWebSite.Text = Contacts.CloudWebSite
        Dim CloudWebcloud = New Crm.ClsContactView
        CmbViewWebCloud.Init(CloudWebcloud.DvwContactView, "TitleView", "Number", CStr(Contacts.ViewWebCloud))
        TxtStartpage.Text = Contacts.Startpage
        Dim NewGroup As New Crm.ClsGroups
        CmbGroupId.Init(NewGroup.DvwGroups, "GroupName", "GroupID", Contacts.GroupId)
        ChkExcludeCloudWebsite.IsChecked = Contacts.ExcludeCloudWebsite


    End Sub
#End Region
#Region "Save the data"
    ''' <summary>
    ''' Returns False without touching the record when CheckInput fails, because Exit Function
    ''' leaves the default False. It also returns False when Update or AddNew fails, after showing
    ''' ErrorMessage. Otherwise it returns True after SaveAll.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then
            Exit Function
        End If
        ' Set before the write, so it stays True even if Update or AddNew then fails.
        Refresh_Contacts = True
        save = True
        If status = Mode.Update Then
            Contacts.Fetch(_ContactID)

        End If

        Contacts.Name = TxtName.Text
        Contacts.Description = TxtDescription.Text
        Contacts.CloudWebSite = TxtCloudWebSite.Text
        ' An empty selection leaves the existing ViewWebCloud and GroupId untouched. A group
        ' selection is parsed as a Guid.
        If CmbViewWebCloud.SelectedValue.ToString <> "" Then
            Contacts.ViewWebCloud = CmbViewWebCloud.SelectedValue
        End If
        Contacts.Startpage = TxtStartpage.Text
        If CmbGroupId.SelectedValue <> "" Then
            Contacts.GroupId = New Guid(CmbGroupId.SelectedValue)
        End If
        Contacts.ExcludeCloudWebsite = ChkExcludeCloudWebsite.IsChecked


        Select Case status
            Case Mode.Update
                If Not Contacts.Update Then
                    MsgBox(Contacts.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not Contacts.AddNew Then
                    MsgBox(Contacts.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only when Update or AddNew succeeded; the result stays True from the earlier
        ' assignment.
        Contacts.SaveAll()
    End Function
    ''' <summary>
    ''' The host hears HideScreenOk only after a successful save; failed input or a failed save
    ''' keeps the entered data on screen.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then
            Exit Sub
        End If
        RaiseEvent HideScreenOk(Contacts.ContactID)
    End Sub
#End Region
#Region "Cancel"
    ''' <summary>
    ''' Once New has saved records, cancelling still reports OK, passing whatever ContactID Contacts
    ''' holds at that point, so the host can treat the session as having produced data.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(Contacts.ContactID)
        End If

    End Sub
#End Region
#Region " Input Checks"
    ''' <summary>
    ''' Only the name is required; an empty name moves focus to TxtName and returns False. When
    ''' options.Sound is off, R appends a line break to each message and a message box is shown. The
    ''' text is passed to speech output in either case.
    ''' </summary>
    Public Function CheckInput() As Boolean
        Dim erg As Boolean = True
        Dim R As String = ""
        If Not options.Sound Then
            R = vbNewLine
        End If

        If status = Mode.Addnew Then
        End If

        Dim Msg As String
        If TxtName.Text = "" Then
            Msg = Msg & "Name is a required field. " & R
            TxtName.Focus()
            TxtName.Tag = "1"

            TxtName.Tag = "2"
            erg = False
        End If
        If Msg <> "" Then
            If Not options.Sound Then
                NorviTia.clsMessageBox.MessageBoxOK(Msg, "Input Error", Window.GetWindow(Me))
            End If
            NorviTia.speaker.Speak("" & Msg)

        End If

        Return erg
    End Function
#End Region
#Region "Multipe Add"
    Private _MultipeAdd As Boolean
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal Value As Boolean)
            _MultipeAdd = Value
        End Set

    End Property
    ''' <summary>
    ''' Saves the current record, then sets multiple-add so a later Cancel reports OK, and resets
    ''' the form for the next new contact.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then
            Exit Sub
        End If
        MultipeAdd = True
        ShowForAddNew()
    End Sub
#End Region
#Region "Clear Footnote information"
    ''' <summary>
    ''' Each input control's GotFocus handler below calls ClossPopups.
    ''' </summary>
    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtCloudWebSite_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtCloudWebSite.GotFocus
        ClossPopups()
    End Sub
    Private Sub CmbViewWebCloud_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbViewWebCloud.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtStartpage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtStartpage.GotFocus
        ClossPopups()
    End Sub
    Private Sub CmbGroupId_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupId.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkExcludeCloudWebsite_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkExcludeCloudWebsite.GotFocus
        ClossPopups()
    End Sub
    Public Sub ClossPopups()
        Try

        Catch
        End Try
    End Sub

#End Region
#Region "Add button sutton"
    ''' <summary>
    ''' Administrators get the group editor as a modal dialog owned by this window. Afterwards the
    ''' combo is reloaded from a new ClsGroups so the list reflects the editor's changes. The reload
    ''' keeps the combo's current pick, or the record's GroupId if nothing was picked. Other users
    ''' only see a message.
    ''' </summary>
    Public Sub CmbGroupIdButtonClick() Handles CmbGroupId.ButtonClicked
        If user.Administrator Then
            Dim GroupSr As New ScrGroupsGrid2
            Dim group As Guid = Contacts.GroupId
            If CmbGroupId.SelectedValue <> "" Then
                group = New Guid(CmbGroupId.SelectedValue)
            End If

            GroupSr.Owner = Window.GetWindow(Me)
            GroupSr.ShowDialog()
            Dim NewendGroup As New Crm.ClsGroups
            CmbGroupId.Init(NewendGroup.DvwGroups, "GroupName", "GroupID", group)
        Else
            NorviTia.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If

    End Sub
#End Region
End Class
