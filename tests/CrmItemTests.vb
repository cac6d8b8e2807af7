Imports Crm

''' <summary>
''' The data classes the screens and the main window use, as they call them.
''' </summary>
Public Class CrmItemTests
    Inherits DatabaseTest

    <Fact>
    Public Sub FavoritesFollowTheRightsAndTheSequence()
        ' A category row is made first, so the favorite's list row carries the category name in
        ' the joined GroupsGroupName column.
        Dim g As New ClsGroups With {.GroupName = "News"}
        g.AddNew()
        Dim f As New ClsFavorites
        ' HasItems reports False until a favorite is added here.
        Assert.False(f.HasItems())
        f.Name = "Paper"
        f.Url = "http://paper.example"
        f.GroupID = g.GroupID
        f.PopupBlocker = True
        ' AddNew returns False on failure and leaves the reason in ErrorMessage, which becomes the
        ' assert's message.
        Assert.True(f.AddNew(), f.ErrorMessage)
        Dim other As New ClsFavorites With {.Name = "Private", .UserID = Guid.NewGuid, .PrivateItem = True}
        Assert.True(other.AddNew(), other.ErrorMessage)
        ' AddNew gives the new favorite a Sequence one above the last. The second one follows the
        ' first by one even though it belongs to another user and is private.
        Assert.Equal(f.Sequence + 1, other.Sequence)
        Assert.True(f.HasItems())
        ' ExistsName matches names without regard to case.
        Assert.True(f.ExistsName("PAPER"))
        Assert.Equal("News", f.GetListFavorites(" GroupName = 'News'")(0)("GroupsGroupName"))
        ' GetGroupName returns one row, for the single category made above.
        Assert.Equal(1, f.GetGroupName().Count)

        ' For a non-administrator with new user and group IDs, the rights filter hides both
        ' favorites. A criterion that both names match therefore still returns nothing.
        LogOn(Guid.NewGuid, Guid.NewGuid, False)
        Assert.Equal(0, f.GetListFavorites("Name like '%a%'").Count)
        ' EveryThingExceptThis inverts the group's rights. The public favorite, which has no right
        ' for the group, becomes visible, while the other user's private favorite stays hidden.
        LogOn(Guid.NewGuid, Guid.NewGuid, False, EveryThingExceptThis:=True)
        Assert.Equal("Paper", f.GetListFavorites("")(0)("Name"))
        Assert.Equal(1, f.GetListFavorites("").Count)

        ' A second instance reads the stored values back. After Delete, Fetch returns False and
        ' Name is left empty.
        Dim read As New ClsFavorites
        Assert.True(read.Fetch(f.FavoriteID))
        Assert.True(read.PopupBlocker)
        Assert.Equal("http://paper.example", read.Url)
        Assert.True(read.Delete())
        Assert.False(read.Fetch(f.FavoriteID))
        Assert.Equal("", read.Name)
    End Sub

    ''' <summary>
    ''' The cloud applications panel lists them, alphabetically or by category; the web-app tab
    ''' logs on with what is stored.
    ''' </summary>
    <Fact>
    Public Sub CloudApplicationsAreListedAndKeepTheirLogon()
        ' Password and secure-connection flag are set by a later Update, so reading them back
        ' shows that Update writes those columns.
        Dim g As New ClsGroups With {.GroupName = "Work"}
        g.AddNew()
        Dim c As New ClsClouds With {.Name = "Mail", .Url = "http://mail.example", .Logon = "me", .GroupID = g.GroupID}
        Assert.False(c.HasItems())
        Assert.True(c.AddNew(), c.ErrorMessage)
        c.PassWord = "pw"
        c.SecuredConnection = True
        Assert.True(c.Update(), c.ErrorMessage)
        ' GetListClouds takes an SQL criterion, here a like with wildcards.
        Assert.Equal(1, c.GetListClouds("Name like '%ai%'").Count)
        ' GetGroupName returns the categories of the stored clouds with their GroupName column.
        Assert.Equal("Work", c.GetGroupName()(0)("GroupName"))
        Dim read As New ClsClouds
        Assert.True(read.Fetch(c.CloudID))
        Assert.Equal("me", read.Logon)
        Assert.Equal("pw", read.PassWord)
        Assert.True(read.SecuredConnection)
        ' Once the only cloud is deleted, HasItems is False again.
        Assert.True(c.Delete())
        Assert.False(c.HasItems())
    End Sub

    <Fact>
    Public Sub SearchItemsOfAMultipleSearchAreCheckedAndListedInOrder()
        Dim s As New ClsSearch With {.Name = "Wiki", .Url = "http://wiki.example/?q=XYZ"}
        Assert.True(s.AddNew(), s.ErrorMessage)
        Dim ms As New ClsMultipleSearch With {.Name = "All"}
        ms.AddNew()
        ' The link row ties the search to the multiple search, which is what the join below relies
        ' on.
        Dim link As New ClsMultipleSearch_To_Search With {.MultipeSearchID = ms.MultipeSearchID, .SearchID = s.SearchID}
        link.AddNew()

        Dim read As New ClsSearch
        Assert.True(read.Fetch(s.SearchID))
        read.Checked = True
        Assert.True(read.Update(), read.ErrorMessage)
        ' SqlSpecial replaces the list query. Both joined tables have a SearchID column, so
        ' Search.SearchID is aliased to give the view one column to read.
        Dim grid As New ClsSearch With {.SqlSpecial = "SELECT Search.SearchID  As SearchID, * FROM Search INNER JOIN MultipleSearch_To_Search ON Search.SearchID = MultipleSearch_To_Search.SearchID"}
        Dim rows = grid.DvwSearch
        ' The filter runs in memory on the DataView, matching the GUID column against its quoted
        ' string form.
        rows.RowFilter = " MultipeSearchID =  '" & ms.MultipeSearchID.ToString & "'"
        rows.Sort = "Sequence"
        Assert.Equal(1, rows.Count)
        Assert.Equal(s.SearchID, rows(0)("SearchID"))
        Assert.Equal(True, rows(0)("Checked"))
        ' ResetList makes DvwSearch read the rows again, so the count reflects the delete.
        Assert.True(read.Delete())
        grid.ResetList()
        Assert.Equal(0, grid.DvwSearch.Count)
    End Sub

    <Fact>
    Public Sub StoredPasswordsAreFoundByUserAndName()
        ' The password row is stored under the administrator's user ID, which the criterion below
        ' selects.
        Dim p As New ClsPsWds With {.PassWordName = "bank", .LogonID = "ann", .Pswd = "1234", .Hint = "pin", .UserID = AdminUserID}
        Assert.True(p.AddNew(), p.ErrorMessage)
        ' The criterion is raw SQL with the GUID written in the database's {guid {...}} literal
        ' form. The name compare ignores case, so 'Bank' finds 'bank'.
        Dim found = p.GetListPsWds(" UserID = {guid {" & AdminUserID.ToString & "}} And PassWordName = 'Bank'")
        Assert.Equal(1, found.Count)
        Dim read As New ClsPsWds
        Assert.True(read.Fetch(CType(found(0)("PsWdID"), Guid)))
        Assert.Equal("1234", read.Pswd)
        Assert.Equal("pin", read.Hint)
        Assert.True(read.Delete())
        Assert.Equal(0, p.GetListPsWds("").Count)
    End Sub

    <Fact>
    Public Sub HistoryRowsAreListedNewestFirstForTheUser()
        ' Visits are added out of order, so the sort below, and not insertion order, decides which
        ' row comes first.
        For Each d In {1, 3, 2}
            Dim h As New ClsHistory With {.Url = "http://day" & d & ".example", .NameUrl = "Day " & d, .NavigateDate = New Date(2024, 1, d, 10, 0, 0), .NavigateDateBack = New Date(2024, 1, d), .UserID = AdminUserID}
            Assert.True(h.AddNew(), h.ErrorMessage)
        Next
        ' A visit by another user, which the user filter must leave out.
        Dim other As New ClsHistory With {.Url = "http://x.example", .UserID = Guid.NewGuid, .NavigateDate = Now}
        other.AddNew()
        Dim list As New ClsHistory
        ' Sort and RowFilter apply to the DataView, so the newest of the administrator's three
        ' visits, day 3, comes first.
        list.DvwHistory.Sort = "NavigateDate Desc"
        list.DvwHistory.RowFilter = "userID = '" & AdminUserID.ToString & "'"
        Assert.Equal(3, list.DvwHistory.Count)
        Assert.Equal("Day 3", list.DvwHistory(0)("NameUrl"))
        Assert.Equal(New Date(2024, 1, 3, 10, 0, 0), list.DvwHistory(0)("NavigateDate"))
    End Sub

    <Fact>
    Public Sub SettingsPagesAreFoundByCodeAndAddedOnce()
        ' The database already holds settings pages: one with code IE, restricted to ADMIN, and
        ' none with code FTP.
        Dim p As New ClsPageSpecial
        Assert.True(p.HasItems())
        Dim ie = p.GetListPageSpecial("Code = 'IE'")
        Assert.True(p.Fetch(CType(ie(0)("PageSpecialID"), Guid)))
        Assert.Equal("ADMIN", p.Rights)
        Assert.Equal(0, p.GetListPageSpecial("Code = 'FTP'").Count)
        Dim ftp As New ClsPageSpecial With {.Name = "Make Cloud Website", .Code = "FTP", .Sequence = 5, .Rights = "ADMIN"}
        Assert.True(ftp.AddNew(), ftp.ErrorMessage)
        Assert.Equal(1, p.GetListPageSpecial("Code = 'FTP'").Count)
    End Sub

    <Fact>
    Public Sub FavoriteGroupMembersKeepTheirKindAndOrder()
        ' A favorite group holds members of different kinds. TypeLinkId gives the kind and
        ' ReferenceID points to the member's row.
        Dim group As New ClsMultipleLink With {.Name = "Morning"}
        group.AddNew()
        Dim fav As New ClsFavorites With {.Name = "Paper"}
        fav.AddNew()
        Dim first As New ClsMultipleLink_To_Link With {.MultipleLinkID = group.MutipleLinkID, .ReferenceID = fav.FavoriteID, .TypeLinkId = 1}
        Assert.True(first.AddNew(), first.ErrorMessage)
        ' This ReferenceID points to no stored row, and AddNew still returns True.
        Dim second As New ClsMultipleLink_To_Link With {.MultipleLinkID = group.MutipleLinkID, .ReferenceID = Guid.NewGuid, .TypeLinkId = 4}
        Assert.True(second.AddNew(), second.ErrorMessage)
        ' Each new member of the group gets a Sequence one above the last.
        Assert.Equal(first.Sequence + 1, second.Sequence)

        ' ClsGlobal.Query runs raw SQL; ordering by Sequence makes row 0 the first member added.
        Dim rows = ClsGlobal.Query("SELECT *  From  MultipleLink_To_Link  where MultipleLinkID ='" + group.MutipleLinkID.ToString + "' Order by Sequence")
        Dim read As New ClsMultipleLink_To_Link
        Assert.True(read.Fetch(CType(rows(0)("MultipleToLinkID"), Guid)))
        ' The stored TypeLinkId of 1 reads back as TypeControl.favorites.
        Assert.Equal(CInt(TypeControl.favorites), read.TypeFavorite)
        Assert.Equal(fav.FavoriteID, read.ReferenceID)
        ' The member is moved behind the second by setting a higher Sequence and calling Update.
        read.Sequence = second.Sequence + 1
        Assert.True(read.Update(), read.ErrorMessage)
        ' This join lists only members of TypeLinkID 1 together with their favorite's name, so the
        ' member with the unstored reference is absent.
        Dim grid As New ClsMultipleLink_To_Link With {.SqlSpecial = "SELECT  'Link' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.Sequence, Favorites.Name as Name From MultipleLink_To_Link inner join favorites on MultipleLink_To_Link.ReferenceID = favorites.FavoriteID where TypeLinkID = 1"}
        Assert.Equal("Paper", grid.DvwMultipleLink_To_Link(0)("Name"))
        Assert.True(second.Delete())
        ' Fetch on the deleted member's ID returns False.
        Assert.False(read.Fetch(second.MultipleToLinkID))
    End Sub

    <Fact>
    Public Sub AllItemsListEveryKindAndTellItsType()
        ' One item of each kind is added, keyed by its TypeControl, so the mixed list can be
        ' checked for every ID and type.
        Dim ids As New Dictionary(Of TypeControl, Guid)
        Dim f As New ClsFavorites With {.Name = "A favorite"} : f.AddNew() : ids(TypeControl.favorites) = f.FavoriteID
        Dim r As New ClsRssFeed With {.Name = "A feed"} : r.AddNew() : ids(TypeControl.RSSFeed) = r.RssFeedID
        Dim s As New ClsSearchRobots With {.Name = "A search site"} : s.AddNew() : ids(TypeControl.SearchPage) = s.SearchRobotsID
        Dim m As New ClsMap With {.Name = "A folder"} : m.AddNew() : ids(TypeControl.Map) = m.MapID
        Dim c As New ClsClouds With {.Name = "A cloud"} : c.AddNew() : ids(TypeControl.Cloud) = c.CloudID
        Dim ms As New ClsMultipleSearch With {.Name = "A multiple search"} : ms.AddNew() : ids(TypeControl.SearchPageMultiSeach) = ms.MultipeSearchID
        Dim ml As New ClsMultipleLink With {.Name = "A favorite group"} : ml.AddNew() : ids(TypeControl.multipleLink) = ml.MutipleLinkID
        Dim w As New ClsWindowsProgram With {.Name = "A program"} : w.AddNew() : ids(TypeControl.windowsProgram) = w.WindowProgramID
        ' No settings page is added: the existing page with code SET stands for the PageSpecial
        ' kind.
        Dim settings = New ClsPageSpecial().GetListPageSpecial("Code = 'SET'")
        ids(TypeControl.PageSpecial) = CType(settings(0)("PageSpecialID"), Guid)

        Dim mix As New ClsMix
        Dim list = mix.GetListMix("")
        ' The administrator's count is the eight items added above plus fifteen other rows.
        Assert.Equal(8 + 15, list.Count)
        For Each kind In ids
            ' MixID goes through ClsGuid.ToGuid and New Guid before it is compared with the stored
            ' ID.
            Dim row = list.Cast(Of DataRowView).Single(Function(v) New Guid(ClsGuid.ToGuid(v("MixID"))) = kind.Value)
            Assert.Equal(CInt(kind.Key), row("TypeLink"))
            ' GetMixType gives the same TypeControl number from the ID alone. An unknown ID gives
            ' 0.
            Assert.Equal(CInt(kind.Key), mix.GetMixType(kind.Value))
        Next
        Assert.Equal(0, mix.GetMixType(Guid.NewGuid))
        ' Fetch finds an item of any kind by its ID, here the folder.
        Assert.True(mix.Fetch(ids(TypeControl.Map)))
        Assert.Equal("A folder", mix.Name)
        ' Two item names contain search, but only one of them has TypeLink 3.
        Assert.Equal(1, mix.GetListMix("Name like '%search%' and TypeLink = 3").Count)

        ' A non-administrator with new IDs sees fifteen rows. Granting the logged-on user's group
        ' the folder through ClsGroupToMap makes the folder appear.
        LogOn(Guid.NewGuid, Guid.NewGuid, False)
        Assert.Equal(15, mix.GetListMix("").Count)
        Dim right As New ClsGroupToMap With {.UserGroupID = user.UserGroupID, .MapID = m.MapID}
        right.AddNew()
        Assert.Equal("A folder", mix.GetListMix("TypeLink = 4")(0)("Name"))
    End Sub
End Class
