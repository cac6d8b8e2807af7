Imports System.Windows.Markup
Imports CommonLib

''' <summary>
''' Rebuilds the grid from a fresh history object on each call, sorted newest NavigateDate first and
''' limited to the current user's rows, then selects the top row; the refresh and delete handlers
''' rely on it.
''' </summary>
Public Class CtrlHistory
    Public Delegate Sub HistoryClickEventHandler(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Private _UniqueIdentifier As String

    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    Public Event HistoryClick As HistoryClickEventHandler
    Public Event CloseChilderen(ByVal Parentstr As String)

    Public Sub load()
        DataGridHistory.HideButton()
        Dim MyClsHistory As New Crm.ClsHistory
        MyClsHistory.DvwHistory.Sort = "NavigateDate Desc"
        DataGridHistory.History = MyClsHistory
        ' Through BindDataFilter, so the grid keeps the filter when it reloads after a change.
        DataGridHistory.BindDataFilter("userID = '" & user.UserID.ToString & "'")
        DataGridHistory.SelectFirstRow()

    End Sub
    ''' <summary>
    ''' Passes only the clicked url, with an empty name and identifier, this control's
    ''' UniqueIdentifier as parent and confirmation False.
    ''' </summary>
    Private Sub DataGridHistory_LinkNameClicked(ByVal url As String) Handles DataGridHistory.LinkNameUrlClicked
        RaiseEvent HistoryClick(url, "", "", UniqueIdentifier, False)
    End Sub

    Private Sub hpDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpDeleteAll.Click
        Dim MyClsHistory As New Crm.ClsHistory
        ' Removes every history row of the current user, then load refreshes the now empty grid.
        Crm.ClsGlobal.QueryNoView("Delete from History where userID = '" & user.UserID.ToString & "'")
        load()
    End Sub

    Private Sub hpRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpRefresh.Click
        load()

    End Sub

    Private Sub hpClearChilder_click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpClearChilder.Click
        ' Identifies this control by its UniqueIdentifier, the same value HistoryClick passes as
        ' Parent.
        RaiseEvent CloseChilderen(UniqueIdentifier)

    End Sub
End Class
