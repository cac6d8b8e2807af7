' Shows all groups in a grid: the constructor binds a fresh ClsGroups to DataGridGroups, selects
' its first row and sets the window width to the grid's ideal width. A speech synthesizer created
' at startup lives as long as the window and is disposed when the window closes.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ScrGroupsGrid2
    Inherits System.Windows.Window

    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded
    End Sub

    Private Sub Window1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        If Synthesizer IsNot Nothing Then
            Synthesizer.Dispose()
            Synthesizer = Nothing
        End If
    End Sub

    Dim Synthesizer As System.Speech.Synthesis.SpeechSynthesizer
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Dim Groups As New Crm.ClsGroups
        DataGridGroups.Groups = Groups
        DataGridGroups.BindData()
        DataGridGroups.SelectFirstRow()
        Me.Width = DataGridGroups.GetIdealWidth
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent() .
        Synthesizer = New System.Speech.Synthesis.SpeechSynthesizer

        Synthesizer.SpeakAsync("")
    End Sub

End Class
