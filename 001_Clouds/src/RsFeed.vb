Imports System.Xml.Linq

''' <summary>
''' A news feed (RSS 2.0) downloaded from its address: the fields of its channel and its Items. A
''' feed that can't be downloaded or read gives HasError and ErrorMessage.
''' </summary>
Public Class RsFeed
    ''' <summary>
    ''' Stays False after a complete read; the Catch sets it together with ErrorMessage, and fields
    ''' assigned before the failure keep their values.
    ''' </summary>
    Public HasError As Boolean
    Public ErrorMessage As String = ""
    Public Items As New RsFeedItemColl
    Public title, link, description, language, managingEditor, webMaster, pubDate, lastBuildDate, category, generator, docs, cloud, ttl As String
    Public image_url, image_link, image_description, image_title, rating, textInput, skipHours, skipDays As String

    Public Sub New(ByVal Url As String)
        Try
            ' Downloads the whole feed as text and parses it in one step, so a network error or
            ' bad XML goes straight to the Catch; Channel is Nothing when the root has no channel
            ' child.
            Dim Channel = XDocument.Parse(New Net.WebClient().DownloadString(Url)).Root.Element("channel")
            ' Gives the text of a child element, or empty text when the parent or the child is
            ' missing: Text(Nothing, "url") gives "", so a feed without an image leaves all image
            ' fields empty.
            Dim Text = Function(Parent As XElement, Name As String) If(Parent?.Element(Name)?.Value, "")
            title = Text(Channel, "title")
            link = Text(Channel, "link")
            description = Text(Channel, "description")
            language = Text(Channel, "language")
            managingEditor = Text(Channel, "managingEditor")
            webMaster = Text(Channel, "webMaster")
            pubDate = Text(Channel, "pubDate")
            lastBuildDate = Text(Channel, "lastBuildDate")
            category = Text(Channel, "category")
            generator = Text(Channel, "generator")
            docs = Text(Channel, "docs")
            ' Takes the domain attribute of cloud rather than element text; unlike Text, this line
            ' reads Channel directly, so a missing channel ends here in the Catch.
            cloud = If(Channel.Element("cloud")?.Attribute("domain")?.Value, "")
            ttl = Text(Channel, "ttl")
            image_url = Text(Channel.Element("image"), "url")
            image_link = Text(Channel.Element("image"), "link")
            image_description = Text(Channel.Element("image"), "description")
            image_title = Text(Channel.Element("image"), "title")
            rating = Text(Channel, "rating")
            textInput = Text(Channel.Element("textInput"), "link")
            ' Joins every hour of every skipHours element with commas: hours 0 and 6 give "0,6",
            ' and no hours give "".
            skipHours = String.Join(",", Channel.Elements("skipHours").Elements("hour").Select(Function(h) h.Value))
            skipDays = String.Join(",", Channel.Elements("skipDays").Elements("day").Select(Function(d) d.Value))
            For Each Item In Channel.Elements("item")
                Dim FeedItem As New RsFeedItem
                FeedItem.title = Text(Item, "title")
                FeedItem.link = Text(Item, "link")
                FeedItem.description = Text(Item, "description")
                FeedItem.author = Text(Item, "author")
                FeedItem.category = Text(Item, "category")
                FeedItem.comments = Text(Item, "comments")
                ' Keeps only the url attribute of the enclosure.
                FeedItem.enclosure = If(Item.Element("enclosure")?.Attribute("url")?.Value, "")
                ' An item without a guid is known by its link.
                FeedItem.guid = If(Item.Element("guid")?.Value, FeedItem.link)
                FeedItem.pubDate = Text(Item, "pubDate")
                FeedItem.source = Text(Item, "source")
                Items.Add(FeedItem)
            Next
        Catch ex As Exception
            HasError = True
            ErrorMessage = ex.Message
        End Try
    End Sub
End Class
