' Splits an HTML string into sections, each starting at an H3 heading and running to the next H3
' or to the end of the text. Each section becomes an ItemSearch holding the heading markup and the
' body. Its Analyze step uses HTMLHelper and Tag to pull a title and an href from an anchor inside
' the heading. TextA then splits the body into anchor Tags and plain-text txtBlocks. Each txtBlock
' strips markup except a few formatting tags. Items, Tags and txtBlockItems are typed
' CollectionBase lists that carry these results.
Imports System.Net.Mail
Imports System.Web.HttpUtility
Imports Crm

Public Class SearchPage
    ''' <summary>
    ''' Holds the HTML being scanned. Only the one-argument constructor sets it; the two-argument
    ''' constructor leaves it Nothing and runs no scan.
    ''' </summary>
    Public fileContents As String
    Sub New(ByVal File As String, ByVal map As String)

    End Sub

    ''' <summary>
    ''' Scanning happens inside the constructor, so items is already filled when the object is
    ''' returned.
    ''' </summary>
    Sub New(ByVal Content As String)
        fileContents = Content
        Seach()
    End Sub
    ''' <summary>
    ''' Works with 1-based InStr positions. Each pass finds "&lt;H3", the "&gt;" after it,
    ''' "&lt;/H3&gt;", and then the next "&lt;H3". If any of the first three searches fails, the
    ''' loop ends without adding that section. Example:
    ''' "&lt;H3&gt;A&lt;/H3&gt;xy&lt;H3&gt;B&lt;/H3&gt;z" gives start_a=1, end_s=4, start_a_end=6
    ''' and NextHeadingStart=13, so FullText is Mid(s, 11, 2) = "xy" and HTag is Mid(s, 1, 10) =
    ''' "&lt;H3&gt;A&lt;/H3&gt;".
    ''' </summary>
    Sub Seach()

        Dim start_a As Integer = 0
        Dim end_s As Integer = 0
        Dim start_a_end As Integer = 0
        Dim NextHeadingStart As Integer = 0
        Dim index As Integer = 1

        ' Records that no later heading exists, so the loop stops right after the last section is
        ' added.
        Dim Laaste As Boolean
        Do

            start_a = InStr(index, fileContents, StartLevelTagStart)
            If start_a = 0 Then Exit Do
            end_s = InStr(start_a + 1, fileContents, ">")
            If end_s = 0 Then Exit Do
            start_a_end = InStr(end_s + 1, fileContents, StartLevelTagEnd)
            If start_a_end = 0 Then Exit Do
            NextHeadingStart = InStr(start_a_end + 1, fileContents, StartLevelTagStart)
            ' Using Len+1 as the next heading's position lets the same length formula take all the
            ' remaining text. In the example, the second pass gets 24, so FullText = Mid(s, 23, 1)
            ' = "z".
            If NextHeadingStart = 0 Then
                NextHeadingStart = Len(fileContents) + 1
                Laaste = True
            End If

            If NextHeadingStart <> 0 Then
                Dim I As New ItemSearch

                I.FullText = Mid(fileContents, start_a_end + Len(StartLevelTagEnd), NextHeadingStart - start_a_end - Len(StartLevelTagEnd))
                I.HTag = Mid(fileContents, start_a, start_a_end - start_a + Len(StartLevelTagEnd))
                I.Analyze()
                Dim max As Integer = I.TextPart.TextBlockItems.MaxLengthItem
                If Not max = -1 Then
                End If
                items.Add(I)
                If Laaste Then Exit Do
                ' The next search starts at the following heading's "<", so that heading is found
                ' again as the next start_a.
                index = NextHeadingStart
            End If

        Loop


    End Sub

    ''' <summary>
    ''' Built from StartLevel, giving "&lt;/H3&gt;". Whatever is assigned is not stored.
    ''' </summary>
    Public property StartLevelTagEnd 
        get
            return "</" + StartLevel + ">"
        end get
        set (byval value)  
           
        end set
    End property
      
    ''' <summary>
    ''' Has no "&gt;" so that headings with attributes, such as &lt;H3 class="x"&gt;, also match.
    ''' Seach finds the closing "&gt;" on its own.
    ''' </summary>
    Public property StartLevelTagStart      
        get
            return "<"+ StartLevel
        end get
        set (byval value)  
           
        end set
    End property

    ''' <summary>
    ''' Always returns "H3", which fixes the heading level that Seach splits on.
    ''' </summary>
    Public property StartLevel() 
        get
            return "H3"
        end get
        set (byval value)  
           
        end set
    End property
    Private _Items As New Items


    Public Property items As Items
        Get
            Return _Items
        End Get
        Set(ByVal value As Items)
            _Items = value

        End Set
    End Property
