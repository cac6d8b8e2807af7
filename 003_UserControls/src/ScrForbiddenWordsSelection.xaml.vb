' Lets the user pick one forbidden word from the embedded ForbiddenWords list, whose Rmatagrid
' part is collapsed once the list has loaded. The OK button, a click on a list item and the Enter
' key all go to OkClick, while the Cancel button and Escape go to CancelClick. Both paths only
' hide the window, so the caller can still read ReturnOk and ForbiddenWordID from the same
' instance afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrForbiddenWordsSelection
    Inherits System.Windows.Window


    Public Sub New()
        MyBase.New()
        ' necesaria para el diseñador
        InitializeComponent()
        ForbiddenWords.Load()

        ForbiddenWords.Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()

    End Sub
    Public Sub OkClick()
        ' With no item selected nothing happens: the window stays open, and ReturnOk and
        ' ForbiddenWordID keep whatever values they already had.
        If ForbiddenWords.IsItemSelected() Then
            ForbiddenWordID = ForbiddenWords.GetForbiddenWordID
            ReturnOk = True
            Hide()
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _ForbiddenWordID As Guid = Nothing
    Public Property ForbiddenWordID() As Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal value As Guid)
            _ForbiddenWordID = value
        End Set
    End Property

    Public Sub Extrafilter(ByVal filter As String)
        ForbiddenWords.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Hide()
    End Sub

    ''' <summary>
    ''' The ID carried by the event is not used; OkClick reads it again from the list's current
    ''' selection.
    ''' </summary>
    Private Sub ForbiddenWords_ClickItem(ByVal ForbiddenWordID As System.Guid) Handles ForbiddenWords.ClickItem
        OkClick()
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If

    End Sub


End Class
