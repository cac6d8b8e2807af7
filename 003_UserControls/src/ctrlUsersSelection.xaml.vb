' Shows a list of users and lets the user pick one, either by clicking a row or by pressing Enter
' in the search box when only one match is left. The list is bound to a DataView from
' Crm.ClsUsers, and the view is rebuilt each time the search text changes. Picking a row stores
' its UserID, sets ReturnOk and raises ClickItem. ExtraFilter should be set before Load so that it
' applies to the first listing.
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Public Class ListViewItemStyleSelectorUsers
    Inherits StyleSelector
    Dim i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

    End Function

End Class
''' <summary>
''' Interaction logic for ctrlUsersSelection.xaml
''' </summary>
Partial Public Class CtrlUsersSelection
    Public SelectionView As viewLayout
    Public users As New Crm.ClsUsers
    Private _IsLoading As Boolean
    Private dvw As DataView
    ''' <summary>
    ''' Row filter expression joined with AND onto the name search. An empty string means no extra
    ''' restriction.
    ''' </summary>
    Public ExtraFilter As String = ""
    Public Enum viewLayout As Integer
        Alfabet
        Tree
        Block
    End Enum
    Public Event ClickItem(ByVal UserID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()
    Public Sub itemMouseOver(sender As Object, e As System.Windows.Input.MouseEventArgs)

    End Sub
    Private Sub LstUsers_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstUsers.MouseUp
        ' Only a left-button release commits the choice, so one click on a row raises ClickItem
        ' straight away.
        If (e.ChangedButton = Input.MouseButton.Left) Then
            OkClick()
        End If
    End Sub
    Private Sub LstUsers_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstUsers.SelectionChanged

    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Refills the list from ExtraFilter alone, which drops any current search text, and then gives
    ''' focus back to the search box. Clicking the corner image calls it to reset the list.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        loadAlfabet()
        LstUsers.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    Public Function loadAlfabet()

        dvw = users.GetListUsers(ExtraFilter)
        LstUsers.DataContext = dvw

    End Function
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Function IsItemSelected() As Boolean
        If (LstUsers.SelectedIndex <> -1) Then
            Return True
        End If
        Return False
    End Function
    Public Function GetUserID() As Guid
        If (LstUsers.SelectedIndex <> -1) Then
            Dim row As DataRowView
            row = DirectCast(LstUsers.SelectedItem, DataRowView)
            ' The UserID column value goes through Crm.ClsGuid.ToGuid, and that result is passed
            ' to the Guid constructor.
            Return New Guid(Crm.ClsGuid.ToGuid(row("UserID")))
        End If
    End Function
    Public Sub OkClick()
        If (LstUsers.SelectedIndex <> -1) Then
            UserID = GetUserID()
            RaiseEvent ClickItem(UserID)
            ReturnOk = True
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _userid As New Guid
    Public Property UserID() As Guid
        Get
            UserID = _userid
        End Get
        Set(ByVal value As Guid)
            _userid = value
        End Set
    End Property
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        ' Single quotes are doubled so the text stays a valid literal in the filter: typing it's
        ' becomes it''s. Typing an gives Name like '%an%', which matches any name that contains
        ' it.
        Dim safeTxt As String = Replace(txt, "'", "''")
        If (ExtraFilter <> "") Then
            dvw = users.GetListUsers("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = users.GetListUsers("Name like '%" & safeTxt & "%'")
        End If
        ' Sorting by Name after every search keeps the results alphabetical, whatever order
        ' GetListUsers returns.
        dvw.Sort = "Name"
        LstUsers.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Passes an empty filter, so this listing leaves out ExtraFilter.
        dvw = users.GetListUsers("")
        dvw.Sort = "Name"
        LstUsers.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub CtrlUsersSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        'If there is only 1 option then Select it
        If (LstUsers.Items.Count = 1) Then
            ' The row must be selected first, because OkClick does nothing while SelectedIndex is
            ' -1.
            LstUsers.SelectedIndex = 0
            OkClick()
        End If
    End Sub
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
