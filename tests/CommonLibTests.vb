Imports CommonLib

''' <summary>
''' These helpers need no database, so unlike the other test classes this one does not inherit
''' DatabaseTest.
''' </summary>
Public Class CommonLibTests
    <Fact>
    Public Sub AdaptionUrlPrefixesOnlyMailSpeakPhoneAndImage()
        Assert.Equal("MAILTO:a@b.c", CStr(CommonFunctions.adaptionUrl("a@b.c", 1)))
        ' An address that already starts with a lower-case mailto keeps it as given and gets no
        ' second prefix.
        Assert.Equal("mailto:a@b.c", CStr(CommonFunctions.adaptionUrl("mailto:a@b.c", 1)))
        Assert.Equal("SPEAK:hi", CStr(CommonFunctions.adaptionUrl("hi", 2)))
        Assert.Equal("CALLTO:123", CStr(CommonFunctions.adaptionUrl("123", 3)))
        ' Link types 4 and 5 add no prefix, so the text comes back unchanged.
        Assert.Equal("street 1", CStr(CommonFunctions.adaptionUrl("street 1", 4)))
        Assert.Equal("www.x.com", CStr(CommonFunctions.adaptionUrl("www.x.com", 5)))
        Assert.Equal("IMAGE:c:\p.png", CStr(CommonFunctions.adaptionUrl("c:\p.png", 6)))
    End Sub

    <Fact>
    Public Sub AdaptionUrl2ReadsTheLinkTypeBackFromThePrefix()
        ' Prefixes are matched without regard to case, as Speak shows. An IMAGE prefix and a plain
        ' http address both give 5, although adaptionUrl took 6 for images.
        Assert.Equal(1, CommonFunctions.adaptionUrl2("mailto:a@b.c"))
        Assert.Equal(2, CommonFunctions.adaptionUrl2("Speak:hi"))
        Assert.Equal(3, CommonFunctions.adaptionUrl2("CALLTO:123"))
        Assert.Equal(4, CommonFunctions.adaptionUrl2("map:street"))
        Assert.Equal(5, CommonFunctions.adaptionUrl2("IMAGE:c:\p.png"))
        Assert.Equal(5, CommonFunctions.adaptionUrl2("http://x.com"))
    End Sub

    <Fact>
    Public Sub PlusbarEndsAFolderWithOneBackslash()
        Assert.Equal("C:\App\", CommonFunctions.plusbar("C:\App"))
        Assert.Equal("C:\App\", CommonFunctions.plusbar("C:\App\"))
        ' An empty path does not stay empty: it becomes a single backslash.
        Assert.Equal("\", CommonFunctions.plusbar(""))
    End Sub

    <Fact>
    Public Sub ClsUrlDomainAndIconOfAnHttpLink()
        Dim url As New ClsUrl("www.example.com/news/a.html", "/tmp/icons")
        Assert.Equal("http://www.example.com", url.DomainName)
        Assert.Equal("EXAMPLE", url.DomainNameNaked)
        Assert.Equal("example.com/news/a.html", url.NameNaked)
        Assert.Equal("http://www.example.com/favicon.ico", url.FavoriteIcon)
        Assert.Equal("httpexamplecom", CStr(url.DomainNameClean))
    End Sub

    <Fact>
    Public Sub ClsUrlKeepsAnHttpsLink()
        ' An https address keeps its scheme in every derived value, including the favicon address
        ' and the cleaned domain.
        Dim url As New ClsUrl("https://www.example.com/news/a.html", "/tmp/icons")
        Assert.Equal("https://www.example.com/news/a.html", url.UrlLong)
        Assert.Equal("https://www.example.com", url.DomainName)
        Assert.Equal("https://www.example.com/favicon.ico", url.FavoriteIcon)
        Assert.Equal("httpsexamplecom", CStr(url.DomainNameClean))
    End Sub
End Class
