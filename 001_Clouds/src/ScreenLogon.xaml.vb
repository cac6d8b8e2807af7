' Logon window that reports its result through Tag and UserID: "OK" with the ID from CtrlSet, or
' "CANCEL". Both are set before Close, so the caller can read them once the window has closed.
Partial Public Class ScreenLogon
    Inherits System.Windows.Window
    Private _UserID As Guid
    Private Sub CtrlSet_HideScreenCancel() Handles CtrlSet.HideScreenCancel
        Me.Tag = "CANCEL"
        Me.Close()
    End Sub

    Private Sub CtrlSet_HideScreenOk(ByVal ID As Guid) Handles CtrlSet.HideScreenOk
        Me.Tag = "OK"
        Me.UserID = ID
        Me.Close()
    End Sub
    Public Property UserID() As Guid
        Get
            Return Me._UserID
        End Get
        Set(ByVal value As Guid)
            Me._UserID = value
        End Set
    End Property
End Class
