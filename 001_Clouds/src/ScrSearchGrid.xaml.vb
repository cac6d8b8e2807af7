' Code-behind for a window that creates a Crm.ClsSearch, hands it to the DataGridSearch grid,
' binds it and selects its first row, then sizes the window to the grid's ideal width and creates
' a speech synthesizer.
Imports System.ComponentModel
Imports Crm
Imports System.Xaml
Imports System.Windows


Imports System.Speech
Imports System.Speech.Synthesis



Partial Public Class ScrSearchGrid

    Dim Synthesizer As SpeechSynthesizer

    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub
    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        Dim s As New Crm.ClsSearch

        DataGridSearch.Search = s
        DataGridSearch.BindData()
        DataGridSearch.SelectFirstRow()

        ' Add any initialization after the InitializeComponent() call.
        Me.Width = DataGridSearch.GetIdealWidth
        Synthesizer = New SpeechSynthesizer

        Synthesizer.SpeakAsync("")


    End Sub
End Class
