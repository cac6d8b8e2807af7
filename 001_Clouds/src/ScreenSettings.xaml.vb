' Settings window hosting CtrlSet. Both OK and cancel simply close it. The constructor sizes the
' window to the control plus 13 in width and 30 in height.
Partial Public Class ScreenSettings
    Inherits System.Windows.Window


    Private Sub CtrlSet_CancelClick() Handles CtrlSet.CancelClick
        Me.Close()
    End Sub

    Private Sub CtrlSet_okClick() Handles CtrlSet.okClick
        Me.Close()
    End Sub
    Public Sub New()
        Me.InitializeComponent()
        Me.Width = CtrlSet.Width + 13
        Me.Height = CtrlSet.Height + 30
    End Sub
End Class
