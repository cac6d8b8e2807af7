' Shows users in a master grid and their PsWds records in a detail grid. BindData gives both grids
' new Crm data objects, binds them, then selects the first user. Each user selection refilters the
' detail grid to that UserID and stores it as the detail grid's default UserID value.
Imports System.Windows.Controls

Public Class MasterDetail_Users
    Inherits UserControl

    Private _IdealHeight As Integer
    Public Property IdealHeight() As Integer
        Get
            Return _IdealHeight
        End Get
        Set(ByVal value As Integer)
            _IdealHeight = value
        End Set
    End Property

    Private _IdealWidht As Integer
    Public Property IdealWidht() As Integer
        Get
            Return _IdealWidht
        End Get
        Set(ByVal value As Integer)
            _IdealWidht = value
        End Set
    End Property


    Public Sub New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        BindData()
    End Sub

    Public Sub BindData()
        Dim clsDB As New Crm.ClsUsers
        DataGridUsers.Users = clsDB
        DataGridUsers.BindData()

        Dim clsDBL As New Crm.ClsPsWds
        DataGridPsWds.PsWds = clsDBL
        DataGridPsWds.BindData()

        DataGridUsers.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this one uses the UserID passed with the event rather than
    ''' reading the master grid's selection.
    ''' </summary>
    Private Sub DataGridUsers_SelectionChanged(ByVal UserID As System.Guid) Handles DataGridUsers.SelectionChanged

        DataGridPsWds.BindDataFilter("UserID = '" & Trim(UserID.ToString) & "'")

        DataGridPsWds.DefaulValues("UserID") = UserID

    End Sub

    Private Sub MasterDetail_Contacts_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try

        Catch
        End Try
    End Sub
End Class
