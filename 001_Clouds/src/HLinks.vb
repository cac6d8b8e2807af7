''' <summary>
''' Pairs a title with a link and gives each instance a new GUID string at construction, so
''' instances stay distinct even when titles and links repeat. All three properties are typed Object
''' and writable, including the identifier.
''' </summary>
Public Class HLinks

    Public Sub New(ByVal Title As String, ByVal link As String)
        _title = Title
        _Link = link
        _UniqueIdentifier = System.Guid.NewGuid.ToString
    End Sub
    Private _title As String
    Private _Link As String
    Private _UniqueIdentifier As String
    Property Title
        Set(ByVal Value)
            _title = Value
        End Set
        Get
            Return _title
        End Get
    End Property
    Property Link
        Set(ByVal Value)
            _Link = Value
        End Set

        Get
            Return _Link
        End Get

    End Property
    Property UniqueIdentifier
        Set(ByVal Value)
            _UniqueIdentifier = Value
        End Set

        Get
            Return _UniqueIdentifier
        End Get

    End Property


End Class
