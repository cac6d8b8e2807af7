' Stores a parsed RSS feed in the database through the Crm record classes. The add method finds
' the feed's root row by GUID, or creates it from the channel fields, and keeps its key in
' RssFeedRootID. It then sets exists to 0 on every item of that root and walks the feed's items.
' Each item is either inserted with a parsed date or, if its guid is already stored, flagged as
' existing again. Items missing from the latest feed keep exists = 0. ConvertDateGTM and
' convertMonth turn RSS pubDate text into a Date.
Imports System

Public Class RsFeedAddToTables
    Dim Synthesizer As System.Speech.Synthesis.SpeechSynthesizer
    ''' <summary>
    ''' Key of the root row that add resolved; the item loop reads it for both the match filter and
    ''' the new rows.
    ''' </summary>
    Dim _RssFeedRootID As Integer
    Property RssFeedRootID() As Integer
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal Value As Integer)
            _RssFeedRootID = Value

        End Set
    End Property
    ''' <summary>
    ''' rssfeedId is the caller's feed key: it is stored on a new root row and used to find an
    ''' existing one.
    ''' </summary>
    Sub add(ByVal feed As RsFeed, ByVal rssfeedId As Guid)
        Dim dta1 As DataView
        Dim dta2 As DataView
        Dim RssFeedItem As Crm.ClsRssFeedItem
        Dim RssFeedRoot As New Crm.ClsRssFeedRoot

        ' The GUID goes into the filter in brace form; if more than one root row matches, only the
        ' first is used.
        dta1 = RssFeedRoot.GetListRssFeedRoot(" rssfeedId = {guid {" & rssfeedId.ToString & "}}")
        If dta1.Count = 0 Then
            RssFeedRoot.RssFeedID = rssfeedId
            RssFeedRoot.title = feed.title
            RssFeedRoot.link = feed.link
            RssFeedRoot.description = feed.description
            RssFeedRoot.language = feed.language
            RssFeedRoot.managingEditor = feed.managingEditor
            RssFeedRoot.webMaster = feed.webMaster
            RssFeedRoot.pubDate = feed.pubDate
            RssFeedRoot.lastBuildDate = feed.lastBuildDate
            RssFeedRoot.category = feed.category
            RssFeedRoot.generator = feed.generator
            RssFeedRoot.docs = feed.docs
            RssFeedRoot.cloud = feed.cloud
            RssFeedRoot.ttl = feed.ttl
            RssFeedRoot.image_url = feed.image_url
            RssFeedRoot.image_link = feed.image_link
            RssFeedRoot.image_description = feed.image_description
            RssFeedRoot.image_title = feed.image_title
            RssFeedRoot.rating = feed.rating
            RssFeedRoot.textInput = feed.textInput
            RssFeedRoot.skipHours = feed.skipHours
            RssFeedRoot.skipDays = feed.skipDays
            ' AddNew is expected to fill RssFeedRootID on the record object, which is read
            ' straight after.
            RssFeedRoot.AddNew()
            Me.RssFeedRootID() = RssFeedRoot.RssFeedRootID
        Else
            Me.RssFeedRootID() = dta1.Item(0).Item("RssFeedRootID")
        End If
        ' One record object serves every item; Clear runs before each insert so fields from the
        ' previous item do not carry over.
        RssFeedItem = New Crm.ClsRssFeedItem

        ' This must run before the loop: the loop sets exists back to True only for guids still in
        ' the feed, so afterwards exists = 0 marks items that left the feed.
        Crm.ClsGlobal.QueryNoView("Update RssFeedItem set [exists] = 0 where RssFeedRootID = " & RssFeedRootID.ToString)
        For i = 0 To feed.Items.Count - 1
            ' Items are matched on root key plus guid; single quotes in the guid are doubled so
            ' the value stays inside the SQL string literal.
            dta2 = RssFeedItem.GetListRssFeedItem("RssFeedRootID = " & RssFeedRootID.ToString & " And guid = '" & Replace(feed.Items(i).guid, "'", "''") & "'")
            If dta2.Count = 0 Then
                RssFeedItem.Clear()
                RssFeedItem.exists = True
                RssFeedItem.RssFeedRootID = RssFeedRootID
                RssFeedItem.title = feed.Items(i).title
                RssFeedItem.link = feed.Items(i).link
                RssFeedItem.description = feed.Items(i).description
                RssFeedItem.author = feed.Items(i).author
                RssFeedItem.category = feed.Items(i).category
                RssFeedItem.comments = feed.Items(i).comments
                RssFeedItem.enclosure = feed.Items(i).enclosure
                RssFeedItem.guid = feed.Items(i).guid
                RssFeedItem.pubDate = feed.Items(i).pubDate
                ' If the pubDate text cannot be parsed, CvDate gets the default Date value.
                RssFeedItem.CvDate = ConvertDateGTM(RssFeedItem.pubDate)
                RssFeedItem.source = feed.Items(i).source
                RssFeedItem.AddNew()
            Else
                ' Only the exists flag is updated here; title, description and the other fields
                ' are not refreshed from the feed. If Fetch fails, the row stays at exists = 0.
                If RssFeedItem.Fetch(CInt(dta2.Item(0).Item("RssFeedItemID"))) Then 'REACTIVATES ITEMS IF DELETED
                    RssFeedItem.exists = True
                    RssFeedItem.Update()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Example: "Tue, 10 Jun 2003 04:00:00 GMT" loses "Tue," and "GMT", then splits into 10, Jun,
    ''' 2003 and 04:00:00, giving 10 June 2003 04:00:00. No time-zone shift is applied, and a
    ''' numeric offset such as "+0200" is the fifth part and is ignored. Missing parts stay 0, so
    ''' New Date throws; any exception returns Nothing, the default Date.
    ''' </summary>
    Function ConvertDateGTM(ByVal Dstr As String) As Date

        Dim a() As String
        Dim dela As Integer
        Dim gbday As Integer
        Dim gbmonth As Integer
        Dim gbyear As Integer
        Dim ghours As Integer
        Dim gminutes As Integer
        Dim gseconds As Integer
        Dim datestr As String
        Dim cal As Date

        Try
            Dstr = Trim(Dstr)
            ' Only the text after the first comma is kept, which drops a leading weekday.
            dela = InStr(1, Dstr, ",", CompareMethod.Binary)
            If dela <> 0 Then
                Dstr = Mid(Dstr, dela + 1)
            End If

            ' The check is case-sensitive, so only an exact "GMT" suffix is removed.
            If Right(Dstr, 3) = "GMT" Then
                Dstr = Left(Dstr, Len(Dstr) - 3)
            End If

            ' The text is split on single spaces, so two spaces in a row produce an empty part.
            ' Converting that empty part throws and ends in the default Date.
            a = Split(Trim(Dstr), " ")
            If a.Length > 0 Then gbday = a(0)
            If a.Length > 1 Then gbmonth = convertMonth(a(1))
            If a.Length > 2 Then gbyear = a(2)
            If a.Length > 3 Then
                datestr = a(3)
                Dim a2() As String
                a2 = Split(datestr, ":")


                If a2.Length > 0 Then ghours = a2(0)
                If a2.Length > 1 Then gminutes = a2(1)
                If a2.Length > 2 Then gseconds = a2(2)
            End If
            cal = New Date(gbyear, gbmonth, gbday, ghours, gminutes, gseconds)
            Return cal
        Catch

        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Compares only the first three letters, ignoring case, and accepts "okt" as well as "oct".
    ''' Any other text reaches End Function and returns 0, which makes New Date throw in
    ''' ConvertDateGTM.
    ''' </summary>
    Function convertMonth(ByVal txt As String) As Integer
        txt = txt.ToUpper
        If Left(txt, 3) = "jan".ToUpper Then Return 1
        If Left(txt, 3) = "feb".ToUpper Then Return 2
        If Left(txt, 3) = "Mar".ToUpper Then Return 3
        If Left(txt, 3) = "apr".ToUpper Then Return 4
        If Left(txt, 3) = "May".ToUpper Then Return 5
        If Left(txt, 3) = "Jun".ToUpper Then Return 6
        If Left(txt, 3) = "Jul".ToUpper Then Return 7
        If Left(txt, 3) = "aug".ToUpper Then Return 8
        If Left(txt, 3) = "sep".ToUpper Then Return 9
        If Left(txt, 3) = "okt".ToUpper Or Left(txt, 3) = "oct".ToUpper Then Return 10
        If Left(txt, 3) = "nov".ToUpper Then Return 11
        If Left(txt, 3) = "dec".ToUpper Then Return 12


    End Function
End Class
