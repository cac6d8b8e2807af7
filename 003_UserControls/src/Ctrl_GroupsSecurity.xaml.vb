''' <summary>
''' The edit tab of the users' administration: the user groups, and for the one chosen every item
''' with a check box that gives or takes its right (GroupRights), forbidden sites and words
''' included; the users with their passwords; the forbidden sites and words themselves.
''' </summary>
Public Class Ctrl_GroupsSecurity
    Private ReadOnly UserGroups As New Crm.ClsUserGroups

    Public Sub New()
        InitializeComponent()
        DataGridForbidden.initCtrl()
        DataGridForbiddenWords.initCtrl()
        LoadUserGroups()
    End Sub

    Private Sub LoadUserGroups()
        UserGroups.ResetList()
        LstUserGroups.DataContext = UserGroups.DvwUserGroups
        If LstUserGroups.Items.Count > 0 Then LstUserGroups.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The rights of the chosen group, read again when the group or the tab changes, so items and
    ''' forbidden sites added meanwhile are listed.
    ''' </summary>
    Private Sub ShowRights(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles TabAdmin.SelectionChanged
        If e.OriginalSource IsNot TabAdmin AndAlso e.OriginalSource IsNot LstUserGroups Then Return
        If LstUserGroups.SelectedValue Is Nothing Then Return
        LstRights.DataContext = GetRights(CType(LstUserGroups.SelectedValue, Guid))
    End Sub

    Private Sub RightClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Box = CType(sender, CheckBox)
        Dim Item = CType(Box.DataContext, DataRowView)
        SetRight(CType(LstUserGroups.SelectedValue, Guid), CInt(Item("Kind")), CType(Item("ItemID"), Guid), Box.IsChecked = True)
        Item("Granted") = Box.IsChecked = True
        Crm.Refresh.AllRefresh()
    End Sub

    ''' <summary>
    ''' A new or changed user group through its detail window.
    ''' </summary>
    Private Sub EditUserGroup(ByVal UserGroupID As Guid)
        Dim Form As New ScrUserGroupsDetail With {.UserGroups = UserGroups, .Owner = Window.GetWindow(Me)}
        If UserGroupID = Guid.Empty Then Form.StatusAddNew() Else Form.StatusUpdate(UserGroupID)
        Form.ShowDialog()
        If CStr(Form.Tag) = "OK" Then LoadUserGroups()
    End Sub

    Private Sub BtnNew_Click() Handles BtnNew.Click
        EditUserGroup(Guid.Empty)
    End Sub

    Private Sub BtnUpdate_Click() Handles BtnUpdate.Click
        If LstUserGroups.SelectedValue IsNot Nothing Then EditUserGroup(CType(LstUserGroups.SelectedValue, Guid))
    End Sub

    Private Sub BtnDelete_Click() Handles BtnDelete.Click
        If LstUserGroups.SelectedValue Is Nothing Then Return
        If Not NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the user group " & CType(LstUserGroups.SelectedItem, DataRowView)("GroupName").ToString & "?", "Delete", Window.GetWindow(Me)) Then Return
        UserGroups.Fetch(CType(LstUserGroups.SelectedValue, Guid))
        If Not UserGroups.Delete() Then MsgBox(UserGroups.ErrorMessage)
        LoadUserGroups()
    End Sub
End Class
