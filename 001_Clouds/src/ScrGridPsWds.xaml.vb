' Window showing the current user's ClsPsWds records in a grid. After binding, the rows are
' filtered to user.UserID, and that same ID is set as the default for new rows, so rows added here
' stay inside the filter. The window width follows the grid, and a speech synthesizer is created
' on open and disposed on close.
Imports System
Imports Crm
Imports UserControls
Partial Public Class ScrPsWdsGrid
    Inherits System.Windows.Window
    Dim Synthesizer As System.Speech.Synthesis.SpeechSynthesizer
    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub
    Public Sub New()

        ' Dit aanroep is vereist voor de Windows-vormontwerper.
        Me.InitializeComponent()

        ' Voeg eventuele initialisaties na de InitializeComponent()-aanroep toe.
        Dim ClsSrv As New ClsPsWds
        DataGridPsWds.PsWds = ClsSrv
        DataGridPsWds.BindData()
        ' The filter is applied after BindData, because it acts on the rows that call has loaded.
        DataGridPsWds.BindDataFilter("UserID = '" & Trim(user.UserID.ToString) & "'")
        DataGridPsWds.SelectFirstRow()
        ' New rows get the current UserID, so they match the filter above.
        DataGridPsWds.DefaulValues("UserID") = user.UserID.ToString
        Me.Width = DataGridPsWds.GetIdealWidth()
        Synthesizer = New System.Speech.Synthesis.SpeechSynthesizer
        Synthesizer.SpeakAsync("")
    End Sub

    Private Sub Window1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Synthesizer.Dispose()
    End Sub
End Class
