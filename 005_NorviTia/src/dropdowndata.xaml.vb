' Wraps a combo box bound to a DataView that shows one column and returns another as the selected
' value. It also has an optional button that raises ButtonClicked.
Imports System.Data
Imports System.Windows

Public Class DropDownData
    Public Event ButtonClicked()

    Public Sub Init(ByVal DvvCombo As DataView, ByVal ShowElement As String, ByVal ReturnValue As String, ByVal CurrentValue As Guid)
        ' This sorts the caller's own DataView by the display column, so other users of the same
        ' view see the new order. An unknown column name makes Columns return Nothing, and the
        ' ToString call then throws.
        DvvCombo.Sort = ShowElement
        Combobox1.DataContext = DvvCombo

        Combobox1.DisplayMemberPath = DvvCombo.Table.Columns(ShowElement).ToString
        Combobox1.SelectedValuePath = DvvCombo.Table.Columns(ReturnValue).ToString
        ' The Guid is passed on in its string form.
        SelectedValue = CurrentValue.ToString
    End Sub
    Public Sub Init(ByVal DvvCombo As DataView, ByVal ShowElement As String, ByVal ReturnValue As String, ByVal CurrentValue As String)
        DvvCombo.Sort = ShowElement
        Combobox1.DataContext = DvvCombo
        Combobox1.DisplayMemberPath = DvvCombo.Table.Columns(ShowElement).ToString
        Combobox1.SelectedValuePath = DvvCombo.Table.Columns(ReturnValue).ToString
        SelectedValue = CurrentValue
    End Sub
    Private _SelectedValue As String = String.Empty
    Public Property SelectedValue As String
        Get
            ' The value is read live from the combo box each time; with no selection it is an
            ' empty string.
            If Combobox1.SelectedValue Is Nothing Then
                _SelectedValue = ""
            Else
                _SelectedValue = Combobox1.SelectedValue.ToString
            End If
            Return _SelectedValue
        End Get
        Set(value As String)
            _SelectedValue = value
            Combobox1.SelectedValue = value
        End Set
    End Property
    Private _ButtonVisible As Boolean
    Public Property ButtonVisible As Boolean
        Get
            Return _ButtonVisible
        End Get
        Set(value As Boolean)
            If value Then
                BtnSelect.Visibility = System.Windows.Visibility.Visible
            Else
                ' Hidden keeps the button's layout space, unlike Collapsed.
                BtnSelect.Visibility = System.Windows.Visibility.Hidden
            End If
            _ButtonVisible = value
        End Set
    End Property

    Private Sub BtnSelect_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelect.Click
        RaiseEvent ButtonClicked()
    End Sub
End Class
