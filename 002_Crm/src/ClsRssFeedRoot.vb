Imports System.Data.OleDb

''' <summary>
''' One RssFeedRoot row: the channel of a downloaded news feed (RssFeedID), whose items
''' (RssFeedItem) point at it by the AutoNumber RssFeedRootID.
''' </summary>
Public Class ClsRssFeedRoot
    Public ErrorMessage As String
    ''' <summary>
    ''' Assigned by the database, not sent with the insert; it is 0 until AddNew succeeds and then
    ''' holds the new row's number.
    ''' </summary>
    Public Property RssFeedRootID As Integer
    Public Property RssFeedID As Guid
    ''' <summary>
    ''' Every channel element, the dates and ttl included, is kept as plain text exactly as given,
    ''' with no parsing; each is "" until set.
    ''' </summary>
    Public Property title As String = ""
    Public Property link As String = ""
    Public Property description As String = ""
    Public Property language As String = ""
    Public Property managingEditor As String = ""
    Public Property webMaster As String = ""
    Public Property pubDate As String = ""
    Public Property lastBuildDate As String = ""
    Public Property category As String = ""
    Public Property generator As String = ""
    Public Property docs As String = ""
    Public Property cloud As String = ""
    Public Property ttl As String = ""
    Public Property image_url As String = ""
    Public Property image_link As String = ""
    Public Property image_description As String = ""
    Public Property image_title As String = ""
    Public Property rating As String = ""
    Public Property textInput As String = ""
    Public Property skipHours As String = ""
    Public Property skipDays As String = ""

    ''' <summary>
    ''' Criteria is SQL text appended after " Where ".
    ''' </summary>
    Public Function GetListRssFeedRoot(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = "Select RssFeedRoot.* From RssFeedRoot"
        ' An empty Criteria adds no Where clause and lists every channel; a non-empty one must be
        ' a complete condition without the Where keyword.
        If Criteria <> "" Then Sql &= " Where " & Criteria
        Return ClsGlobal.Query(Sql)
    End Function

    ''' <summary>
    ''' Stores the channel and reads back the RssFeedRootID it was given.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' RssFeedRootID is left out of the array so the database numbers the row; the same array
        ' shapes the statement in InsertSql and is bound in Execute, and OleDb matches the two by
        ' position.
        Dim Parameters As OleDbParameter() = {Parameter("RssFeedID", OleDbType.Guid, RssFeedID),
                Parameter("title", OleDbType.VarWChar, title),
                Parameter("link", OleDbType.VarWChar, link),
                Parameter("description", OleDbType.VarWChar, description),
                Parameter("language", OleDbType.VarWChar, language),
                Parameter("managingEditor", OleDbType.VarWChar, managingEditor),
                Parameter("webMaster", OleDbType.VarWChar, webMaster),
                Parameter("pubDate", OleDbType.VarWChar, pubDate),
                Parameter("lastBuildDate", OleDbType.VarWChar, lastBuildDate),
                Parameter("category", OleDbType.VarWChar, category),
                Parameter("generator", OleDbType.VarWChar, generator),
                Parameter("docs", OleDbType.VarWChar, docs),
                Parameter("cloud", OleDbType.VarWChar, cloud),
                Parameter("ttl", OleDbType.VarWChar, ttl),
                Parameter("image_url", OleDbType.VarWChar, image_url),
                Parameter("image_link", OleDbType.VarWChar, image_link),
                Parameter("image_description", OleDbType.VarWChar, image_description),
                Parameter("image_title", OleDbType.VarWChar, image_title),
                Parameter("rating", OleDbType.VarWChar, rating),
                Parameter("textInput", OleDbType.VarWChar, textInput),
                Parameter("skipHours", OleDbType.VarWChar, skipHours),
                Parameter("skipDays", OleDbType.VarWChar, skipDays)}
        ' A failed insert returns before the ID is read, so RssFeedRootID keeps its earlier value.
        If Not Execute(InsertSql("RssFeedRoot", Parameters), ErrorMessage, Parameters) Then Return False
        ' The new row's number is taken as the highest in the table: with rows 1 to 41 stored, the
        ' insert gets 42 and Max returns 42. This holds only while no other row is added between
        ' the insert and this read.
        RssFeedRootID = CInt(ClsGlobal.Query("Select Max(RssFeedRootID) as MaxID From RssFeedRoot")(0)("MaxID"))
        Return True
    End Function
End Class
