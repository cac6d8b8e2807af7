''' <summary>
''' A small busy indicator: Start shows it running, End hides it again.
''' </summary>
Public Class Waiting
    Inherits ProgressBar

    Public Sub New()
        IsIndeterminate = True
        Visibility = Visibility.Collapsed
    End Sub

    Public Sub Start()
        Visibility = Visibility.Visible
    End Sub

    Public Sub [End]()
        Visibility = Visibility.Collapsed
    End Sub
End Class
