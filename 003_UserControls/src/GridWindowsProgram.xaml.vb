''' <summary>
''' The list of the programs (ClsWindowsProgram), changed through ScrWindowsProgramDetail.
''' </summary>
Public Class GridWindowsProgram
    Public Sub New()
        InitializeComponent()
        Describe(LstWindowsProgram, GetType(Crm.ClsWindowsProgram), "WindowsProgram", "WindowProgramID", "Name", "Sequence", GetType(ScrWindowsProgramDetail))
    End Sub

    Public Property WindowsProgram As Crm.ClsWindowsProgram
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsWindowsProgram)
            Record = value
        End Set
    End Property
End Class
