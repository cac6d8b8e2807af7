' Wraps MyButton in a user control that re-raises its click as its own Click event and shows a
' caption and image chosen by ButtonType. Small narrows the control, and the enums that set the
' button's look are declared alongside it.
Imports System.Windows
Imports System.Windows.Media.Imaging

Public Class StButton
    ''' <summary>
    ''' The sender passed on is the inner MyButton, not this control.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    Dim _Small As Boolean = False
    Public Property Small As Boolean
        Get
            Return _Small
        End Get
        Set(value As Boolean)
            ' Only True changes the size, setting both the control and MyButton to 70 wide. False
            ' just stores the flag and keeps the current width.
            If value = True Then
                Me.Width = 70
                MyButton.Width = 70
            End If
            _Small = value
        End Set
    End Property
    Private Sub StButton_Click(sender As Object, e As RoutedEventArgs) Handles MyButton.Click
        RaiseEvent Click(sender, e)
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

    Dim _ButtonType As ButtonStyle
    Public Property ButtonType As ButtonStyle
        Get
            Return _ButtonType
        End Get
        Set(value As ButtonStyle)
            _ButtonType = value
            ' Yes and Ok share the green flag, and no, Cancel and Close share the red flag. A
            ' value matching no case leaves the caption and image as they were.
            Select Case ButtonType
                Case Is = NorviTia.ButtonStyle.Yes
                    txtButon.Text = "Yes"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/GreenFlag.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.no
                    txtButon.Text = "No"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/RedFlag.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.Cancel
                    txtButon.Text = "Cancel"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/RedFlag.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.Save
                    txtButon.Text = "Save"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/save.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.SaveAndNew
                    txtButon.Text = "Save and New"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/RecordNew.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.Ok
                    txtButon.Text = "Ok"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/GreenFlag.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.Close
                    txtButon.Text = "Close"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/RedFlag.png", UriKind.Relative))
                Case Is = NorviTia.ButtonStyle.Upload
                    txtButon.Text = "Upload"
                    imgButton.Source = New BitmapImage(New Uri("./Resources/upload.png", UriKind.Relative))
            End Select

        End Set
    End Property
End Class
Public Enum IboxStyle
    OkCancel = 1
    YesNo = 2
    OK = 3
    Alert = 4

End Enum
''' <summary>
''' The values start at 1, so an unset ButtonType (0) matches no case in the setter.
''' </summary>
Public Enum ButtonStyle
    Ok = 1
    Save = 2
    Cancel = 3
    SaveAndNew = 4
    Yes = 5
    no = 6
    Close = 7
    Upload = 8

End Enum
