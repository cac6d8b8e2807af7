' Lets the user pick one entry from a list of icon-and-label options and reports which entry was
' picked. Fill builds one horizontal panel per entry in lstOptions, holding an icon and a radio
' button. All the radio buttons share one group. OK walks those panels in the same order and
' stores the position of the checked one in SelectIndex. Cancel, or closing while the window is
' shown, stores -1. OkClick is then derived from that value.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class options
    Inherits Window
    ''' <summary>
    ''' The constructor calls Fill before any caller can add to this list, so at that point it is
    ''' still empty. Entries added later only appear once Fill is called again.
    ''' </summary>
    Public lstOptions As New List(Of ClsOptionsDialog)

    Public Sub New()
        InitializeComponent()
        Fill()
    End Sub

    Public Sub Fill()

        For i As Integer = 0 To lstOptions.Count - 1
            Dim stp As New StackPanel
            stp.Orientation = Orientation.Horizontal

            Dim img As New Image
            img.Height = 20
            img.Width = 20
            img.Margin = New Thickness(5)
            img.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            img.Stretch = Stretch.Fill

            ' The icon is loaded from a relative path built from IconFile, such as
            ' "./Resources/x.png" for IconFile "x".
            Dim uri As New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/" + lstOptions(i).IconFile + ".png", UriKind.Relative))
            img.Source = uri

            stp.Children.Add(img)

            Dim rad As New RadioButton
            If i = 0 Then
                rad.IsChecked = True
            End If
            rad.VerticalAlignment = System.Windows.VerticalAlignment.Top
            rad.Height = 18
            rad.Content = lstOptions(i).Item
            rad.Margin = New Thickness(5)
            ' The first entry is checked by default. Any entry marked Default is also set checked,
            ' and all of them share the "Screen" group.
            If lstOptions(i).Default = True Then
                rad.IsChecked = True
            End If
            rad.Name = lstOptions(i).IconFile
            rad.Margin = New Thickness(10)
            rad.GroupName = "Screen"
            stp.Children.Add(rad)

            stpOption.Children.Add(stp)
            ' The first two rows fit the starting layout. Each later row grows the row and the
            ' window by 40, so five options add 120.
            If i > 1 Then
                RowOptions.Height = New GridLength(RowOptions.Height.Value + 40)
                Me.Height = Me.Height + 40
            End If
        Next

    End Sub

    Private _OkClick As Boolean

    Public Property OkClick()
        Get
            ' Cancel and the title-bar close set SelectIndex to -1, so OkClick is True after any OK.
            If SelectIndex <> -1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value)
            _OkClick = value
        End Set
    End Property

    Private _selectedIndex As Integer

    Public Property SelectIndex()
        Get
            Return _selectedIndex
        End Get
        Set(ByVal value)
            _selectedIndex = value
        End Set
    End Property

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click

        ' The position of a panel matches its index in lstOptions because Fill adds the panels in
        ' list order. If no radio button is checked, SelectIndex keeps whatever value it had
        ' before.
        For i As Integer = 0 To stpOption.Children.Count - 1
            Dim stp As StackPanel = stpOption.Children.Item(i)
            For ii As Integer = 0 To stp.Children.Count - 1
                Dim obj As System.Windows.Media.Visual = stp.Children(ii)
                If obj.GetType.ToString = "System.Windows.Controls.RadioButton" Then
                    Dim rad As RadioButton = stp.Children(ii)
                    If rad.IsChecked = True Then
                        SelectIndex = i
                    End If
                End If
            Next

        Next

        Me.Hide()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        SelectIndex = -1
        Me.Hide()
    End Sub

    Private Sub options_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' A close while still shown is a dismissal. Closing the window after OK has hidden it
        ' keeps the chosen index.
        If Me.IsVisible Then
            SelectIndex = -1
        End If
    End Sub
End Class
''' <summary>
''' Describes one entry for the options window. IconFile names the PNG under Resources and also
''' becomes the radio button's Name, Item is the label, and Default pre-checks the entry.
''' </summary>
Public Class ClsOptionsDialog
    Private _IconFile As String

    Public Property IconFile()
        Get
            Return _IconFile
        End Get
        Set(ByVal value)
            _IconFile = value
        End Set
    End Property

    Private _item As String

    Public Property Item()
        Get
            Return _item
        End Get
        Set(ByVal value)
            _item = value
        End Set
    End Property

    Public Property Value As Integer

    Public Property [Default] As Boolean
End Class
