Imports System.ComponentModel
Imports System.Net
''' <summary>
''' Downloads a URL as text on a background worker and reports the result through one of two events,
''' depending on the mode.
''' </summary>
Public Class FtpFileDownload
#Region ""
    Public Event Respons(ByVal stringXMl As String)
    Public Event ResponsPassive(ByVal Exist As Boolean)
    ''' <summary>
    ''' A call made while a download is in progress is ignored, and no event is raised for it. The
    ''' URL and mode go into fields that the worker reads.
    ''' </summary>
    Public Function GetCloudWebsite(ByVal url As String, ByVal passive As Boolean)
        If busy = True Then
            Exit Function
        End If
        urlcheck = url
        Ispassive = passive
        busy = True
        TestWorker = New BackgroundWorker()
        TestWorker.WorkerReportsProgress = True
        TestWorker.WorkerSupportsCancellation = True
        TestWorker.RunWorkerAsync()
    End Function
    Private WithEvents TestWorker As BackgroundWorker
    Private Sub TestWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles TestWorker.DoWork
        ' Cleared first, so any failure below leaves StrXml as Nothing.
        StrXml = Nothing
        Try
            xmlClient = New WebClient()
            ' The address must be absolute; a relative one throws and ends up in the Catch.
            StrXml =  xmlClient.DownloadString(New Uri(urlcheck, UriKind.Absolute))
            xmlClient.Dispose()
            Dim Pos As Integer = InStr(1, StrXml, "<")
            ' Drops any text before the first "<". For example, "abc<x/>" gives Pos 4 and becomes
            ' "<x/>". Text without "<" becomes Nothing.
            If Pos > 0 Then StrXml = Mid(StrXml, Pos) Else StrXml = Nothing
        Catch ex As Exception
            If xmlClient IsNot Nothing Then xmlClient.Dispose()
            xmlClient = Nothing
        End Try
    End Sub
    Private Sub TestWorker_RunWorkerCompleted(sender As Object, _
     e As System.ComponentModel.RunWorkerCompletedEventArgs) _
     Handles TestWorker.RunWorkerCompleted

        TestWorker = Nothing
        ' Cleared before the events are raised, so a handler can start the next request at once.
        busy = False
        If Ispassive = True Then
            ' Nothing compares equal to "", so a failed or empty download reports False.
            If StrXml = "" Then
                RaiseEvent ResponsPassive(False)
            Else
                RaiseEvent ResponsPassive(True)
            End If
        Else
            ' May pass Nothing when the download failed.
            RaiseEvent Respons(StrXml)
        End If

    End Sub
    Private urlcheck As String
    Public busy As Boolean
    Dim StrXml As String
    Dim Ispassive As Boolean
    Dim wbexist As Boolean
    Dim xmlClient As System.Net.WebClient
#End Region
End Class