End Class

''' <summary>
''' Remove skips out-of-range indexes and only writes a console message. The indexer casts the
''' stored object and throws for an index outside the list.
''' </summary>
Public Class Items
    Inherits CollectionBase
    Sub Add(ByVal ItemSearch As ItemSearch)
        List.Add(ItemSearch)
    End Sub
    Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default ReadOnly Property Item(ByVal index As Integer) As ItemSearch
        Get
            Return CType(Me.List(index), ItemSearch)
        End Get
    End Property
End Class

''' <summary>
''' Same typed-list pattern as Items, holding the anchor Tags that TextA finds.
''' </summary>
Public Class Tags
    Inherits CollectionBase
    Sub Add(ByVal tag As Tag)
        List.Add(tag)
    End Sub
    Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default ReadOnly Property Item(ByVal index As Integer) As Tag
        Get
            Return CType(Me.List(index), Tag)
        End Get
    End Property
End Class

''' <summary>
''' Holds one heading section. HTag and FullText must be set before Analyze runs, and Analyze then
''' fills Title, TitleLink and TextPart. Text is never assigned in this code.
''' </summary>
Public Class ItemSearch

    Private _textPart As New TextA
    Private _HTag As String
    Private _FullText As String
    Private _Text As String
    Private _Title As String
    Private _TitleLink As String
    ''' <summary>
    ''' Sets Title only when the heading has an inner element named exactly "A". Example: for
    ''' &lt;H3&gt;&lt;A href="u"&gt;T &amp;amp; U&lt;/A&gt;&lt;/H3&gt;, GetInnerTag returns the
    ''' anchor, Tag parses it, Title becomes "T &amp; U" and TitleLink becomes "u".
    ''' </summary>
    Sub Analyze()
        If HTMLHelper.HasInnerTag(HTag) Then
            Dim innertag As String = HTMLHelper.GetInnerTag(HTag)
            If HTMLHelper.GetTagName(innertag) = "A" Then
                Dim t As New Tag(innertag)
                Title = t.textBetween
                Title = HTMLHelper.ReplaceHTMLChar(Title)

                ' The Dictionary key lookup is case-sensitive, and GetAttributes stores only
                ' double-quoted values, so HREF= or an unquoted href leaves TitleLink unset.
                If t.Attributes.ContainsKey("href") Then TitleLink = t.Attributes.Item("href")

            End If
        End If

        ' Uses a new TextA each time, so calling Analyze again replaces the blocks and tags rather
        ' than adding to them.
        Dim txtParts As New TextA(FullText)
        TextPart = txtParts

    End Sub


    Public Property TextPart As TextA
        Get
            Return _textPart
        End Get
        Set(ByVal value As TextA)
            _textPart = value

        End Set
    End Property


    Public Property HTag As String
        Get
            Return _HTag
        End Get
        Set(ByVal value As String)
            _HTag = value
        End Set
    End Property

    Public Property FullText As String
        Get
            Return _FullText
        End Get
        Set(ByVal value As String)
            _FullText = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property


    Public Property TitleLink As String
        Get
            Return _TitleLink
        End Get
        Set(ByVal value As String)
            _TitleLink = value
        End Set
    End Property


End Class

