' Lets the user pick a folder through the Windows Forms folder browser and writes the chosen path
' into TextBox1. The starting folder comes from the current text, then InitialDirectory, then the
' user's Pictures folder. EditButton and Modus size BtnSelect, while WidthText and Text pass
' through to the text box.
Imports System.Windows
Imports System.Windows.Forms
Public Class CtrlMapDialog
    Public Event AfterFileSelection()
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelect.Click
        Try

            Dim fbd As New FolderBrowserDialog
            ' Failures while presetting the start folder are swallowed, so the dialog still opens
            ' with whatever SelectedPath holds.
            Try
                If TextBox1.Text <> "" Then
                    fbd.SelectedPath = TextBox1.Text
                Else
                    fbd.SelectedPath = InitialDirectory
                End If
            Catch ex As Exception

            End Try
            ' An empty start path falls back to the user's My Pictures folder.
            If fbd.SelectedPath = "" Then fbd.SelectedPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyPictures)
            ' Only an OK result with a non-empty path changes the text box; cancelling leaves it
            ' untouched.
            If fbd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If fbd.SelectedPath <> String.Empty Then
                    TextBox1.Text = fbd.SelectedPath
                End If
            End If
        Catch ex As Exception
            ' Any other exception from the dialog is reported in an exclamation box instead of
            ' propagating.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub
    Public Function CleanFilename() As String
        Return ""
    End Function
    Private _InitialDirectory As String = ""
    Public Property InitialDirectory As String
        Get
            Return _InitialDirectory
        End Get
        Set(value As String)
            _InitialDirectory = value
        End Set
    End Property
    Private _Slash As String
    Public Property Slash As String
        Get
            Return _Slash
        End Get
        Set(value As String)
            _Slash = value
        End Set
    End Property
    Private _Slach As String
    Public Property Slach As String
        Get
            Return _Slach
        End Get
        Set(value As String)
            _Slach = value
        End Set
    End Property
    Private _RemoveBefore As String
    Public Property RemoveBefore As String
        Get
            Return _RemoveBefore
        End Get
        Set(value As String)
            _RemoveBefore = value
        End Set
    End Property
    Private _EditButton As Boolean
    Public Property EditButton As Boolean
        Get
            Return _EditButton
        End Get
        Set(value As Boolean)
            _EditButton = value
            ' True hides BtnSelect through Modus 1 (width 0), and False shows it through Modus 2
            ' (width 20).
            If _EditButton Then
                Modus = 1
            Else
                Modus = 2
            End If
            ControlWidth()
        End Set
    End Property
    Private _EditAction As String
    Public Property EditAction As String
        Get
            Return _EditAction
        End Get
        Set(value As String)
            _EditAction = value
        End Set
    End Property
    Private _Modus As Integer = 1
    Public Property Modus As Integer
        Get
            Return _Modus
        End Get
        Set(value As Integer)
            ' Modes 0 and 2 both give a width of 20; values outside 0 to 2 are stored without
            ' changing the width.
            Select Case value
                Case 0
                    BtnSelect.Width = 20
                Case 1
                    BtnSelect.Width = 0
                Case 2
                    BtnSelect.Width = 20
            End Select
            _Modus = value
        End Set
    End Property
    Public Property WidthText As Integer
        Get
            Return TextBox1.Width
        End Get
        Set(value As Integer)
            ' Zero is ignored, so the text box keeps its current width.
            If value = 0 Then
            Else
                TextBox1.Width = value
                ControlWidth()
            End If
        End Set
    End Property
    Public Function ControlWidth() As Boolean

    End Function
    Public Property Text As String
        Get
            Return TextBox1.Text
        End Get
        Set(value As String)
            TextBox1.Text = value
        End Set
    End Property
End Class
