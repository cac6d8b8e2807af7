Imports NorviTia

''' <summary>
''' What the detail controls of the Scr*Detail windows share, after CtrlContactsDetail: a record of
''' their Crm class shown for a new one (its DefaulValues applied) or for an update, saved through
''' AddNew or Update on OK, and the outcome reported by HideScreenOk (the record's ID) or
''' HideScreenCancel. New saves and clears the form for the next record; after that, Cancel reports
''' OK, as those records are stored. The XAML of a control binds its text boxes and check boxes to
''' the record; a PasswordBox or DropDownData carries the name of its property in Tag, and a
''' DropDownData tagged GroupID lists the categories.
''' </summary>
Public MustInherit Class CtrlDetail
    Inherits UserControl
    Public Event HideScreenOk(ByVal ID As Guid)
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Protected IsNew As Boolean
    Private MultipeAdd As Boolean

    Private WordObject As String
    Private KeyName As String
    Private RequiredField As TextBox

    ''' <summary>
    ''' The record edited (a Crm class with Clear, Fetch, AddNew, Update and ErrorMessage).
    ''' </summary>
    Protected MustOverride ReadOnly Property Record As Object

    ''' <summary>
    ''' The kind of record for the title, the name of its ID property and the text box that may not
    ''' stay empty.
    ''' </summary>
    Protected Sub Describe(ByVal WordObject As String, ByVal KeyName As String, ByVal RequiredField As TextBox)
        Me.WordObject = WordObject
        Me.KeyName = KeyName
        Me.RequiredField = RequiredField
    End Sub

    Private ReadOnly Property RecordID As Guid
        Get
            Return CType(CallByName(Record, KeyName, CallType.Get), Guid)
        End Get
    End Property

    ''' <summary>
    ''' Fills the lists of the form other than the categories.
    ''' </summary>
    Protected Overridable Sub PutLists()
    End Sub

    ''' <summary>
    ''' Runs when the form is in the record, before the record is stored.
    ''' </summary>
    Protected Overridable Sub BeforeSave()
    End Sub

    Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
        MyBase.OnInitialized(e)
        AddHandler CType(FindName("BtnOK"), StButton).Click, AddressOf BtnOk_Click
        AddHandler CType(FindName("BtnCancel"), StButton).Click, AddressOf BtnCancel_Click
        AddHandler CType(FindName("BtnNew"), StButton).Click, AddressOf BtnNew_Click
        For Each Group In Fields.OfType(Of DropDownData).Where(Function(d) CStr(d.Tag) = "GroupID")
            AddHandler Group.ButtonClicked, Sub() GroupButtonClick(Group)
        Next
    End Sub

    Public Sub ShowForAddNew()
        IsNew = True
        NewRecord(Record, DefaulValues)
        PutInformationOnTheSreen("Add new " & WordObject)
    End Sub

    Public Sub ShowForUpdate(ByVal ID As Guid)
        IsNew = False
        Record.Fetch(ID)
        PutInformationOnTheSreen("Update " & WordObject & " " & CStr(CallByName(Record, RequiredName, CallType.Get)))
    End Sub

    ''' <summary>
    ''' The property the required text box shows.
    ''' </summary>
    Private Function RequiredName() As String
        Return RequiredField.GetBindingExpression(TextBox.TextProperty).ParentBinding.Path.Path
    End Function

    ''' <summary>
    ''' Every element of the form, the nested ones too.
    ''' </summary>
    Private Function Fields(Optional ByVal Parent As DependencyObject = Nothing) As IEnumerable(Of DependencyObject)
        Dim Found As New List(Of DependencyObject)
        For Each Child In LogicalTreeHelper.GetChildren(If(Parent, Me)).OfType(Of DependencyObject)
            Found.Add(Child)
            If Not TypeOf Child Is UserControl Then Found.AddRange(Fields(Child))
        Next
        Return Found
    End Function

    Private Sub PutInformationOnTheSreen(ByVal Title As String)
        CType(FindName("txtTitleForm"), TextBlock).Text = Title
        DataContext = Nothing
        DataContext = Record
        For Each Box In Fields.OfType(Of PasswordBox)
            Box.Password = CStr(CallByName(Record, CStr(Box.Tag), CallType.Get))
        Next
        For Each Group In Fields.OfType(Of DropDownData).Where(Function(d) CStr(d.Tag) = "GroupID")
            Group.Init(New Crm.ClsGroups().DvwGroups, "GroupName", "GroupID", CType(CallByName(Record, "GroupID", CallType.Get), Guid))
        Next
        PutLists()
        RequiredField.Focus()
    End Sub

    ''' <summary>
    ''' Copies the form into the record; a list without a choice leaves its property as it is.
    ''' </summary>
    Private Sub TakeInformationFromTheScreen()
        For Each Field In Fields.OfType(Of FrameworkElement)
            For Each Bound In {Field.GetBindingExpression(TextBox.TextProperty), Field.GetBindingExpression(CheckBox.IsCheckedProperty)}
                If Bound IsNot Nothing Then Bound.UpdateSource()
            Next
            If TypeOf Field Is PasswordBox Then CallByName(Record, CStr(Field.Tag), CallType.Set, CType(Field, PasswordBox).Password)
            Dim List = TryCast(Field, DropDownData)
            If List IsNot Nothing AndAlso List.SelectedValue <> "" Then
                Correction(Record, New Hashtable From {{CStr(List.Tag), List.SelectedValue}})
            End If
        Next
    End Sub

    Public Function save() As Boolean
        If Not CheckInput() Then Return False
        TakeInformationFromTheScreen()
        BeforeSave()
        If IsNew Then
            If Not Record.AddNew() Then
                MsgBox(Record.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                Return False
            End If
        ElseIf Not Record.Update() Then
            MsgBox(Record.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
            Return False
        End If
        Crm.Refresh.AllRefresh()
        Return True
    End Function

    ''' <summary>
    ''' The required field may not be empty; with sound on, the message is spoken instead of shown.
    ''' </summary>
    Public Function CheckInput() As Boolean
        If RequiredField.Text <> "" Then Return True
        Dim Msg As String = RequiredName() & " is a required field. "
        RequiredField.Focus()
        If Not options.Sound Then clsMessageBox.MessageBoxOK(Msg, "Input Error", Window.GetWindow(Me))
        speaker.Speak(Msg)
        Return False
    End Function

    Private Sub BtnOk_Click()
        If save() Then RaiseEvent HideScreenOk(RecordID)
    End Sub

    Private Sub BtnCancel_Click()
        If MultipeAdd Then
            RaiseEvent HideScreenOk(RecordID)
        Else
            RaiseEvent HideScreenCancel()
        End If
    End Sub

    Private Sub BtnNew_Click()
        If Not save() Then Return
        MultipeAdd = True
        ShowForAddNew()
    End Sub

    ''' <summary>
    ''' An administrator may open the categories from a category list; the list is read again after.
    ''' </summary>
    Private Sub GroupButtonClick(ByVal Group As DropDownData)
        If Not user.Administrator Then
            clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
            Return
        End If
        Dim GroupSr As New ScrGroupsGrid2
        GroupSr.Owner = Window.GetWindow(Me)
        GroupSr.ShowDialog()
        Dim Current As String = Group.SelectedValue
        Group.Init(New Crm.ClsGroups().DvwGroups, "GroupName", "GroupID", Current)
    End Sub
End Class
