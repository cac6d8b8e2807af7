Imports System.Data.OleDb

''' <summary>
''' One Favorites row: a web link with its category (GroupID), its owner and how its tab behaves
''' (logon, popups, closing). A non-administrator lists only his own links and those his user group
''' has the right to (ClsCriteria). Methods that fail return False with ErrorMessage set.
''' </summary>
Public Class ClsFavorites
    ''' <summary>
    ''' Filled only when FetchRow or Execute meets an OleDbException; it is not reset on success.
    ''' </summary>
    Public ErrorMessage As String
    ''' <summary>
    ''' The view of the last GetListFavorites call, with or without Criteria; DvwFavorites returns
    ''' it.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' When not empty, it replaces the whole base Select of GetListFavorites; Criteria and, for a
    ''' non-administrator, the rights criteria are still added to it, so it must end where " Where "
    ''' can follow.
    ''' </summary>
    Public Property SqlSpecial As String = ""
    Public Property FavoriteID As Guid
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property Url As String = ""
    Public Property GroupID As Guid
    Public Property UserID As Guid
    Public Property PrivateItem As Boolean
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
    ''' <summary>
    ''' Only favorites have this column; it stands in Parameters just before the key.
    ''' </summary>
    Public Property ExcludeCloudWeb As Boolean

    Public Function HasItems() As Boolean
        Try
            ' Counts over all users' favorites, without rights; any error gives False.
            Return ClsGlobal.Query("Select Top 1 FavoriteID from Favorites").Count > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The favorites with their category name (GroupsGroupName). Criteria is SQL text appended after
    ''' " Where "; for a non-administrator the rights criteria are added.
    ''' </summary>
    Public Function GetListFavorites(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = SqlSpecial
        If Sql = "" Then Sql = "Select Favorites.*, Groups.GroupName as GroupsGroupName From Favorites left join Groups on Favorites.GroupID = Groups.GroupID"
        ' Criteria is raw SQL; GroupID exists in both joined tables, so it must be written with
        ' its table name.
        If Criteria <> "" Then Sql &= " Where " & Criteria
        If Not user.Administrator Then
            Dim Crit As New ClsCriteria(Sql)
            ' ClsCriteria rewrites the finished text, SqlSpecial included, for the table Favorites
            ' and its key FavoriteID.
            Crit.AddWhere("Favorites", "FavoriteID")
            Sql = Crit.SqlOutput
        End If
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' The last list read, loaded on the first use; ResetList reads it again.
    ''' </summary>
    Public ReadOnly Property DvwFavorites As DataView
        Get
            ' The first read loads the unfiltered list, or the SqlSpecial one if that was set
            ' before.
            If GlDataView Is Nothing Then GetListFavorites()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        GetListFavorites()
    End Sub

    ''' <summary>
    ''' The categories that hold at least one favorite, each once, by name.
    ''' </summary>
    Public Function GetGroupName() As DataView
        ' The inner join leaves out empty categories, and Group by lists each category once;
        ' rights are not applied.
        Return ClsGlobal.Query("Select Groups.GroupID, GroupName From Groups Inner join Favorites on Favorites.GroupID = Groups.GroupID Group by Groups.GroupID, GroupName order by GroupName")
    End Function

    Public Function ExistsName(ByVal Name As String) As Boolean
        ' Looks for an exact Name through a parameter, across every user's favorites; a Name of
        ' Nothing is sent as empty text, so it tests for a favorite with an empty name.
        Return ClsGlobal.Query("Select [Name] From Favorites where [Name] = @Name", Parameter("Name", OleDbType.VarWChar, If(Name, ""))).Count > 0
    End Function

    Private Function Parameters() As OleDbParameter()
        ' FavoriteID has to be last: UpdateSql uses the last parameter as its key, and OleDb binds
        ' by position, so this order must match the order of the @names that InsertSql and
        ' UpdateSql write. New columns go before FavoriteID.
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
                Parameter("ExcludeCloudWeb", OleDbType.Boolean, ExcludeCloudWeb),
                Parameter("FavoriteID", OleDbType.Guid, FavoriteID)}
    End Function

    ''' <summary>
    ''' Clears the fields first, so a favorite that is not found leaves them empty.
    ''' </summary>
    Public Function Fetch(ByVal FavoriteID As Guid) As Boolean
        Clear()
        ' On a missing row or a failed query, the fields stay as Clear left them: empty, with
        ' Sequence 0.
        Dim Row = FetchRow("Favorites", Parameter("FavoriteID", OleDbType.Guid, FavoriteID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.FavoriteID = FavoriteID
        Name = Row("Name").ToString
        Description = Row("Description").ToString
        Url = Row("Url").ToString
        ' NULL keys become Guid.Empty.
        GroupID = Row.Field(Of Guid?)("GroupID").GetValueOrDefault
        UserID = Row.Field(Of Guid?)("UserID").GetValueOrDefault
        PrivateItem = Row.Field(Of Boolean)("PrivateItem")
        ' Read as Integer? although the property is Long; NULL gives 0.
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
        ExcludeCloudWeb = Row.Field(Of Boolean)("ExcludeCloudWeb")
        Return True
    End Function

    ''' <summary>
    ''' Stores a new favorite under a new FavoriteID, at the end of the sequence.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' A new key on every call: a second AddNew on the same object inserts a second row.
        FavoriteID = Guid.NewGuid
        ' The highest stored Sequence plus one, e.g. 12 when the highest is 11, or 1 for an empty
        ' table.
        Sequence = NewSequence("Favorites")
        ' The first Parameters() array only names the columns for InsertSql; the second one is
        ' bound.
        Return Execute(InsertSql("Favorites", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        ' Overwrites every column of the row with this FavoriteID; if none matches, nothing
        ' changes and the result is still True.
        Return Execute(UpdateSql("Favorites", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        ' Only FavoriteID is bound; the other fields do not matter.
        Return Execute("Delete From Favorites Where FavoriteID = @FavoriteID", ErrorMessage, Parameter("FavoriteID", OleDbType.Guid, FavoriteID))
    End Function

    Public Sub GetDefaulValues()
        ' The defaults a new favorite starts with; Clear calls it last.
        Sequence = 0
    End Sub

    Public Sub Clear()
        ' Sequence is not set here but through GetDefaulValues at the end, so a default added
        ' there applies to every Clear and every Fetch.
        FavoriteID = Guid.Empty
        Name = ""
        Description = ""
        Url = ""
        GroupID = Guid.Empty
        UserID = Guid.Empty
        PrivateItem = False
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
        ExcludeCloudWeb = False
        GetDefaulValues()
    End Sub
End Class
