Imports System.Windows

''' <summary>
''' Declares no members of its own in this code-behind.
''' </summary>
Public Class FullScreen
    
End Class
