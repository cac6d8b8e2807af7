''' <summary>
''' The form of a program (ClsWindowsProgram), hosted by ScrWindowsProgramDetail.
''' </summary>
Public Class CtrlWindowsProgramDetail
    Public Property WindowsProgram As Crm.ClsWindowsProgram

    Public Sub New()
        InitializeComponent()
        Describe("Program", "WindowProgramID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return WindowsProgram
        End Get
    End Property
End Class
