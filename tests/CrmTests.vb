Imports Crm

''' <summary>
''' The data classes on a fresh copy of the template database: add, change, list with criteria and
''' delete, as the screens call them.
''' </summary>
Public Class CrmTests
    Inherits DatabaseTest

    <Fact>
    Public Sub CategoriesAddChangeListDelete()
        ' AddNew fills GroupID, which a second instance then uses to read the same row.
        Dim g As New ClsGroups
        g.GroupName = "News"
        g.Description = "Papers"
        Assert.True(g.AddNew(), g.ErrorMessage)
        Dim id = g.GroupID

        Dim other As New ClsGroups
        Assert.True(other.Fetch(id))
        Assert.Equal("News", other.GroupName)
        other.GroupName = "Daily news"
        other.DefaultValue = True
        Assert.True(other.Update(), other.ErrorMessage)

        ' Text criteria match without regard to case.
        Dim list = g.GetListGroups("GroupName = 'daily NEWS'")
        Assert.Equal(1, list.Count)
        Assert.Equal(id, list(0)("GroupID"))
        Assert.Equal(True, list(0)("DefaultValue"))
        ' GetDefaultID returns the category whose DefaultValue is set.
        Assert.Equal(id, g.GetDefaultID())
        ' Another category marked default, saved as its form saves it: it is the only default.
        Dim sport As New ClsGroups With {.GroupName = "Sport", .DefaultValue = True}
        ' PutDefaultOff acts on the stored rows, not on this unsaved instance. It runs before
        ' AddNew and removes the flag from the earlier default.
        Assert.True(sport.PutDefaultOff(), sport.ErrorMessage)
        Assert.True(sport.AddNew(), sport.ErrorMessage)
        Assert.Equal(sport.GroupID, g.GetDefaultID())
        Assert.Equal(1, g.GetListGroups("DefaultValue = True").Count)
        Assert.True(sport.Delete())

        ' With the default deleted, none is left and GetDefaultID gives Guid.Empty.
        Assert.True(other.Delete())
        Assert.False(g.Fetch(id))
        Assert.Equal(Guid.Empty, g.GetDefaultID())
        ' GroupName allows at most 50 characters, so 51 make AddNew return False with that
        ' message.
        g.GroupName = New String("x"c, 51)
        Assert.False(g.AddNew())
        Assert.Equal("GroupName can have maximum 50 characters", g.ErrorMessage)
    End Sub

    <Fact>
    Public Sub UserGroups()
        ' A user group is added, a flag is then set by Update, and a new instance reads both back.
        Dim ug As New ClsUserGroups
        ug.GroupName = "Kids"
        ug.UserCanAddPrivateLinks = True
        Assert.True(ug.AddNew(), ug.ErrorMessage)
        ug.EveryThingExceptThis = True
        Assert.True(ug.Update(), ug.ErrorMessage)
        Dim read As New ClsUserGroups
        Assert.True(read.Fetch(ug.UserGroupID))
        Assert.True(read.EveryThingExceptThis)
        Assert.False(read.Administrator)
        ' Exactly one administrator group exists; the new group, with Administrator not set, adds
        ' none.
        Assert.Equal(1, ug.GetListUserGroups("Administrator = True").Count)

        Assert.True(ug.Delete())
        Assert.False(read.Fetch(ug.UserGroupID))
    End Sub

    <Fact>
    Public Sub ContactsWithTheirDetails()
        Dim c As New ClsContacts
        c.Name = "Ann"
        c.ViewWebCloud = 1
        Assert.True(c.AddNew(), c.ErrorMessage)
        ' A link added in the edit tab (MasterDetail_Contacts) gets the chosen contact's ID.
        Dim d As New ClsContactDetail
        ' Clear resets the detail, then UserControls.Correction sets the fields named in the
        ' Hashtable: the contact's ID and the default category.
        d.Clear()
        UserControls.Correction(d, New Hashtable From {{"ContactID", c.ContactID}, {"GroupID", New ClsGroups().GetDefaultID}})
        d.Name = "Mail"
        d.DetailUrl = "ann@example.com"
        d.DetailType = 1
        Assert.True(d.AddNew(), d.ErrorMessage)
        d.Description = "Work"
        Assert.True(d.Update(), d.ErrorMessage)

        Dim list = c.GetListContacts("Contacts.Name = 'ann'")
        Assert.Equal(1, list.Count)
        ' ViewWebCloud 1 is listed through the joined view title as Tree.
        Assert.Equal("Tree", list(0)("ContactViewTitleView"))
        ' ContactID is matched against a quoted GUID string.
        Dim details = d.GetListContactDetail("ContactID = '" & c.ContactID.ToString & "'")
        Assert.Equal(1, details.Count)
        Assert.Equal("Work", details(0)("Description"))

        c.Name = "Ann Smith"
        Assert.True(c.Update(), c.ErrorMessage)
        Dim read As New ClsContacts
        Assert.True(read.Fetch(c.ContactID))
        Assert.Equal("Ann Smith", read.Name)
        ' The detail is deleted before its contact; after both deletes, neither list has rows.
        Assert.True(d.Delete())
        Assert.True(c.Delete())
        Assert.Equal(0, c.GetListContacts("").Count)
        Assert.Equal(0, d.GetListContactDetail("").Count)
    End Sub

    ''' <summary>
    ''' A group's forbidden sites and words, read as setUser reads them; a site is compared as the
    ''' browser tab compares it (isForbiddenWebsite): by the start of the bare name, over http and
    ''' https alike.
    ''' </summary>
    <Fact>
    Public Sub ForbiddenSitesAndWords()
        ' UserControls.SetRight with GroupRights.ForbiddenSite gives the group its right to the
        ' site, which the join below reads back.
        Dim kids As New ClsUserGroups With {.GroupName = "Kids"}
        kids.AddNew()
        Dim f As New ClsForbidden With {.Name = "Games", .Url = "http://www.games.example"}
        Assert.True(f.AddNew(), f.ErrorMessage)
        UserControls.SetRight(kids.UserGroupID, UserControls.GroupRights.ForbiddenSite, f.ForBiddenID, True)
        ' The join, filtered by a GUID literal, replaces the list query, so only the URLs
        ' forbidden to this group are returned.
        f.SqlSpecial = " SELECT Forbidden.Url, GroupToForbidden.UserGroupID  FROM Forbidden INNER JOIN GroupToForbidden ON Forbidden.ForBiddenID = GroupToForbidden.ForbiddenID " &
            " WHERE (((GroupToForbidden.UserGroupID)={guid {" & kids.UserGroupID.ToString() & "}}))"
        Dim sites = f.GetListForbidden("")
        Assert.Equal(1, sites.Count)
        ' NameNaked drops scheme and www, so comparing its start in upper case catches the site
        ' with or without www, over http or https, and with any path.
        Dim forbidden = New CommonLib.ClsUrl(CStr(sites(0)("Url")), "").NameNaked
        For Each Address In {"www.games.example/play", "http://games.example/", "https://www.games.example/play"}
            Assert.StartsWith(forbidden.ToUpper, New CommonLib.ClsUrl(Address, "").NameNaked.ToUpper)
        Next
        ' A forbidden name that appears only in the path under another host does not match,
        ' because only the start is compared.
        Assert.False(New CommonLib.ClsUrl("https://www.news.example/games.example", "").NameNaked.ToUpper.StartsWith(forbidden.ToUpper))
        Assert.True(f.Delete())

        ' One row is added, changed by Update and then found by its new word.
        Dim w As New ClsForbiddenWords
        w.Word = "poker"
        Assert.True(w.AddNew(), w.ErrorMessage)
        w.Word = "dice"
        Assert.True(w.Update(), w.ErrorMessage)
        Assert.Equal(1, w.GetListForbiddenWords("Word = 'dice'").Count)
        Assert.True(w.Delete())
    End Sub

    <Fact>
    Public Sub FoldersWithTheirSpecialFolderAndSequence()
        ' Twenty special folders exist, and Fetch takes a SpecialMap value as the ID.
        Dim special As New ClsMapSpecial
        Assert.Equal(20, special.GetListMapSpecial("").Count)
        Assert.True(special.Fetch(CommonLib.SpecialMap.Desktop))
        Assert.Equal("Desktop", special.NameSpecialMap)

        Dim m As New ClsMap
        m.Name = "Desk"
        ' A folder can point at a special folder instead of a path; the special folder's name
        ' comes back in the list as MapSpecialNameSpecialMap.
        m.UseSpecialMap = True
        m.SpecialMapID = CommonLib.SpecialMap.Desktop
        Assert.True(m.AddNew(), m.ErrorMessage)
        ' Sequence starts at 1 and rises by one for each folder added.
        Assert.Equal(1, m.Sequence)
        Dim second As New ClsMap With {.Name = "Docs", .Map = "c:\docs"}
        Assert.True(second.AddNew(), second.ErrorMessage)
        Assert.Equal(2, second.Sequence)

        Dim list = m.GetListMap("Map.Name = 'desk'")
        Assert.Equal("Desktop", list(0)("MapSpecialNameSpecialMap"))
        m.Name = "My desk"
        Assert.True(m.Update(), m.ErrorMessage)
        Dim read As New ClsMap
        Assert.True(read.Fetch(m.MapID))
        Assert.Equal("My desk", read.Name)
        Assert.True(read.UseSpecialMap)
        ' SpecialMapID reads back as a Long, so the enum value is converted with CLng for the
        ' compare.
        Assert.Equal(CLng(CommonLib.SpecialMap.Desktop), read.SpecialMapID)
        Assert.True(m.Delete())
        Assert.Equal(1, m.GetListMap("").Count)
    End Sub

    <Fact>
    Public Sub SearchSites()
        Dim s As New ClsSearchRobots
        s.Name = "Wiki"
        s.Url = "http://wiki.example/?q="
        s.AutoLoad = True
        Assert.True(s.AddNew(), s.ErrorMessage)
        ' ExistsName ignores case; after Delete it returns False.
        Assert.True(s.ExistsName("wiki"))
        s.Description = "Encyclopedia"
        Assert.True(s.Update(), s.ErrorMessage)
        Dim list = s.GetListSearchRobots("SearchRobots.Name = 'Wiki'")
        Assert.Equal("Encyclopedia", list(0)("Description"))
        Assert.Equal(True, list(0)("AutoLoad"))
        Assert.True(s.Delete())
        Assert.False(s.ExistsName("Wiki"))

        ' The results page of an auto-loaded search is split at its headings into result tabs.
        Dim Page As New Clouds.SearchPage("<H3><A href=""http://a.example"">Alpha</A></H3>About Alpha")
        ' The one H3 heading gives one ItemSearch, whose TitleLink is the href of the anchor
        ' inside it.
        Assert.Equal("http://a.example", Assert.Single(Page.items.Cast(Of Clouds.ItemSearch)).TitleLink)
    End Sub

    <Fact>
    Public Sub FavoriteGroupsAndTheDefaultGroup()
        Dim ml As New ClsMultipleLink
        ml.Name = "Morning"
        Assert.True(ml.AddNew(), ml.ErrorMessage)
        ' A group added with DefaultValue set is what GetDefaultID returns.
        Dim other As New ClsMultipleLink With {.Name = "Evening", .DefaultValue = True}
        Assert.True(other.AddNew(), other.ErrorMessage)
        Assert.Equal(other.MutipleLinkID, ml.GetDefaultID())

        ' PutDefaultOff removes the stored flag from the other group, so after Update GetDefaultID
        ' gives this group.
        Assert.True(ml.PutDefaultOff())
        ml.DefaultValue = True
        Assert.True(ml.Update(), ml.ErrorMessage)
        Assert.Equal(ml.MutipleLinkID, ml.GetDefaultID())
        Assert.Equal(1, ml.GetListMultipleLink("MultipleLink.Name = 'morning'").Count)
        Assert.True(ml.Delete())
        ' The other group lost its flag to PutDefaultOff, so deleting this one leaves no default
        ' and gives Guid.Empty.
        Assert.Equal(Guid.Empty, ml.GetDefaultID())
    End Sub

    <Fact>
    Public Sub Programs()
        ' Name, file and installation key go in with AddNew and the arguments with a later Update;
        ' a fresh instance reads all of them back.
        Dim p As New ClsWindowsProgram
        p.Name = "Editor"
        p.FileName = "notepad.exe"
        p.InstallationKey = "KEY-1"
        Assert.True(p.AddNew(), p.ErrorMessage)
        p.Arguments = "/a"
        Assert.True(p.Update(), p.ErrorMessage)
        Dim read As New ClsWindowsProgram
        Assert.True(read.Fetch(p.WindowProgramID))
        Assert.Equal("/a", read.Arguments)
        Assert.Equal("KEY-1", read.InstallationKey)
        ' The name criterion matches without regard to case.
        Assert.Equal(1, p.GetListWindowsProgram("WindowsProgram.Name = 'EDITOR'").Count)
        Assert.True(p.Delete())
        Assert.False(read.Fetch(p.WindowProgramID))
    End Sub

    <Fact>
    Public Sub NewsFeedsAndTheirItems()
        Dim r As New ClsRssFeed
        r.Name = "Paper"
        r.Url = "http://paper.example/rss"
        r.RefreshSeconds = 60
        Assert.True(r.AddNew(), r.ErrorMessage)
        ' LastUpdate is stored as text, here a word and not a date.
        r.LastUpdate = "today"
        Assert.True(r.Update(), r.ErrorMessage)
        Assert.Equal("today", r.GetListRssFeed("RssFeed.Name = 'paper'")(0)("LastUpdate"))

        Dim item As New ClsRssFeedItem
        ' RssFeedRootID is set directly, and the item is stored without any root row being added.
        ' The number is used only as a filter.
        item.RssFeedRootID = 3
        item.title = "Rain"
        item.guid = "g1"
        item.exists = True
        item.CvDate = New Date(2024, 5, 1)
        Assert.True(item.AddNew(), item.ErrorMessage)
        Dim rows = item.GetListRssFeedItem("RssFeedRootID = 3 And guid = 'g1'")
        Assert.Equal(1, rows.Count)
        ' RssFeedItemID is numeric and is read as a Long for Fetch.
        Dim id = CLng(rows(0)("RssFeedItemID"))
        Assert.True(item.Fetch(id))
        item.Read = True
        Assert.True(item.Update(), item.ErrorMessage)
        ' Read is compared with -1 as its stored true value, and the date criterion is a # literal
        ' built from the short date string.
        Assert.Equal(1, item.GetListRssFeedItem("[Read] = -1 And CvDate = #" & New Date(2024, 5, 1).ToShortDateString & "#").Count)
        Assert.True(item.Delete())
        Assert.True(r.Delete())
        ' With the item deleted, the item table lists no rows.
        Assert.Equal(0, item.GetListRssFeedItem("").Count)
    End Sub
End Class
