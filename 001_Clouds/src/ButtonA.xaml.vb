' User control that shows an image and caption on an inner button, re-raises that button's click
' as its own Click event, and sizes the button and caption together from a string width.
Imports System.Windows
Imports System.Windows.Media.Imaging
Public Class ButtonA

    Public Event Click(sender As Object, e As RoutedEventArgs)

    Private _img As String
    Public Property ImageButton() As String
        Get
            Return _img
        End Get
        Set(ByVal value As String)
            ' The path is parsed as a relative URI, so an absolute URI throws here before _img
            ' changes.
            imgButton.Source = New BitmapImage(New Uri(value, UriKind.Relative))
            _img = value
        End Set
    End Property
    Public Property TextButton() As String
        Get
            Return txtButon.Text
        End Get
        Set(ByVal value As String)
            txtButon.Text = value
        End Set
    End Property
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub SetTag(ByVal Tg As Object)
        MyButton.Tag = Tg
    End Sub

    Private Sub MyButton_Click(sender As Object, e As RoutedEventArgs) Handles MyButton.Click
        RaiseEvent Click(sender, e)

    End Sub

    Private _ButtonWidth As String

    Public Property ButtonWidth() As String
        Get
            Return _ButtonWidth
        End Get
        Set(ByVal value As String)
            ' The value must convert with CInt; the caption is kept 40 narrower, so "150" gives a
            ' 150-wide button and a 110-wide caption.
            MyButton.Width = CInt(value)
            txtButon.Width = CInt(value) - 40
            _ButtonWidth = value
        End Set
    End Property

End Class
