Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test opens a fresh copy of the template database through ClsGlobal, as MainForm.setDatabase
''' does, logged on as the template's administrator.
''' </summary>
Public MustInherit Class DatabaseTest
    Implements IDisposable

    Public Shared ReadOnly AdminGroupID As New Guid("6c1f3b2a-9d4e-4c1b-8a0e-2f5d7c9e1a01")
    Public Shared ReadOnly AdminUserID As New Guid("6c1f3b2a-9d4e-4c1b-8a0e-2f5d7c9e1a02")
    Protected ReadOnly DatabaseFile As String

    Protected Sub New()
        DatabaseFile = Path.Combine(Path.GetTempPath(), "clouds-" & Guid.NewGuid.ToString("N") & ".alb")
        File.Copy(Path.Combine(AppContext.BaseDirectory, "new.alb"), DatabaseFile)
        Crm.ClsGlobal.CloseConnection()
        Crm.ClsGlobal.MSAccesFile = DatabaseFile
        LogOn(AdminUserID, AdminGroupID, True)
    End Sub

    ''' <summary>
    ''' Sets the logged-on user as MainForm.setUser does; a non-administrator gets his group's rights.
    ''' </summary>
    Protected Shared Sub LogOn(ByVal UserID As Guid, ByVal GroupID As Guid, ByVal Administrator As Boolean, Optional ByVal EveryThingExceptThis As Boolean = False)
        user.UserID = UserID
        user.UserGroupID = GroupID
        user.Administrator = Administrator
        user.EveryThingExceptThis = EveryThingExceptThis
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Crm.ClsGlobal.CloseConnection()
        File.Delete(DatabaseFile)
    End Sub
End Class
