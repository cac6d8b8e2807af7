Imports System.Data.OleDb

''' <summary>
''' Reads the program's own XML file, a cloud website (RootWebCloud, as ftpcom writes it and
''' ClsWebCloud reads it), into the favorites: each item becomes a favorite of the logged-on user in
''' the category named by its GroupName, which is made when missing. An item whose name is already a
''' favorite is left out.
''' </summary>
Public Class Import
    Public ErrorMessage As String

    ''' <summary>
    ''' False with ErrorMessage set when the file can't be read or a favorite can't be stored.
    ''' </summary>
    Public Function Import(ByVal FileName As String) As Boolean
        Dim Cloud As New ClsWebCloud(IO.File.ReadAllText(FileName), SourceXML.XMLString)
        If Cloud.HasError Then
            ErrorMessage = Cloud.ErrorMessage
            Return False
        End If
        Dim Items As DataView = Cloud.GetListWebCloud("")
        For i As Integer = 0 To Items.Count - 1
            Dim Favorite As New ClsFavorites
            If Favorite.ExistsName(Items(i)("Name").ToString) Then Continue For
            Favorite.Name = Items(i)("Name").ToString
            Favorite.Description = Items(i)("Description").ToString
            Favorite.Url = Items(i)("Url").ToString
            Favorite.GroupID = GetGroupID(Items(i)("GroupName").ToString)
            Favorite.UserID = user.UserID
            If Not Favorite.AddNew() Then
                ErrorMessage = Favorite.ErrorMessage
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The category of that name, made when there is none; no name gives no category.
    ''' </summary>
    Private Function GetGroupID(ByVal GroupName As String) As Guid
        If GroupName = "" Then Return Guid.Empty
        Dim Found = ClsGlobal.Query("Select GroupID From Groups Where GroupName = @GroupName", Parameter("GroupName", OleDbType.VarWChar, GroupName))
        If Found.Count > 0 Then Return CType(Found(0)("GroupID"), Guid)
        Dim Group As New ClsGroups With {.GroupName = GroupName}
        Group.AddNew()
        Return Group.GroupID
    End Function
End Class
