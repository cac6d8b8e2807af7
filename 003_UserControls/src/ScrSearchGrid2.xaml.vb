' Sets up a window around DataGridSearch. The constructor attaches a new Crm.ClsSearch, binds the
' grid, selects its first row and widens the window to the grid's ideal width. A speech
' synthesizer created here lives until Closed disposes it.
#Region "Option"
Option Strict On
Option Explicit On
#End Region

#Region "Imports"
Imports System.Speech.Synthesis
#End Region

Partial Public Class ScrSearchGrid2

#Region "Declarations"
    Dim Synthesizer As SpeechSynthesizer
#End Region

    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Window1.Loaded

    End Sub


    Public Sub New()
        InitializeComponent()
        Dim srch As New Crm.ClsSearch
        DataGridSearch.Search = srch
        DataGridSearch.BindData()
        DataGridSearch.SelectFirstRow()
        Me.Width = DataGridSearch.GetIdealWidth
        Synthesizer = New SpeechSynthesizer
        Synthesizer.SpeakAsync("")
    End Sub

    Private Sub Window1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Synthesizer.Dispose()
    End Sub

End Class
