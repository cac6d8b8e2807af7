Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' The picture of an Image.Source from a location that may be bound: IconLocation is a file path
''' (relative ones to the program's folder) or a Binding whose StringFormat makes that path. Size
''' "Small" loads it 16 pixels wide. No file, no picture.
''' </summary>
<MarkupExtensionReturnType(GetType(ImageSource))>
Public Class ImageIcon
    Inherits MarkupExtension
    Implements IValueConverter
    Public Property IconLocation As Object
    Public Property Size As String = ""
    Private Format As String = "{0}"

    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Dim Bound = TryCast(IconLocation, Binding)
        If Bound Is Nothing Then Return Convert(IconLocation, GetType(ImageSource), Nothing, Nothing)
        If Bound.StringFormat IsNot Nothing Then Format = Bound.StringFormat
        Bound.Converter = Me
        Return Bound.ProvideValue(serviceProvider)
    End Function

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim File As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, String.Format(Format, value)))
        If Not IO.File.Exists(File) Then Return Nothing
        Dim Picture As New BitmapImage
        Picture.BeginInit()
        Picture.UriSource = New Uri(File)
        If Size = "Small" Then Picture.DecodePixelWidth = 16
        Picture.EndInit()
        Return Picture
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException
    End Function
End Class
