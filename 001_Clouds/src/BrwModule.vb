''' <summary>
''' The Internet settings of Windows that the browser tabs use.
''' </summary>
Public Module BrwModule
    ''' <summary>
    ''' The privacy settings (the Privacy page of the Internet options).
    ''' </summary>
    Public Sub ShowPrivacyReport()
        Process.Start("rundll32.exe", "shell32.dll,Control_RunDLL inetcpl.cpl,,2")
    End Sub

    Public Sub ShowInternetOptions()
        Process.Start("rundll32.exe", "shell32.dll,Control_RunDLL inetcpl.cpl")
    End Sub
End Module
