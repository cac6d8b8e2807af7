''' <summary>
''' The edit tab of the rights: the user groups on the left; for the one chosen, every item with a
''' check box that gives or takes its right (GroupRights), forbidden sites and words included.
''' </summary>
Public Class Ctrl_GroupsSecurity
    Public Sub New()
        InitializeComponent()
        LstUserGroups.DataContext = New Crm.ClsUserGroups().DvwUserGroups
        If LstUserGroups.Items.Count > 0 Then LstUserGroups.SelectedIndex = 0
    End Sub

    Private Sub LstUserGroups_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstUserGroups.SelectionChanged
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
End Class
