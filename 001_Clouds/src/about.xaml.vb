' Opens the vendor web page through the shared navigation helper when the hyperlink is clicked.
Imports System.Windows


Public Class about

    Private Sub hpNorvoTia_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles hpNorvoTia.Click
        CommonLib.CommonFunctions.NavigateTo("HTTP://WWW.VENDOR.EXAMPLE")
    End Sub
End Class
