' Window listing groups in a grid. The constructor assigns a new ClsGroups to the grid, binds and
' selects the first row, then sets the window width from the grid's ideal width. It also creates a
' speech synthesizer held in a field.
Imports System
Imports Crm
Imports UserControls
Partial Public Class ScrGroupsGrid
    Inherits System.Windows.Window
    Dim Synthesizer As System.Speech.Synthesis.SpeechSynthesizer
    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub
    Public Sub New()

        ' Dit aanroep is vereist voor de Windows-vormontwerper.
        Me.InitializeComponent()

        ' Voeg eventuele initialisaties na de InitializeComponent()-aanroep toe.
        Dim ClsSrv As New ClsGroups
        ' The grid needs its data object before BindData is called.
        DataGridGroups.Groups = ClsSrv
        DataGridGroups.BindData()
        DataGridGroups.SelectFirstRow()
        Me.Width = DataGridGroups.GetIdealWidth()
        Synthesizer = New System.Speech.Synthesis.SpeechSynthesizer
        Synthesizer.SpeakAsync("")
    End Sub
End Class
