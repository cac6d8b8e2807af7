Imports System.Data.OleDb
Imports Crm

''' <summary>
''' The rights of the user groups: a row of a GroupTo* table gives a group the right to an item (or,
''' for a group with EveryThingExceptThis, takes it away); for forbidden sites and words it makes
''' them forbidden to the group. The kinds are the TypeLink numbers of the Mix view.
''' </summary>
Public Module GroupRights
    Public Const ForbiddenSite As Integer = 10
    Public Const ForbiddenWord As Integer = 11

    ''' <summary>
    ''' For each kind: the table, its key column and its item column.
    ''' </summary>
    Private ReadOnly Tables As New Dictionary(Of Integer, String()) From {
        {TypeControl.favorites, {"GroupToFavorites", "FavoriteToGroupID", "FavoriteID"}},
        {TypeControl.RssFeed, {"GroupToRssFeed", "RssFeedToGroupID", "RssFeedID"}},
        {TypeControl.SearchPage, {"GroupToSearchRobots", "SearchRobotToGroupID", "SearchRobotsID"}},
        {TypeControl.Map, {"GroupToMap", "MapToGroupID", "MapID"}},
        {TypeControl.Cloud, {"GroupToClouds", "CloudToGroupID", "CloudID"}},
        {TypeControl.SearchPageMultiSeach, {"GroupToMultipleSearch", "MultipleSearchToGroupID", "MultipeSearchID"}},
        {TypeControl.multipleLink, {"GroupToMultipleLink", "MultipleLinkToGroupID", "MutipleLinkID"}},
        {TypeControl.windowsProgram, {"GroupToWindowsProgram", "WindowsProgramToGroupID", "WindowProgramID"}},
        {ForbiddenSite, {"GroupToForbidden", "ForbiddenToGroupID", "ForbiddenID"}},
        {ForbiddenWord, {"GroupToForBiddenWords", "GroupToForBiddenWordsID", "ForbiddenWordID"}}}

    Private Function Key(ByVal UserGroupID As Guid, ByVal ItemID As Guid) As OleDbParameter()
        Return {New OleDbParameter("UserGroupID", OleDbType.Guid) With {.Value = UserGroupID},
                New OleDbParameter("ItemID", OleDbType.Guid) With {.Value = ItemID}}
    End Function

    Public Function HasRight(ByVal UserGroupID As Guid, ByVal Kind As Integer, ByVal ItemID As Guid) As Boolean
        Dim T = Tables(Kind)
        Return ClsGlobal.Query("Select Top 1 * From " & T(0) & " Where UserGroupID = @UserGroupID And " & T(2) & " = @ItemID", Key(UserGroupID, ItemID)).Count > 0
    End Function

    ''' <summary>
    ''' Gives the right (one row) or takes it away (no row).
    ''' </summary>
    Public Sub SetRight(ByVal UserGroupID As Guid, ByVal Kind As Integer, ByVal ItemID As Guid, ByVal Granted As Boolean)
        Dim T = Tables(Kind)
        ClsGlobal.QueryNoView("Delete From " & T(0) & " Where UserGroupID = @UserGroupID And " & T(2) & " = @ItemID", Key(UserGroupID, ItemID))
        If Granted Then
            ClsGlobal.QueryNoView("Insert Into " & T(0) & " (" & T(1) & ", UserGroupID, " & T(2) & ") Values (@ID, @UserGroupID, @ItemID)",
                                  {New OleDbParameter("ID", OleDbType.Guid) With {.Value = Guid.NewGuid}}.Concat(Key(UserGroupID, ItemID)).ToArray)
        End If
    End Sub

    ''' <summary>
    ''' Every item a right can be given to (ItemID, Name, Kind), with Granted for the user group.
    ''' </summary>
    Public Function GetRights(ByVal UserGroupID As Guid) As DataView
        Dim Items = ClsGlobal.Query("Select MixID As ItemID, Name, TypeLink As Kind From Mix Where TypeLink < " & CInt(TypeControl.PageSpecial) &
                                    " Union All Select ForBiddenID, Name, " & ForbiddenSite & " From Forbidden" &
                                    " Union All Select ForbiddenWordID, Word, " & ForbiddenWord & " From ForbiddenWords")
        Items.Table.Columns.Add("Granted", GetType(Boolean))
        For Each Item As DataRowView In Items
            Item("Granted") = HasRight(UserGroupID, CInt(Item("Kind")), CType(Item("ItemID"), Guid))
        Next
        Items.Sort = "Kind, Name"
        Return Items
    End Function
End Module
