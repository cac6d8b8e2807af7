''' <summary>
''' The form of a stored logon and password (ClsPsWds), hosted by ScrPsWdsDetail.
''' </summary>
Public Class CtrlPsWdsDetail
    Public Property PsWds As Crm.ClsPsWds

    Public Sub New()
        InitializeComponent()
        Describe("Password", "PsWdID", TxtPassWordName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return PsWds
        End Get
    End Property
End Class
