Imports Crm

''' <summary>
''' The rules the data jobs rest on: the rights of a non-administrator and the cloud website XML.
''' </summary>
Public Class CrmRulesTests
    Inherits DatabaseTest

    ''' <summary>
    ''' Adds a folder with the given owner and privacy and fails the test at once if AddNew fails.
    ''' </summary>
    Private Function AddMap(ByVal Name As String, ByVal Owner As Guid, ByVal PrivateItem As Boolean) As ClsMap
        Dim m As New ClsMap With {.Name = Name, .UserID = Owner, .PrivateItem = PrivateItem}
        Assert.True(m.AddNew(), m.ErrorMessage)
        Return m
    End Function

    ''' <summary>
    ''' Sorts the names before joining them, so the asserts do not depend on the order of the list.
    ''' </summary>
    Private Shared Function Names(ByVal View As DataView) As String
        Return String.Join(",", View.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).OrderBy(Function(n) n))
    End Function

    <Fact>
    Public Sub NonAdministratorSeesHisOwnAndHisGroupsItemsOrAllButThose()
        ' The four folders are another user's private folder, two public folders of another user
        ' (one granted to the group, one not) and the user's own private folder.
        Dim me_ = Guid.NewGuid, other = Guid.NewGuid, group = Guid.NewGuid
        AddMap("OthersPrivate", other, True)
        Dim granted = AddMap("Granted", other, False)
        AddMap("NotGranted", other, False)
        AddMap("Mine", me_, True)
        Dim right As New ClsGroupToMap With {.UserGroupID = group, .MapID = granted.MapID}
        Assert.True(right.AddNew(), right.ErrorMessage)

        ' A plain member sees his own folders and the ones granted to his group; another user's
        ' private or ungranted folder stays hidden.
        LogOn(me_, group, False)
        Assert.Equal("Granted,Mine", Names(New ClsMap().GetListMap("")))
        ' The caller's criterion only narrows the rights filter. Even an Or that names the
        ' ungranted folder does not bring it in.
        Assert.Equal("Mine", Names(New ClsMap().GetListMap("Map.Name Like '%i%'")))
        Assert.Equal("Mine", Names(New ClsMap().GetListMap("Map.Name = 'NotGranted' Or Map.Name = 'Mine'")))

        ' EveryThingExceptThis inverts the group's rights: the granted folder disappears and the
        ' ungranted public one shows. Own folders stay, and another user's private folder stays
        ' hidden.
        LogOn(me_, group, False, EveryThingExceptThis:=True)
        Assert.Equal("Mine,NotGranted", Names(New ClsMap().GetListMap("")))

        ' The administrator sees all four folders, private ones included.
        LogOn(AdminUserID, AdminGroupID, True)
        Assert.Equal("Granted,Mine,NotGranted,OthersPrivate", Names(New ClsMap().GetListMap("")))
    End Sub

    ''' <summary>
    ''' Two entries have group names that differ only in case, so the group list below counts two
    ''' groups, not three.
    ''' </summary>
    Private Const CloudXml As String = "<RootWebCloud><Title>Family</Title><DescriptionRoot>Our links</DescriptionRoot><WbGuid>AB12</WbGuid><StartPage>http://start.example</StartPage><View>Tree</View><items>" &
        "<WebCloud><ImageUrl></ImageUrl><Name>Mail Ann</Name><Description>Work</Description><GroupName>Ann</GroupName><Url>MAILTO:ann@example.com</Url></WebCloud>" &
        "<WebCloud><ImageUrl></ImageUrl><Name>Site Ann</Name><Description>Home</Description><GroupName>ANN</GroupName><Url>http://ann.example</Url></WebCloud>" &
        "<WebCloud><ImageUrl></ImageUrl><Name>Bob</Name><Description>Friend</Description><GroupName>Bob</GroupName><Url>http://bob.example</Url></WebCloud>" &
        "</items></RootWebCloud>"

    <Fact>
    Public Sub CloudWebsiteXmlIsReadIntoItsViews()
        Dim wc As New ClsWebCloud(CloudXml, SourceXML.XMLString)
        Assert.False(wc.HasError, wc.ErrorMessage)
        Assert.Equal("Family", wc.Title)
        Assert.Equal("http://start.example", wc.StartPage)
        ' ViewTextToNumber turns the View text Tree into 1.
        Assert.Equal(1, wc.ViewTextToNumber(wc.View))
        Assert.Equal(3, wc.GetListWebCloud("").Count)
        Assert.Equal(2, wc.GetGroupName().Count)
        Dim bob = wc.GetListWebCloud("Name = 'Bob'")
        ' Entries carry a WebcloudID GUID that Fetch finds; an unknown GUID returns False.
        Assert.True(wc.Fetch(CType(bob(0)("WebcloudID"), Guid)))
        Assert.Equal("http://bob.example", wc.Url)
        Assert.False(wc.Fetch(Guid.NewGuid))

        ' Truncated XML does not make the constructor throw; it sets HasError.
        Dim bad As New ClsWebCloud("<RootWebCloud><Title>", SourceXML.XMLString)
        Assert.True(bad.HasError)
    End Sub

    <Fact>
    Public Sub CloudWebsiteAddedToContactsGoesIntoTheDefaultCategory()
        ' A default category is made first, and the contact stored by AddToContacts is expected in
        ' it.
        Dim g As New ClsGroups With {.GroupName = "Friends", .DefaultValue = True}
        Assert.True(g.AddNew(), g.ErrorMessage)
        Dim wc As New ClsWebCloud(CloudXml, SourceXML.XMLString)
        wc.UrlCloudWebSite = "http://cloud.example/acw_1.xml"
        ' The question whether to import the details too is a WPF message box, whose assembly is not
        ' here: the contact itself is stored before it is asked.
        Assert.Throws(Of IO.FileNotFoundException)(Sub() wc.AddToContacts())
        ' The contact is found by the website's title. Its description and view come from the XML,
        ' and its website address comes from UrlCloudWebSite.
        Dim c As New ClsContacts
        Dim list = c.GetListContacts("Contacts.Name = 'Family'")
        Assert.Equal(1, list.Count)
        Assert.True(c.Fetch(CType(list(0)("ContactID"), Guid)))
        Assert.Equal(g.GroupID, c.GroupId)
        Assert.Equal("Our links", c.Description)
        Assert.Equal(1, c.ViewWebCloud)
        Assert.Equal("http://cloud.example/acw_1.xml", c.CloudWebSite)
    End Sub
End Class
