''' <summary>
''' Holds the settings of one search site, and a collection of such sites that turns a keyword into
''' a search URL for each site. Url carries the placeholder "XYZ" where keywords go. Setting
''' SearchWord on MultipeSearchItems writes each item's urlSearch, either by putting the escaped
''' keyword into Url or, for items with google set, into a Google query template limited to that
''' site. urlSearch is computed only at that moment, so Url and google must be set before
''' SearchWord, and SearchWord must be set again after they change.
''' </summary>
Public Class MultipeSearchItem

    Private _Logon As String
    Private _PassWord As String
    Private _Hint As String
    Private _LogonHTMLFiekd As String
    Private _PasswordHTMLFiekd As String
    Private _ShowLogonScreen As Boolean

    Private _Sequence As Integer
    Private _google As Boolean
    Private _Checked As Boolean
    Private _Name As String, _url As String
    Public Property Logon() As String

        Get
            Return _Logon
        End Get
        Set(ByVal value As String)
            _Logon = value
        End Set
    End Property
    Public Property PassWord() As String

        Get
            Return _PassWord
        End Get
        Set(ByVal value As String)
            _PassWord = value
        End Set
    End Property
    Public Property Hint() As String

        Get
            Return _Hint
        End Get
        Set(ByVal value As String)
            _Hint = value
        End Set
    End Property
    Public Property LogonHTMLFiekd() As String

        Get
            Return _LogonHTMLFiekd
        End Get
        Set(ByVal value As String)
            _LogonHTMLFiekd = value
        End Set
    End Property
    Public Property PasswordHTMLFiekd() As String

        Get
            Return _PasswordHTMLFiekd
        End Get
        Set(ByVal value As String)
            _PasswordHTMLFiekd = value
        End Set
    End Property
    Public Property ShowLogonScreen() As Boolean

        Get
            Return _ShowLogonScreen
        End Get
        Set(ByVal value As Boolean)
            _ShowLogonScreen = value
        End Set
    End Property

    Public Property Sequence() As Integer

        Get
            Return _Sequence
        End Get
        Set(ByVal value As Integer)
            _Sequence = value
        End Set
    End Property
    Public Property google() As Boolean

        Get
            Return _google
        End Get
        Set(ByVal value As Boolean)
            _google = value
        End Set
    End Property
    Public Property Checked() As String

        Get
            Return _Checked
        End Get
        Set(ByVal value As String)
            _Checked = value
        End Set
    End Property
    Public Property Name() As String

        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property Url() As String

        Get
            Return _url
        End Get
        Set(ByVal value As String)
            _url = value
        End Set
    End Property
    Private _urlWebPage As String
    Public Property urlWebPage() As String

        Get
            If InStr(1, Url, "XYZ") = 0 Then
                _urlWebPage = Url
            Else
                Dim Eers As Integer = InStr(8, Url, "/")
                ' If no slash follows, _urlWebPage keeps whatever was last stored: Nothing or the
                ' setter's value.
                If Eers <> 0 Then
                    _urlWebPage = Left(Url, Eers - 1)
                End If
            End If
            Return _urlWebPage
        End Get
        Set(ByVal value As String)
            _urlWebPage = value
        End Set
    End Property
    Private _urlSearch As String
    Public Property urlSearch() As String

        Get
            Return _urlSearch
        End Get
        Set(ByVal value As String)
            _urlSearch = value
        End Set
    End Property
    Private _SearchID As Guid
    Public Property SearchID() As Guid

        Get
            Return _SearchID
        End Get
        Set(ByVal value As Guid)
            _SearchID = value
        End Set
    End Property
    Private _Description As String
    Public Property Description() As String

        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
            ' Empty and Nothing both compare equal to "" in VB, so either is stored as "No
            ' description".
            If value = "" Then
                _Description = "No description"
            End If
        End Set
    End Property
End Class
Public Class MultipeSearchItems
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal ItemSearch As MultipeSearchItem)
        List.Add(ItemSearch)


    End Sub
    Public Sub Remove(ByVal index As Integer)

        ' An out-of-range index only writes a console message and leaves the list unchanged.
        If (index > Count - 1 Or index < 0) Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As MultipeSearchItem

        Get

            ' CollectionBase stores items untyped, so they are cast back here; a bad index throws
            ' from the underlying list.
            Return CType(List.Item(index), MultipeSearchItem)

        End Get

    End Property

    Private _SearchWord As String
    Public Property SearchWord() As String

        Get
            Return _SearchWord
        End Get
        Set(ByVal value As String)
            ' Every item's urlSearch is rebuilt from scratch on each assignment, overwriting
            ' earlier results.
            For i As Integer = 0 To List.Count - 1
                Dim c As MultipeSearchItem = CType(List.Item(i), MultipeSearchItem)

                If c.google Then

                    ' An empty GoogleSearch option is filled with a default template and written
                    ' back to options, so later assignments reuse it.
                    If options.GoogleSearch = "" Then
                        options.GoogleSearch = "http://www.google.com/search?hl=nl&q=XYZ+site%3AZZZZZ&meta="
                    End If
                    Dim googleStr As String = options.GoogleSearch

                    ' ZZZZZ is the site placeholder. Because Url itself may hold "XYZ", the
                    ' keyword replacement that follows also fills that occurrence.
                    googleStr = googleStr.Replace("ZZZZZ", c.Url)
                    c.urlSearch = googleStr
                    ' Keywords are escaped for the query string, spaces as "+": "red car" becomes
                    ' "red+car". value must not be Nothing while the list has items.
                    c.urlSearch = Replace(c.urlSearch, "XYZ", Uri.EscapeDataString(value).Replace("%20", "+"))

                Else
                    ' Items without google put the keyword straight into Url, so a Url without
                    ' "XYZ" gives a urlSearch equal to Url.
                    c.urlSearch = Replace(c.Url, "XYZ", Uri.EscapeDataString(value).Replace("%20", "+"))
                End If

            Next
            _SearchWord = value
        End Set

    End Property

End Class
