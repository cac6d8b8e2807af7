Imports System.Data.OleDb

''' <summary>
''' One Clouds row: a web application with its category (GroupID), its owner and how its tab
''' behaves (automatic logon, popups, closing). A non-administrator lists only his own and those
''' his user group has the right to (ClsCriteria). Methods that fail return False with ErrorMessage
''' set.
''' </summary>
Public Class ClsClouds
    ''' <summary>
    ''' FetchRow and Execute set it through ByRef only when a query fails; a later success leaves
    ''' the old message, so read it only after a False result.
    ''' </summary>
    Public ErrorMessage As String
    ''' <summary>
    ''' Each GetListClouds call replaces it, including calls with Criteria, so DvwClouds returns
    ''' whichever list was read last.
    ''' </summary>
    Private GlDataView As DataView
    Public Property CloudID As Guid
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property Url As String = ""
    Public Property GroupID As Guid
    Public Property UserID As Guid
    Public Property PrivateItem As Boolean
    ''' <summary>
    ''' Held as Long, but bound as OleDbType.Integer and read back as Integer?.
    ''' </summary>
    Public Property Sequence As Long
    Public Property NeverClose As Boolean
    Public Property DefaultBrowser As Boolean
    Public Property Logon As String = ""
    Public Property PassWord As String = ""
    Public Property Hint As String = ""
    Public Property LogonHTMLFiekd As String = ""
    Public Property PasswordHTMLFiekd As String = ""
    Public Property ShowLogonScreen As Boolean
    Public Property NavigationHide As Boolean
    Public Property ConfirmationBeforeClose As Boolean
    Public Property PopupBlocker As Boolean
    Public Property PopupInNewTab As Boolean
    Public Property SecuredConnection As Boolean

    Public Function HasItems() As Boolean
        Try
            ' Checks the whole table without the rights criteria; any error, such as a missing
            ' table, gives False.
            Return ClsGlobal.Query("Select Top 1 CloudID from Clouds").Count > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The cloud applications with their category name (GroupsGroupName). Criteria is SQL text
    ''' appended after " Where "; for a non-administrator the rights criteria are added.
    ''' </summary>
    Public Function GetListClouds(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = "Select Clouds.*, Groups.GroupName as GroupsGroupName From Clouds left join Groups on Clouds.GroupID = Groups.GroupID"
        ' Criteria goes in as raw SQL text; with the left join, a column both tables share, such
        ' as GroupID, must carry its table name.
        If Criteria <> "" Then Sql &= " Where " & Criteria
        If Not user.Administrator Then
            ' ClsCriteria rewrites the finished Sql for the table Clouds and its key CloudID; its
            ' SqlOutput replaces the query, so Criteria must already be in place.
            Dim Crit As New ClsCriteria(Sql)
            Crit.AddWhere("Clouds", "CloudID")
            Sql = Crit.SqlOutput
        End If
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' The last list read, loaded on the first use; ResetList reads it again.
    ''' </summary>
    Public ReadOnly Property DvwClouds As DataView
        Get
            ' The first read loads the unfiltered list; later reads return the kept view
            ' unchanged.
            If GlDataView Is Nothing Then GetListClouds()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        GetListClouds()
    End Sub

    ''' <summary>
    ''' The categories that hold at least one cloud application, each once, by name.
    ''' </summary>
    Public Function GetGroupName() As DataView
        ' The inner join drops categories without a cloud application, and Group by keeps each
        ' category once; no rights criteria apply here.
        Return ClsGlobal.Query("Select Groups.GroupID, GroupName From Groups Inner join Clouds on Clouds.GroupID = Groups.GroupID Group by Groups.GroupID, GroupName order by GroupName")
    End Function


    Private Function Parameters() As OleDbParameter()
        ' CloudID must stay last: UpdateSql takes the last parameter as the key of its Where, and
        ' OleDb binds parameters by position, so the order here is the order of the @names in the
        ' SQL that InsertSql and UpdateSql build. A new column goes before CloudID.
        Return {Parameter("Name", OleDbType.VarWChar, Name),
                Parameter("Description", OleDbType.VarWChar, Description),
                Parameter("Url", OleDbType.VarWChar, Url),
                Parameter("GroupID", OleDbType.Guid, GroupID),
                Parameter("UserID", OleDbType.Guid, UserID),
                Parameter("PrivateItem", OleDbType.Boolean, PrivateItem),
                Parameter("Sequence", OleDbType.Integer, Sequence),
                Parameter("NeverClose", OleDbType.Boolean, NeverClose),
                Parameter("DefaultBrowser", OleDbType.Boolean, DefaultBrowser),
                Parameter("Logon", OleDbType.VarWChar, Logon),
                Parameter("PassWord", OleDbType.VarWChar, PassWord),
                Parameter("Hint", OleDbType.VarWChar, Hint),
                Parameter("LogonHTMLFiekd", OleDbType.VarWChar, LogonHTMLFiekd),
                Parameter("PasswordHTMLFiekd", OleDbType.VarWChar, PasswordHTMLFiekd),
                Parameter("ShowLogonScreen", OleDbType.Boolean, ShowLogonScreen),
                Parameter("NavigationHide", OleDbType.Boolean, NavigationHide),
                Parameter("ConfirmationBeforeClose", OleDbType.Boolean, ConfirmationBeforeClose),
                Parameter("PopupBlocker", OleDbType.Boolean, PopupBlocker),
                Parameter("PopupInNewTab", OleDbType.Boolean, PopupInNewTab),
                Parameter("SecuredConnection", OleDbType.Boolean, SecuredConnection),
                Parameter("CloudID", OleDbType.Guid, CloudID)}
    End Function

    Public Function Fetch(ByVal CloudID As Guid) As Boolean
        ' Fields are not cleared first, so a Fetch that finds no row, or fails, leaves the values
        ' of the previous record.
        Dim Row = FetchRow("Clouds", Parameter("CloudID", OleDbType.Guid, CloudID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.CloudID = CloudID
        Name = Row("Name").ToString
        Description = Row("Description").ToString
        Url = Row("Url").ToString
        ' A NULL GroupID or UserID becomes Guid.Empty.
        GroupID = Row.Field(Of Guid?)("GroupID").GetValueOrDefault
        UserID = Row.Field(Of Guid?)("UserID").GetValueOrDefault
        PrivateItem = Row.Field(Of Boolean)("PrivateItem")
        ' A NULL Sequence becomes 0.
        Sequence = Row.Field(Of Integer?)("Sequence").GetValueOrDefault
        NeverClose = Row.Field(Of Boolean)("NeverClose")
        DefaultBrowser = Row.Field(Of Boolean)("DefaultBrowser")
        Logon = Row("Logon").ToString
        PassWord = Row("PassWord").ToString
        Hint = Row("Hint").ToString
        LogonHTMLFiekd = Row("LogonHTMLFiekd").ToString
        PasswordHTMLFiekd = Row("PasswordHTMLFiekd").ToString
        ShowLogonScreen = Row.Field(Of Boolean)("ShowLogonScreen")
        NavigationHide = Row.Field(Of Boolean)("NavigationHide")
        ConfirmationBeforeClose = Row.Field(Of Boolean)("ConfirmationBeforeClose")
        PopupBlocker = Row.Field(Of Boolean)("PopupBlocker")
        PopupInNewTab = Row.Field(Of Boolean)("PopupInNewTab")
        SecuredConnection = Row.Field(Of Boolean)("SecuredConnection")
        Return True
    End Function

    ''' <summary>
    ''' Stores a new cloud application under a new CloudID, at the end of the sequence.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' Every call makes a new key, so calling AddNew twice on one object stores two rows.
        CloudID = Guid.NewGuid
        ' The highest stored Sequence plus one: with 7 as the highest, the new row gets 8; in an
        ' empty table it gets 1.
        Sequence = NewSequence("Clouds")
        ' Parameters() is built twice: the first array only gives the names for the SQL text, and
        ' the second is bound to the command.
        Return Execute(InsertSql("Clouds", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        ' Writes every column of the row whose CloudID matches; no matching row changes nothing
        ' and still returns True.
        Return Execute(UpdateSql("Clouds", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        Return Execute("Delete From Clouds Where CloudID = @CloudID", ErrorMessage, Parameter("CloudID", OleDbType.Guid, CloudID))
    End Function

    Public Sub Clear()
        ' After Clear, Update and Delete target the key Guid.Empty until Fetch or AddNew sets a
        ' real one.
        CloudID = Guid.Empty
        Name = ""
        Description = ""
        Url = ""
        GroupID = Guid.Empty
        UserID = Guid.Empty
        PrivateItem = False
        Sequence = 0
        NeverClose = False
        DefaultBrowser = False
        Logon = ""
        PassWord = ""
        Hint = ""
        LogonHTMLFiekd = ""
        PasswordHTMLFiekd = ""
        ShowLogonScreen = False
        NavigationHide = False
        ConfirmationBeforeClose = False
        PopupBlocker = False
        PopupInNewTab = False
        SecuredConnection = False
    End Sub
End Class
