Imports System.Net
Imports Clouds
Imports Crm

''' <summary>
''' The program's own non-visual classes as its windows call them: news feeds, the IE favorites'
''' shortcut files and the download of a cloud website.
''' </summary>
Public Class CloudsTests
    Inherits DatabaseTest

    Private Shared Function FreePort() As Integer
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        Return Port
    End Function

    ''' <summary>
    ''' Serves Body as the answer to every request at the returned address until Stop.
    ''' </summary>
    Private Shared Function Serve(ByVal Body As String, ByRef Server As HttpListener) As String
        Dim Address = "http://127.0.0.1:" & FreePort() & "/"
        Server = New HttpListener
        Server.Prefixes.Add(Address)
        Server.Start()
        Dim Listener = Server
        Task.Run(Sub()
                     While Listener.IsListening
                         Try
                             Dim Context = Listener.GetContext()
                             Dim Bytes = Text.Encoding.UTF8.GetBytes(Body)
                             Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                             Context.Response.Close()
                         Catch
                         End Try
                     End While
                 End Sub)
        Return Address & "feed.xml"
    End Function

    Private Shared Function Feed(ParamArray Items As String()) As String
        Return "<?xml version=""1.0""?><rss version=""2.0""><channel><title>Paper</title><link>http://paper.example</link><description>News</description><language>en</language><ttl>60</ttl>" &
            "<image><url>http://paper.example/logo.png</url><title>Paper</title><link>http://paper.example</link></image>" &
            String.Join("", Items.Select(Function(i) "<item><title>" & i & "</title><link>http://paper.example/" & i & "</link><guid>id-" & i & "</guid><pubDate>Tue, 10 Jun 2003 04:00:00 GMT</pubDate><description>About " & i & "</description></item>")) &
            "</channel></rss>"
    End Function

    ''' <summary>
    ''' The news tab: the feed is downloaded and stored under one channel row; the items still in
    ''' the feed exist, an item read stays read and a new one comes unread. A feed that can't be had
    ''' gives an error.
    ''' </summary>
    <Fact>
    Public Sub NewsFeedIsStoredOnceAndItsItemsMarked()
        Dim Server As HttpListener = Nothing
        Dim Url = Serve(Feed("Rain", "Sun"), Server)
        Dim FeedID = Guid.NewGuid
        Dim Store As New RsFeedAddToTables
        Try
            Dim News As New RsFeed(Url)
            Assert.False(News.HasError, News.ErrorMessage)
            Assert.Equal("Paper", News.title)
            Assert.Equal("http://paper.example/logo.png", News.image_url)
            Store.add(News, FeedID)
        Finally
            Server.Stop()
        End Try
        Dim Root = Store.RssFeedRootID
        Dim Items As New ClsRssFeedItem
        Dim Stored = Items.GetListRssFeedItem("RssFeedRootID = " & Root & " order by title")
        Assert.Equal(2, Stored.Count)
        Assert.Equal(New Date(2003, 6, 10, 4, 0, 0), Stored(0)("CvDate"))
        ' Sun is read, as Newscontrol2.Gotoitem marks it.
        Assert.True(Items.Fetch(CInt(Stored(1)("RssFeedItemID"))))
        Items.Read = True
        Items.Update()

        Url = Serve(Feed("Sun", "Snow"), Server)
        Try
            Store.add(New RsFeed(Url), FeedID)
        Finally
            Server.Stop()
        End Try
        Assert.Equal(Root, Store.RssFeedRootID)
        Assert.Equal(1, New ClsRssFeedRoot().GetListRssFeedRoot("").Count)
        Assert.Equal(3, Items.GetListRssFeedItem("RssFeedRootID = " & Root).Count)
        Assert.Equal({"Snow", "Sun"}, Items.GetListRssFeedItem("RssFeedRootID = " & Root & " And [exists] = True order by title").Cast(Of DataRowView).Select(Function(r) CStr(r("title"))))
        Assert.Equal({"Rain", "Snow"}, Items.GetListRssFeedItem("RssFeedRootID = " & Root & " And ( [Read] = 0  or [keep] = -1) order by title").Cast(Of DataRowView).Select(Function(r) CStr(r("title"))))

        Dim Missing As New RsFeed("http://127.0.0.1:" & FreePort() & "/feed.xml")
        Assert.True(Missing.HasError)
        Assert.NotEqual("", Missing.ErrorMessage)
    End Sub

    ''' <summary>
    ''' The browser tab's cloud website: the file is fetched from the site for the view (Respons)
    ''' or only its presence told (ResponsPassive); a site without one, or one that answers with no
    ''' XML, gives none, whatever the site before it gave.
    ''' </summary>
    <Fact>
    Public Sub ACloudWebsiteIsFetchedFromItsSiteOrFoundMissing()
        Dim Server As HttpListener = Nothing
        Dim Url = Serve("<RootWebCloud><Title>Family</Title></RootWebCloud>", Server)
        Dim Missing = "http://127.0.0.1:" & FreePort() & "/cloud.xml"
        Dim Plain As HttpListener = Nothing
        Dim PlainUrl = Serve("Not found", Plain)
        Dim Download As New FtpFileDownload
        Dim Answers As New Concurrent.BlockingCollection(Of Object)
        AddHandler Download.Respons, Sub(Xml) Answers.Add(If(Xml, "(nothing)"))
        AddHandler Download.ResponsPassive, Sub(Exist) Answers.Add(Exist)
        Try
            Download.GetCloudWebsite(Url, False)
            Assert.Equal("<RootWebCloud><Title>Family</Title></RootWebCloud>", Answers.Take(New Threading.CancellationTokenSource(10000).Token))
            Download.GetCloudWebsite(Missing, True)
            Assert.Equal(False, Answers.Take(New Threading.CancellationTokenSource(10000).Token))
            Download.GetCloudWebsite(Missing, False)
            Assert.Equal("(nothing)", Answers.Take(New Threading.CancellationTokenSource(10000).Token))
            Download.GetCloudWebsite(PlainUrl, False)
            Assert.Equal("(nothing)", Answers.Take(New Threading.CancellationTokenSource(10000).Token))
        Finally
            Server.Stop()
            Plain.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ShortcutFileGivesItsAddress()
        Dim File = IO.Path.GetTempFileName()
        IO.File.WriteAllText(File, "[DEFAULT]" & vbCrLf & "BASEURL=http://base.example/" & vbCrLf & "[InternetShortcut]" & vbCrLf & "URL=http://www.example.com/?a=b" & vbCrLf & "IconIndex=0" & vbCrLf)
        Try
            Dim Ini As New tlxIni(File)
            Assert.Equal("http://www.example.com/?a=b", Ini.GetString("INTERNETSHORTCUT", "URL", String.Empty))
            Assert.Equal("", Ini.GetString("INTERNETSHORTCUT", "BASEURL", String.Empty))
            Assert.Equal("none", Ini.GetString("Other", "URL", "none"))
        Finally
            IO.File.Delete(File)
        End Try
    End Sub
End Class
