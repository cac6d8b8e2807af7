''' <summary>
''' The list of the stored passwords (ClsPsWds), changed through ScrPsWdsDetail.
''' </summary>
Public Class GridPsWds
    Public Sub New()
        InitializeComponent()
        Describe(LstPsWds, GetType(Crm.ClsPsWds), "PsWds", "PsWdID", "PassWordName", "PassWordName", GetType(ScrPsWdsDetail))
    End Sub

    Public Property PsWds As Crm.ClsPsWds
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsPsWds)
            Record = value
        End Set
    End Property
End Class
