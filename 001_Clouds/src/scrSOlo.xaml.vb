' Code-behind for the Solo window; its constructor only loads the XAML-defined components.
Imports Clouds.SqlData

Partial Public Class Solo

    Sub New()
        InitializeComponent()

    End Sub
End Class
