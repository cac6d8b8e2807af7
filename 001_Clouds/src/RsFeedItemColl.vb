''' <summary>
''' Typed list of RsFeedItem built on CollectionBase. The indexer casts entries back to RsFeedItem.
''' Remove ignores an out-of-range index, writing a console line instead of throwing.
''' </summary>
Public Class RsFeedItemColl
    Inherits CollectionBase

    Public Sub Add(ByVal FeedItem As RsFeedItem)
        Me.List.Add(FeedItem)
    End Sub

    Public Sub Remove(ByVal index As Integer)
        If ((index > Count - 1) Or (index < 0)) Then
            Console.WriteLine("Can't add this item")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As RsFeedItem
        Get
            Return CType(Me.List(index), RsFeedItem)
        End Get
    End Property
End Class
