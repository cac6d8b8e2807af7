''' <summary>
''' The form of a forbidden word (ClsForbiddenWords), hosted by scrForbiddenWordsDetail.
''' </summary>
Public Class CtrlForbiddenWordsDetail
    Public Property ForbiddenWords As Crm.ClsForbiddenWords

    Public Sub New()
        InitializeComponent()
        Describe("Forbidden word", "ForbiddenWordID", TxtWord)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return ForbiddenWords
        End Get
    End Property
End Class
