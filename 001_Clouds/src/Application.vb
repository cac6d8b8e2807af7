''' <summary>
''' At startup, joins all command-line arguments with spaces and, after options.init, stores the
''' trimmed text as options.Database; with no arguments it returns before options.init runs.
''' </summary>
Class Application
    Public Shared CommandLineArgs As New Hashtable()

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        If e.Args.Length = 0 Then Exit Sub
        Dim DB As String = ""
        For i As Integer = 0 To e.Args.Length - 1
            DB = DB & e.Args(i) & " "
        Next


        options.init()
        If Trim(DB) <> "" Then options.Database = Trim(DB)

    End Sub

End Class
