''' <summary>
''' Shared helpers for links, paths and strings, with no state, so members can be called in any
''' order. adaptionUrl2 reads a type code off a link's scheme prefix, and adaptionUrl puts the
''' prefix for a type code back on. NavigateTo hands any link to the shell, and mailTo hands an
''' address to Outlook. plusbar gives directories a trailing backslash, and GetSpecialMap turns a
''' SpecialMap code into a system folder path.
''' </summary>
Public Class CommonFunctions
    ''' <summary>
    ''' The scheme is compared case-insensitively through ToUpper: "mailto:x" gives 1, "Speak:x" 2,
    ''' "CALLTO:x" 3 and "map:x" 4, and anything else gives 5, including "IMAGE:" links.
    ''' </summary>
    Public Shared Function adaptionUrl2(ByVal Url As String) As Integer
        If (Url.ToUpper.StartsWith("MAILTO:")) Then
            Return 1
        ElseIf (Url.ToUpper.StartsWith("SPEAK:")) Then
            Return 2
        ElseIf (Url.ToUpper.StartsWith("CALLTO:")) Then
            Return 3
        ElseIf (Url.ToUpper.StartsWith("MAP:")) Then
            Return 4
        Else
            Return 5
        End If
    End Function

    ''' <summary>
    ''' Prepends the upper-case prefix for type 1, 2, 3 or 6 unless the link already starts with it
    ''' in any case, so ("abc", 3) gives "CALLTO:abc" while ("callto:abc", 3) comes back as is.
    ''' </summary>
    Public Shared Function adaptionUrl(ByVal Url As String, ByVal Typelink As Integer)
        Select Case Typelink
            Case 1
                If (Not Url.ToUpper.StartsWith("MAILTO:")) Then
                    Url = "MAILTO:" & Url
                End If
            Case 2
                If (Not Url.ToUpper.StartsWith("SPEAK:")) Then
                    Url = "SPEAK:" & Url
                End If
            Case 3
                If (Not Url.ToUpper.StartsWith("CALLTO:")) Then
                    Url = "CALLTO:" & Url
                End If
            ' Map links and any other code, such as 5, pass through unchanged.
            Case 4

            Case 6
                If (Not Url.ToUpper.StartsWith("IMAGE:")) Then
                    Url = "IMAGE:" & Url
                End If
        End Select
        Return Url
    End Function

    ''' <summary>
    ''' "C:\Data" becomes "C:\Data\", a path already ending in a backslash is returned as is, and an
    ''' empty string becomes "\".
    ''' </summary>
    Public Shared Function plusbar(ByVal Map As String) As String
        If (Right(Map, 1) <> "\") Then
            Map = Map & "\"
        End If
        Return Map
    End Function

    Public Shared Property ApplicationMap() As String
        Get
            ' This is the folder of the assembly holding this code, which is not necessarily the
            ' started program's folder.
            Return plusbar(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Shared Sub NavigateTo(ByVal Link As String)
        Try
            ' UseShellExecute lets the operating system choose the registered handler, so web
            ' links, documents and mailto links each open in their default program.
            System.Diagnostics.Process.Start(New ProcessStartInfo(Link) With {.UseShellExecute = True})
        Catch ex As Exception
            ' The error is shown and swallowed, so callers cannot tell that nothing opened.
            MsgBox("Error navigating to link (" & ex.Message & ")")
        End Try
    End Sub

    Public Shared Sub mailTo(ByVal mailto As String)
        mail(mailto)
    End Sub

    ''' <summary>
    ''' Opens a new Outlook message through COM interop, addressed to MailTo, with subject, body, CC
    ''' and attachment left empty.
    ''' </summary>
    Private Shared Sub mail(ByVal MailTo As String)
        Try
            Dim oOutlook As Microsoft.Office.Interop.Outlook.Application
            Dim sSubject As String
            Dim sBody As String
            Dim oMsg As Microsoft.Office.Interop.Outlook.MailItem
            Dim sAttachment As String
            Dim bReadOnly As Boolean
            Dim bDisplay As Boolean = True
            Dim sTo As String
            Dim sCC As String

            sSubject = ""
            sBody = ""
            sCC = ""
            sAttachment = ""
            oOutlook = New Microsoft.Office.Interop.Outlook.Application
            oMsg = oOutlook.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
            bReadOnly = True
            bDisplay = True
            sTo = ""
            sSubject = ""
            sCC = ""
            sAttachment = ""

            oMsg.To = MailTo
            oMsg.Subject = sSubject
            oMsg.Body = sBody
            oMsg.CC = sCC
            If sAttachment <> "" Then
                oMsg.Attachments.Add(sAttachment, Microsoft.Office.Interop.Outlook.OlAttachmentType.olByValue, 1, "")
            End If

            If bDisplay Then
                ' Display(True) is modal, so the call blocks until the user closes the message
                ' window.
                oMsg.Display(True)
            Else
                oMsg.Send()
            End If
        Catch ex1 As ApplicationException
            MsgBox("Error writing email (" & ex1.Message & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a file-dialog filter: names {"Text","All"} with extensions {"*.txt","*.*"} give "Text
    ''' (*.txt)|*.txt|All (*.*)|*.*". The loop is driven by ExtensionArray, so NameArray needs at
    ''' least as many items, and empty lists yield "".
    ''' </summary>
    Public Shared Function ConvertToFilter(ByVal ExtensionArray As ArrayList, ByVal NameArray As ArrayList) As String
        Dim Result As String = ""

        For i = 0 To ExtensionArray.Count - 1
            Result += NameArray(i) + " (" + ExtensionArray(i) + ")" + "|" + ExtensionArray(i)
            If (i <> ExtensionArray.Count - 1) Then
                Result += "|"
            End If
        Next
        Return Result
    End Function

    Public Shared Function ConvertToFilter(ByVal Extension As String, ByVal Name As String) As String
        Dim Result As String = ""
        Result += Name + " (" + Extension + ")|" + Extension
        Return Result
    End Function

    ''' <summary>
    ''' Splits on the whole separator string and keeps empty entries, so "a", CRLF, CRLF, "b" gives
    ''' "a", "" and "b", and an empty text gives one empty item.
    ''' </summary>
    Public Shared Function ConvertTekstToArryList(ByVal text As String, Optional ByVal separator As String = vbNewLine) As ArrayList
        Dim AL As New ArrayList
        AL.AddRange(text.Split(New String() {separator}, StringSplitOptions.None))
        Return AL
    End Function

    ''' <summary>
    ''' File.Exists returns False instead of throwing for Nothing, empty or invalid paths and for
    ''' directories.
    ''' </summary>
    Public Shared Function CheckIFFileExist(ByRef file As String) As Boolean
        If (System.IO.File.Exists(file)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Left returns the whole text when Characters exceeds its length and throws ArgumentException
    ''' for a negative count.
    ''' </summary>
    Public Shared Function LeftNormal(ByVal strText As String, ByVal Characters As Integer) As String
        Dim result As String = Microsoft.VisualBasic.Left(strText, Characters)
        Return result
    End Function

    ''' <summary>
    ''' Map is matched against SpecialMap values, so 6 gives the Desktop path. A value outside 1 to
    ''' 20 matches no case and returns Nothing, and a folder missing on this machine comes back as
    ''' "".
    ''' </summary>
    Public Shared Function GetSpecialMap(ByVal Map As Integer) As String
        Select Case Map
            Case SpecialMap.MyDocument
                Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Case SpecialMap.ApplicationData
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Case SpecialMap.CommonApplicationData
                Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Case SpecialMap.CommonProgramFiles
                Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
            Case SpecialMap.Cookies
                Return Environment.GetFolderPath(Environment.SpecialFolder.Cookies)
            Case SpecialMap.Desktop
                Return Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Case SpecialMap.DesktopDirectory
                Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Case SpecialMap.Favorites
                Return Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            Case SpecialMap.History
                Return Environment.GetFolderPath(Environment.SpecialFolder.History)
            Case SpecialMap.InternetCache
                Return Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
            Case SpecialMap.LocalApplicationData
                Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Case SpecialMap.MyComputer
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
            Case SpecialMap.MyMusic
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
            Case SpecialMap.MyPictures
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            Case SpecialMap.ProgramFiles
                Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            Case SpecialMap.Programs
                Return Environment.GetFolderPath(Environment.SpecialFolder.Programs)
            Case SpecialMap.Recent
                Return Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            Case SpecialMap.StartMenu
                Return Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
            Case SpecialMap.Startup
                Return Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            Case SpecialMap.System
                Return Environment.GetFolderPath(Environment.SpecialFolder.System)
        End Select
    End Function
End Class