''' <summary>
''' Parses one element string such as &lt;A href="u"&gt;T&lt;/A&gt;. The name comes from GetTagName,
''' the attributes from the text between the name and the first "&gt;", and the inner text from what
''' lies before the matching closing tag.
''' </summary>
Public Class Tag

    ''' <summary>
    ''' Keys are trimmed names; if a name repeats, the later value overwrites the earlier one.
    ''' </summary>
    Public Attributes As New Dictionary(Of String, String)
    Private _Tag As String
    Private _textBetween As String = ""
    Private _AttributeText As String = ""
    ''' <summary>
    ''' Each step takes the text before "=" as the name. The value must start with a double quote,
    ''' with only whitespace allowed before it, and ends at the next quote; parsing then continues
    ''' on the rest. Example: ` href="u" id="x"` gives href=u and id=x. Parsing stops at the first
    ''' unquoted value. index stays 1 because Data is cut down each time.
    ''' </summary>
    Public Function GetAttributes()
        Dim index As Integer = 1
        If Not AttributeText = "" Then

            Dim attribute As String
            Dim Data As String = AttributeText
            Dim start_a As Integer
            Dim end_s As Integer
            Dim t As String
            Do

                start_a = InStr(index, Data, "=")
                If start_a = 0 Then Exit Do
                attribute = Left(Data, start_a - 1)

                Data = Mid(Data, start_a + 1)

                start_a = InStr(1, Data, Chr(34))

                If start_a = 0 OrElse Trim(Left(Data, start_a - 1)) <> "" Then Exit Do

                end_s = InStr(start_a + 1, Data, Chr(34))
                If end_s = 0 Then Exit Do

                t = Mid(Data, start_a + 1, end_s - start_a - 1)

                Data = Mid(Data, end_s + 1)
                Attributes.Item(Trim(attribute)) = Trim(t)
                If Data = "" Then Exit Do
            Loop

        End If

    End Function
    ''' <summary>
    ''' Example: &lt;A href="u"&gt;T&lt;/A&gt; gives _Tag="A", start_a=1, end_s=12 and
    ''' start_a_end=14. From these, AttributeText = Mid(txt, 4, 8) = href="u" and textBetween = "T".
    ''' _Tag must be set first because StartLevelTagStart and StartLevelTagEnd read it.
    ''' </summary>
    Sub New(ByVal txt As String)
        Dim index As Integer = 1

        _Tag = HTMLHelper.GetTagName(txt)
        Dim start_a As Integer = InStr(index, txt, StartLevelTagStart)
        Dim end_s As Integer, start_a_end As Integer
        If Not start_a = 0 Then
            end_s = InStr(start_a + 1, txt, ">")
            If Not end_s = 0 Then
                start_a_end = InStr(end_s + 1, txt, StartLevelTagEnd)

            End If
        End If
        ' The 2 covers the "<" and the space after the name. A bare <A> gives 3-1-1-2 = -1, so no
        ' attributes are parsed.
        If (end_s - start_a - Len(StartLevel) - 2) > 0 Then
            AttributeText = Mid(txt, start_a + Len(StartLevel) + 2, end_s - start_a - Len(StartLevel) - 2)
            GetAttributes()
        End If
        ' With no closing tag, start_a_end stays 0, the length is negative and textBetween stays
        ' "".
        If (start_a_end - end_s - 1) > 0 Then
            textBetween = Mid(txt, end_s + 1, start_a_end - end_s - 1)
        End If

    End Sub


    Public Property StartLevelTagEnd() As Object
        Get
            Return "</" + StartLevel + ">"
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Property StartLevelTagStart() As Object
        Get
            Return "<" + StartLevel
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Property StartLevel()
        Get
            Return _Tag
        End Get
        Set(ByVal value)
            _Tag = value
        End Set
    End Property

    Public Property textBetween As String
        Get
            Return _textBetween
        End Get
        Set(ByVal value As String)
            _textBetween = value
        End Set
    End Property
    Public Property AttributeText As String
        Get
            Return _AttributeText
        End Get
        Set(ByVal value As String)
            _AttributeText = value
        End Set
    End Property


End Class

Public Class HTMLHelper
    Public Shared Utl As New System.Web.HttpUtility
    Shared Function ReplaceHTMLChar(ByVal txt As String)
        ' Removal runs before "&amp;" is decoded, so "&amp;npsd" does not match here and comes out
        ' as "&npsd".
        txt = txt.Replace("&npsd", "")


        ' Only "&amp;" is decoded; other entities stay as written.
        txt = txt.Replace("&amp;", "&")
        Return txt
    End Function
    ''' <summary>
    ''' Needs at least two "&lt;/": one closing an inner element and one closing the outer element.
    ''' "&lt;H3&gt;T&lt;/H3&gt;" has only one, so it gives False.
    ''' </summary>
    Shared Function HasInnerTag(ByVal txt As String)
        Dim l As Integer = InStr(txt, "</")
        If Not l = 0 Then
            Dim l2 As Integer = InStr(l + 1, txt, "</")
            If Not l2 = 0 Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the text between the first "&gt;" and the last "&lt;/", which strips the outer
    ''' element. If either is missing, the function ends with no Return and gives Nothing.
    ''' </summary>
    Shared Function GetInnerTag(ByVal txt As String)

        Dim start As Integer = InStr(txt, ">")
        If Not start = 0 Then
            Dim fin As Integer = InStrRev(txt, "</")
            If Not start = 0 And Not fin = 0 Then Return Mid(txt, start + 1, fin - start - 1)

        End If

    End Function
    ''' <summary>
    ''' The name runs from just after the first "&lt;" up to the first space or "&gt;", whichever
    ''' comes first. So "&lt;/EM&gt;" gives "/EM", "&lt;P class=x&gt;" gives "P" and "&lt;BR/&gt;"
    ''' gives "BR/".
    ''' </summary>
    Shared Function GetTagName(ByVal txt As String)
        Dim start As Integer = InStr(txt, "<")

        If Not start = 0 Then
            Dim l As Integer = InStr(start + 1, txt, ">")
            Dim space As Integer = InStr(start + 1, txt, " ")
            If space < l And Not space = 0 Then
                Return Mid(txt, start + 1, space - start - 1)
            Else
                Return Mid(txt, start + 1, l - start - 1)
            End If

        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Uses URL decoding, not HTML entity decoding: "a+b%26c" becomes "a b&amp;c". TextToHtml does
    ''' the matching URL encoding.
    ''' </summary>
    Public Shared Function HTMLToText(ByVal Txt As String) As String
        Return System.Web.HttpUtility.UrlDecode(Txt)

    End Function
    Public Shared Function TextToHtml(ByVal Txt As String) As String

        Return System.Web.HttpUtility.UrlEncode(Txt)

    End Function
