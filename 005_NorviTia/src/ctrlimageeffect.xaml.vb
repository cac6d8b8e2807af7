' Displays the image named by FileName in myImage; the setter builds a Uri from the value, so the
' value must form a valid absolute Uri.
Imports System.Windows.Media.Imaging
Public Class CtrlImageEffect
    Private _Filename As String
    Public Property FileName As String
        Get
            Return _Filename
        End Get
        Set(value As String)
            Dim mybi As New BitmapImage(New System.Uri(value))
            myImage.Source = mybi
            _Filename = value
        End Set
    End Property
    Public Sub reduce()

    End Sub
End Class
