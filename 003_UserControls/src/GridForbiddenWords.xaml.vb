''' <summary>
''' The list of the forbidden words (ClsForbiddenWords), changed through ScrForbiddenWordsDetail.
''' </summary>
Public Class GridForbiddenWords
    Public Sub New()
        InitializeComponent()
        Describe(LstForbiddenWords, GetType(Crm.ClsForbiddenWords), "ForbiddenWords", "ForbiddenWordID", "Word", "Word", GetType(ScrForbiddenWordsDetail))
    End Sub

    Public Property ForbiddenWords As Crm.ClsForbiddenWords
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsForbiddenWords)
            Record = value
        End Set
    End Property
End Class