End Class
Public Class TextA
    Public Property Tags As Tags
        Get
            Return _Tags
        End Get
        Set(ByVal value As Tags)
            _Tags = value
        End Set
    End Property

    Dim textFull As String
    Dim textparts As New List(Of String)
    Private _Tags As New Tags

    Sub New()
    End Sub
    Sub New(ByVal txt As String)
        textFull = txt
        analyze()
    End Sub
    ''' <summary>
    ''' Example: x&lt;A href="u"&gt;L&lt;/A&gt;y gives a block "x", then a Tag for the anchor (its
    ''' length includes the 4 characters of "&lt;/A&gt;"), then a block "y". If "&lt;A" has no
    ''' "&lt;/A&gt;", the text before it is kept and the rest is dropped. Text that ends right at an
    ''' anchor adds no trailing block.
    ''' </summary>
    Sub analyze()
        Dim index As Integer = 1
        Dim start_a As Integer
        Dim end_s As Integer
        Dim txt As String = textFull
        Do
            start_a = InStr(index, txt, "<A")
            If Not start_a = 0 Then
                end_s = InStr(start_a, txt, "</A>")

                If start_a > 1 Then
                    Dim tbw As New txtBlock(Left(txt, start_a - 1))
                    TextBlockItems.Add(tbw)
                End If
                If end_s = 0 Then Exit Do
                Dim t As New Tag(Mid(txt, start_a, end_s - start_a + 4))
                Tags.Add(t)
                txt = Mid(txt, end_s + 4)
                If Not txt = "" Then Continue Do Else Exit Do
            Else
                Dim tb As New txtBlock(txt)
                TextBlockItems.Add(tb)
                Exit Do
            End If

        Loop

    End Sub

    Private _TextBlockItems As New txtBlockItems
    Public Property TextBlockItems As txtBlockItems
        Get
            Return _TextBlockItems
        End Get
        Set(ByVal value As txtBlockItems)
            _TextBlockItems = value

        End Set
    End Property
End Class

Public Class txtBlockItems
    Inherits CollectionBase
    Sub Add(ByVal txtBlock As txtBlock)
        List.Add(txtBlock)
    End Sub
    Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    ''' <summary>
    ''' Returns the index of the block with the longest textClean, or -1 if the list is empty or
    ''' every textClean is empty. Because the test is a strict &gt;, ties keep the first: lengths 3,
    ''' 5, 5 give 1.
    ''' </summary>
    Public Function MaxLengthItem() As Integer
        Dim lenMax As Integer = -1
        Dim maxLength As Integer
        For index = 0 To List.Count - 1
            Dim s As txtBlock = CType(Me.List(index), txtBlock)
            If Len(s.textClean) > maxLength Then
                maxLength = Len(s.textClean)
                lenMax = index
            End If
        Next

        Return lenMax
    End Function
    Default ReadOnly Property Item(ByVal index As Integer) As txtBlock
        Get
            Return CType(Me.List(index), txtBlock)
        End Get
    End Property
End Class

Public Class txtBlock
    Public text As String
    Public textClean As String
    ''' <summary>
    ''' Recomputed on every read as the part of textClean before the first "www", or all of it if
    ''' there is none. Assigned values are not used.
    ''' </summary>
    Public Property TextCleanBeforeWWW()
        Get
            Dim z As Integer = InStr(textClean, "www")
            If Not z = 0 Then
                _TextCleanBeforeWWW = Left(textClean, z - 1)
            Else
                _TextCleanBeforeWWW = textClean
            End If
            Return _TextCleanBeforeWWW

        End Get
        Set(ByVal value)
        End Set
    End Property

    Private _TextCleanBeforeWWW As String

    Sub New(ByVal Txt As String)
        text = Txt
        removetags()

    End Sub
    Sub New()

    End Sub

    ''' <summary>
    ''' For BR, EM, P and /EM the text before the tag and the tag itself are kept; for any other tag
    ''' only the text before it is kept. Example: "a&lt;B&gt;b&lt;/B&gt;&lt;BR&gt;c" becomes
    ''' "ab&lt;BR&gt;c". "&lt;/P&gt;" and "&lt;BR/&gt;" are dropped because their names are "/P" and
    ''' "BR/". A "&lt;" with no "&gt;" after it is copied through as it stands.
    ''' </summary>
    Sub removetags()

        Dim index As Integer = 1
        Dim start_a As Integer
        Dim end_s As Integer
        Dim txt As String = text
        Do
            start_a = InStr(index, txt, "<")
            If Not start_a = 0 Then
                end_s = InStr(start_a + 1, txt, ">")
                If Not end_s = 0 Then

                    Dim tagName = HTMLHelper.GetTagName(Mid(txt, start_a)).ToString.ToUpper
                    If tagName = "BR" OrElse tagName = "EM" OrElse tagName = "P" OrElse tagName = "/EM" Then
                        textClean = textClean & Left(txt, end_s)

                    Else
                        If start_a > 1 Then
                            textClean = textClean & Left(txt, start_a - 1)
                        End If
                    End If

                    txt = Mid(txt, end_s + 1)
                    If Not txt = "" Then
                        Continue Do
                    Else
                        Exit Do
                    End If

                Else
                    textClean = textClean & txt
                    Exit Do
                End If
            Else
                textClean = textClean & txt
                Exit Do
            End If
        Loop

    End Sub
End Class
