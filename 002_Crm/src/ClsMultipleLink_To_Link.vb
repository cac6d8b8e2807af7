Imports System.Data.OleDb

''' <summary>
''' One MultipleLink_To_Link row: a member of a favorite group (MultipleLinkID). ReferenceID is the
''' item and TypeLinkId its kind: 1 favorite, 2 news feed, 3 search site, 4 folder, 5 cloud
''' application, 6 multiple search. Sequence orders the members. Methods that fail return False with
''' ErrorMessage set.
''' </summary>
Public Class ClsMultipleLink_To_Link
    Public ErrorMessage As String
    Private GlDataView As DataView
    Public Property SqlSpecial As String = ""
    Public Property MultipleToLinkID As Guid
    Public Property MultipleLinkID As Guid
    Public Property ReferenceID As Guid
    Public Property TypeLinkId As Integer
    Public Property Sequence As Long

    ''' <summary>
    ''' The kind of the member, TypeLinkId under the name the tabs use.
    ''' </summary>
    Public ReadOnly Property TypeFavorite As Integer
        Get
            Return TypeLinkId
        End Get
    End Property

    ''' <summary>
    ''' SqlSpecial replaces the whole Select; Criteria is SQL text appended after " Where ".
    ''' </summary>
    Public Function GetListMultipleLink_To_Link(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = If(SqlSpecial = "", "Select MultipleLink_To_Link.* From MultipleLink_To_Link", SqlSpecial)
        If Criteria <> "" Then Sql &= " Where " & Criteria
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' The last list read, loaded on the first use; ResetList reads it again.
    ''' </summary>
    Public ReadOnly Property DvwMultipleLink_To_Link As DataView
        Get
            If GlDataView Is Nothing Then GetListMultipleLink_To_Link()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        GetListMultipleLink_To_Link()
    End Sub

    Private Function Parameters() As OleDbParameter()
        Return {Parameter("MultipleLinkID", OleDbType.Guid, MultipleLinkID),
                Parameter("ReferenceID", OleDbType.Guid, ReferenceID),
                Parameter("TypeLinkId", OleDbType.Integer, TypeLinkId),
                Parameter("Sequence", OleDbType.Integer, Sequence),
                Parameter("MultipleToLinkID", OleDbType.Guid, MultipleToLinkID)}
    End Function

    Public Function Fetch(ByVal MultipleToLinkID As Guid) As Boolean
        Clear()
        Dim Row = FetchRow("MultipleLink_To_Link", Parameter("MultipleToLinkID", OleDbType.Guid, MultipleToLinkID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.MultipleToLinkID = MultipleToLinkID
        MultipleLinkID = Row.Field(Of Guid?)("MultipleLinkID").GetValueOrDefault
        ReferenceID = Row.Field(Of Guid?)("ReferenceID").GetValueOrDefault
        TypeLinkId = Row.Field(Of Integer?)("TypeLinkId").GetValueOrDefault
        Sequence = Row.Field(Of Integer?)("Sequence").GetValueOrDefault
        Return True
    End Function

    ''' <summary>
    ''' Stores a new member under a new MultipleToLinkID, after all others.
    ''' </summary>
    Public Function AddNew() As Boolean
        MultipleToLinkID = Guid.NewGuid
        Sequence = NewSequence("MultipleLink_To_Link")
        Return Execute(InsertSql("MultipleLink_To_Link", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        Return Execute(UpdateSql("MultipleLink_To_Link", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        Return Execute("Delete From MultipleLink_To_Link Where MultipleToLinkID = @MultipleToLinkID", ErrorMessage, Parameter("MultipleToLinkID", OleDbType.Guid, MultipleToLinkID))
    End Function

    Public Sub Clear()
        MultipleToLinkID = Guid.Empty
        MultipleLinkID = Guid.Empty
        ReferenceID = Guid.Empty
        TypeLinkId = 0
        Sequence = 0
    End Sub
End Class
