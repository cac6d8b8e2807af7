Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Public Class ClsIcon
    Dim Brw As CtrlInternet
    Public iconImage As System.Windows.Media.Imaging.BitmapImage

    Public Sub New(ByVal internet As CtrlInternet)
        Brw = internet
    End Sub

    Property SaveNeeded As Boolean


    Property SaveFileName As String
    ''' <summary>
    ''' WithEvents lets the Handles clauses below wire the DoWork and RunWorkerCompleted handlers to
    ''' each new worker assigned here.
    ''' </summary>
    Private WithEvents TestWorker As BackgroundWorker
    Private Url As CommonLib.ClsUrl
    ''' <summary>
    ''' Starts a new background fetch; Refresh must have assigned Url first, because DoWork uses it.
    ''' </summary>
    Sub Dothework()
        TestWorker = New BackgroundWorker()
        TestWorker.WorkerReportsProgress = True
        TestWorker.WorkerSupportsCancellation = True
        TestWorker.RunWorkerAsync()
    End Sub
    Private Sub TestWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles TestWorker.DoWork
        ' Runs off the calling thread, so it must not touch the browser control.
        Url.getFavIcon()
    End Sub

    Private Sub TestWorker_RunWorkerCompleted(sender As Object, _
     e As System.ComponentModel.RunWorkerCompletedEventArgs) _
     Handles TestWorker.RunWorkerCompleted
        ' On success, the icon is written to disk at most once per SaveNeeded request and never
        ' over an existing file. DomainIcon then records the domain, so the next Refresh on the
        ' same domain returns early.
        If Url.FavoriteIconExist = True Then
            If SaveNeeded Then
                SaveNeeded = False
                If File.Exists(SaveFileName) = False Then
                    Url.save(SaveFileName)
                End If


            End If
            isLoaded = False
            DomainIcon = Url.DomainName
            iconImage = Url.FavoriteIconImage
        End If

        If Url.FavoriteIconExist = True Then
            ' In Visual Basic, Nothing also compares equal to "", so an unset name falls back to
            ' Url.fileNameSave before the event is raised.
            If SaveFileName = "" Then
                SaveFileName = Url.fileNameSave
            End If
            RaiseEvent Iconloaded(SaveFileName)
        End If

    End Sub
    Public Event Iconloaded(ByVal FileNameICon As String)


    Property isLoaded As Boolean
    Property DomainIcon As String
    Property Needed As Boolean = True
    ''' <summary>
    ''' When Needed is False, this call does nothing and only resets Needed to True, so clearing
    ''' Needed skips exactly one refresh.
    ''' </summary>
    Function Refresh()
        If Needed Then
            Url = New CommonLib.ClsUrl(Brw.Url, options.Mapicons)
            ' Url is rebuilt from the current address before this check, so navigating within one
            ' domain never downloads its icon again.
            If Url.DomainName = DomainIcon Then
                Exit Function
            End If
            If Not IsNothing(Brw.Brw.Document) Then
                Dim elements As HtmlElementCollection = Brw.Brw.Document.GetElementsByTagName("HEAD")
                If Not elements Is Nothing Then
                    Dim horThread As Integer
                    For horThread = 0 To elements.Count - 1
                        Dim vertThreads As Integer
                        For vertThreads = 0 To elements(horThread).Children.Count - 1
                            ' The rel value must equal "shortcut icon" in any letter case; a plain
                            ' rel="icon" does not match.
                            If elements(horThread).Children(vertThreads).GetAttribute("Rel").ToString.ToUpper = "SHORTCUT ICON" Then
                                Dim FaviconSrc As String = elements(horThread).Children(vertThreads).GetAttribute("href").ToString
                                Url.IconLocation = FaviconSrc
                                ' Leaves only the inner loop, so a later HEAD element can still
                                ' overwrite IconLocation.
                                Exit For
                            End If
                        Next
                    Next

                End If

            End If
            ' Runs even when no matching link tag was found.
            Dothework()
        Else
            Needed = True
        End If

    End Function

End Class
