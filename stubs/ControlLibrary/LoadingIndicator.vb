' Stand-in for ControlLibrary's loading indicator (outside library, not served): WPF's own
' ProgressBar does the work, running without an end between Start and End.
Public Class LoadingIndicator
    Inherits System.Windows.Controls.ProgressBar

    Public Sub Start()
        IsIndeterminate = True
    End Sub

    Public Sub [End]()
        IsIndeterminate = False
    End Sub
End Class
