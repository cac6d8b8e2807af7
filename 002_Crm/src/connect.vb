Namespace Global.Settings
    ''' <summary>
    ''' The logged-on user and the rights of his user group (imported as `user`). MainForm.setUser
    ''' fills it; the data classes read it to build their rights criteria.
    ''' </summary>
    Public Class connect
        Public Shared UserID As Guid
        Public Shared UserName As String = ""
        Public Shared UserGroupID As Guid
        Public Shared Administrator As Boolean
        Public Shared ForbiddenIsAllowed As Boolean
        Public Shared EveryThingExceptThis As Boolean
        Public Shared CanAddFavorites As Boolean
        Public Shared PrivateItem As Boolean
        Public Shared ForBiddenWebsites As New List(Of String)
        Public Shared ForBiddenWords As New List(Of String)
    End Class
End Namespace
