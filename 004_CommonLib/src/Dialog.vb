Public Class Dialog
    ''' <summary>
    ''' Shared by both dialogs and every caller. It holds the last chosen path, or "" after a
    ''' cancel.
    ''' </summary>
    Public Shared Property FileName() As String
    ''' <summary>
    ''' Pass the extension without a dot: "xml" and "Data" build "Data (.xml)|*.xml". ShowDialog
    ''' returning Nothing or False both take the Else branch.
    ''' </summary>
    Public Shared Function saveFileDialog(ByVal Exensie As String, ByVal typedoc As String, ByVal DefaultDir As String) As Boolean
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.FileName = ""
        dlg.InitialDirectory = DefaultDir
        dlg.DefaultExt = "." & Exensie ' Default file extension
        dlg.Filter = typedoc & " (." & Exensie & ")|*." & Exensie ' Filter files by extension

        ' Show save file dialog box
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process save file dialog box results 
        If result = True Then
            FileName = dlg.FileName
            Return True
        Else
            FileName = ""
            Return False
        End If
    End Function
    Public Shared Function OpenFileDialog(ByVal Exensie As String, ByVal typedoc As String, ByVal defaultdir As String) As Boolean
        Dim myDlg As New Microsoft.Win32.OpenFileDialog()
        myDlg.FileName = ""
        myDlg.InitialDirectory = defaultdir
        myDlg.DefaultExt = "." & Exensie ' Default file extension
        myDlg.Filter = typedoc & " (." & Exensie & ")|*." & Exensie ' Filter files by extension

        ' Show open file dialog box
        Dim result? As Boolean = myDlg.ShowDialog()

        ' Process open file dialog box results 
        If result = True Then
            ' Open document 
            FileName = myDlg.FileName
            Return True

        Else
            FileName = ""
            Return False
        End If
    End Function
End Class
