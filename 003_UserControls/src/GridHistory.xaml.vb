''' <summary>
''' The list of the history (ClsHistory), changed through ScrHistoryDetail.
''' </summary>
Public Class GridHistory
    Public Sub New()
        InitializeComponent()
        ' NavigateDate DESC takes the place the other lists give to Name or Sequence, so the
        ' newest history comes first.
        Describe(LstHistory, GetType(Crm.ClsHistory), "History", "HistoryID", "NameUrl", "NavigateDate DESC", GetType(ScrHistoryDetail))
    End Sub

    Public Property History As Crm.ClsHistory
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsHistory)
            Record = value
        End Set
    End Property

    Public Event LinkNameUrlClicked(ByVal url As String)

    Protected Overrides Sub LinkClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The clicked hyperlink carries its address in Tag, which goes to the handlers of
        ' LinkNameUrlClicked rather than being opened here.
        RaiseEvent LinkNameUrlClicked(CStr(CType(sender, Documents.Hyperlink).Tag))
    End Sub
End Class
