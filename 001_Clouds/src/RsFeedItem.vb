''' <summary>
''' Holds one RSS item as plain strings with no validation; properties left unset stay Nothing.
''' RsFeedAddToTables.add copies each field onto a ClsRssFeedItem row. It uses guid, together with
''' the root key, to decide between inserting a row and reactivating one. pubDate is kept as the raw
''' feed text, and ConvertDateGTM turns it into a Date only when the item is first stored.
''' </summary>
Public Class RsFeedItem

    Private _title As String
    Private _link As String
    Private _description As String
    Private _author As String
    Private _category As String
    Private _comments As String
    Private _enclosure As String
    Private _guid As String
    Private _pubDate As String
    Private _source As String

    Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value

        End Set
    End Property
    Property link() As String
        Get
            Return _link
        End Get
        Set(ByVal Value As String)
            _link = Value
        End Set
    End Property
    Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property
    Property author() As String
        Get
            Return _author
        End Get
        Set(ByVal Value As String)
            _author = Value
        End Set
    End Property

    Property category() As String
        Get
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
        End Set
    End Property
    Property comments() As String
        Get
            Return _comments
        End Get
        Set(ByVal Value As String)
            _comments = Value
        End Set
    End Property

    Property enclosure() As String
        Get
            Return _enclosure
        End Get
        Set(ByVal Value As String)
            _enclosure = Value
        End Set
    End Property
    Property guid() As String
        Get
            Return _guid
        End Get
        Set(ByVal Value As String)
            _guid = Value
        End Set
    End Property
    Property pubDate() As String
        Get
            Return _pubDate
        End Get
        Set(ByVal Value As String)
            _pubDate = Value
        End Set
    End Property
    Property source() As String
        Get
            Return _source
        End Get
        Set(ByVal Value As String)
            _source = Value
        End Set
    End Property

End Class
