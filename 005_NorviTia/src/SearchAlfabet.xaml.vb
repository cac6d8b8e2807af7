' Shows a search text box with an on-screen A–Z keypad and three image buttons that clear the
' text, delete the last character, or raise AlfabeticClick. Letter buttons and typing change the
' text box, and each change goes through eventhandler. When AddsearchButton is False, every change
' raises searchChanged right away. When it is True, ColumnLast is widened and searchChanged fires
' only from BtnSearch. Pressing Enter raises EnterClick.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class SearchAlfabet
    ''------------------------Public Event-------------------------------------------
    Dim _AddSearchButton As Boolean
    ''' <summary>
    ''' This event has two sources: each text change while AddsearchButton is False, and any
    ''' BtnSearch click whatever the setting.
    ''' </summary>
    Public Event searchChanged(text As String)
    Public Event AlfabeticClick()
    Public Event EnterClick()
    ''' <summary>
    ''' True widens ColumnLast to 30 pixels so the search button shows, and makes searching wait for
    ''' its click; False collapses the column to 0.
    ''' </summary>
    Public Property AddsearchButton
        Get
            Return _AddSearchButton
        End Get
        Set(value)
            If value = True Then
                ColumnLast.Width = New GridLength(30)
            Else
                ColumnLast.Width = New GridLength(0)
            End If
            _AddSearchButton = value
        End Set
    End Property
    ''------------------------------------------------------------------------------
    ''------------------------Public Event-------------------------------------------
    Public Sub Alfabetic()
        RaiseEvent AlfabeticClick()
        txtsearch.Focus()
    End Sub
    Public Function setFocusText()
        ' The function always returns Nothing, so callers use it only to make the box a tab stop
        ' and give it keyboard focus.
        txtsearch.IsTabStop = True
        txtsearch.Focus()
        txtsearch.Focus()
        Return Nothing
    End Function
    ''------------------------Public Event-------------------------------------------
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ColumnLast.Width = New GridLength(0)
        Dim Brd As Border
        ' Builds 26 letter buttons, where Chr(65 + i) gives "A" at i = 0 through "Z" at i = 25,
        ' each inside a dark-gray Border added to WP.
        For i As Integer = 0 To 25
            Brd = New Border
            Brd.BorderThickness = New Thickness(1)
            Brd.BorderBrush = Brushes.DarkGray
            Dim newbutton As New Button
            ' IsTabStop is off so pressing Tab skips the keypad buttons.
            newbutton.IsTabStop = False
            newbutton.Background = Brushes.White
            newbutton.Height = 20
            newbutton.Width = 20
            newbutton.Content = Chr(65 + i)
            Brd.Child = newbutton
            WP.Children.Add(Brd)
            AddHandler newbutton.Click, AddressOf ButtonLetter
        Next
        ' Appends three 30-wide image buttons after the letters: i = 1 clears, i = 2 deletes one
        ' character, i = 3 calls Alfabetic.
        For i As Integer = 1 To 3
            Dim newbutton As New Button
            newbutton.IsTabStop = False
            newbutton.Height = 20
            newbutton.Width = 30
            Select Case i
                Case 1
                    Dim bijeza As Uri
                    bijeza = New Uri("./Resources/ArrowLeftStart.png", UriKind.Relative)
                    Dim tmImg As New Image
                    tmImg.Source = New BitmapImage(bijeza)
                    tmImg.Height = 15
                    tmImg.Width = 15
                    tmImg.Stretch = Stretch.Fill
                    tmImg.Visibility = System.Windows.Visibility.Visible
                    newbutton.Content = tmImg
                    AddHandler newbutton.Click, AddressOf Cls
                Case 2
                    Dim bijeza As Uri
                    bijeza = New Uri("./Resources/ArrowLeft.png", UriKind.Relative)
                    Dim tmImg As New Image
                    tmImg.Source = New BitmapImage(bijeza)
                    tmImg.Height = 15
                    tmImg.Width = 15
                    tmImg.Stretch = Stretch.Fill
                    tmImg.Visibility = System.Windows.Visibility.Visible
                    newbutton.Content = tmImg
                    AddHandler newbutton.Click, AddressOf BackSpace
                Case 3
                    Dim bijeza As Uri
                    bijeza = New Uri("./Resources/SpellCheck.png", UriKind.Relative)
                    Dim tmImg As New Image
                    tmImg.Source = New BitmapImage(bijeza)
                    tmImg.Height = 15
                    tmImg.Width = 15
                    tmImg.Stretch = Stretch.Fill
                    tmImg.Visibility = System.Windows.Visibility.Visible
                    newbutton.Content = tmImg
                    AddHandler newbutton.Click, AddressOf Alfabetic
            End Select
            WP.Children.Add(newbutton)
        Next
        txtsearch.Focus()
    End Sub
    Public Sub eventhandler()
        ' In button mode, typing does not search, and only BtnSearch_Click raises searchChanged.
        If AddsearchButton = False Then
            RaiseEvent searchChanged(txtsearch.Text)
        End If
    End Sub

    Private Sub BackSpace(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Trimming happens only on non-empty text, so "ABC" becomes "AB". The caret is then put at
        ' the end so the next letter appends.
        If txtsearch.Text <> "" Then
            txtsearch.Text = Microsoft.VisualBasic.Left(txtsearch.Text, Len(txtsearch.Text) - 1)
            setFocusText()
            txtsearch.SelectionStart = Len(txtsearch.Text)
        Else
            setFocusText()
        End If
    End Sub

    Private Sub Cls(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Clearing the text fires TextChanged, so in live mode searchChanged is raised with an
        ' empty string.
        If txtsearch.Text <> "" Then
            txtsearch.Text = ""
            setFocusText()
        Else
            setFocusText()
        End If
    End Sub

    Private Sub ButtonLetter(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim btnna As Button
        ' The sender is the letter button, and its Content is the one-letter string set in the
        ' constructor. Appending it fires TextChanged and so runs the live search.
        btnna = sender
        txtsearch.Text += CStr(btnna.Content)
    End Sub

    Private Sub BtnSearch_Click(sender As Object, e As RoutedEventArgs) Handles BtnSearch.Click
        RaiseEvent searchChanged(txtsearch.Text)
    End Sub

    Private Sub txtsearch_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtsearch.KeyDown
        ' Only Enter is handled, and it does not raise searchChanged; the host reacts to
        ' EnterClick instead.
        If e.Key = Key.Enter Then
            RaiseEvent EnterClick()
        End If
    End Sub

    Private Sub txtsearch_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtsearch.KeyUp

    End Sub

    Private Sub txtsearch_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtsearch.TextChanged
        ' Typing, keypad clicks, backspace and clear all reach eventhandler through this one
        ' handler.
        eventhandler()
    End Sub
End Class
