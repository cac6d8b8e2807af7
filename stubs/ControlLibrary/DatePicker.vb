' Stand-in for ControlLibrary's date picker (outside library, not served): WPF's own DatePicker
' does the work; CommonLib's search rows use New, Width, Height, Visibility and Text.
Namespace DateControls
    Public Class DatePicker
        Inherits System.Windows.Controls.DatePicker
    End Class
End Namespace
