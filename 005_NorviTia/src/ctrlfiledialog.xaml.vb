' Lets the user pick a file through the standard open or save dialog and writes the chosen path
' into TextBox1, then raises AfterFileSelection. Before writing, the path can have its separators
' rewritten and a leading prefix removed. Dialog, DefaultExt, InitialDirectory and Filter
' configure the dialog and must be set before the button is clicked; Slash and RemoveBefore shape
' the result afterwards. EditButton and Modus show or hide BtnSelect by setting its width.
Imports System.IO
Imports System.Windows
Imports CommonLib
Public Class CtrlFileDialog
    Public Event AfterFileSelection()
    ''' <summary>
    ''' Any exception from the dialogs or the path handling is shown in an exclamation box instead
    ''' of propagating.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelect.Click
        Try
            Dim ster As String
            Dim sd As New Microsoft.Win32.SaveFileDialog
            Dim od As New Microsoft.Win32.OpenFileDialog

            ' Show Save File Dialog box
            If Dialog = "Save" Then
                ' This branch runs only when Dialog is exactly "Save"; every other value,
                ' including the default empty string, takes the open branch.
                sd.FileName = TextBox1.Text
                sd.DefaultExt = DefaultExt
                sd.InitialDirectory = InitialDirectory
                sd.Filter = Filter
                ' ShowDialog returns a nullable Boolean, and both False and Nothing end the
                ' handler without touching the text box or raising the event.
                If sd.ShowDialog Then
                    ster = sd.FileName
                Else
                    Exit Sub
                End If
            Else
                Dim filnaam As String = TextBox1.Text
                ' The current text seeds the open dialog only if CommonFunctions.CheckIFFileExist
                ' accepts it.
                If CommonFunctions.CheckIFFileExist(filnaam) Then
                    od.FileName = filnaam
                End If
                od.DefaultExt = DefaultExt
                od.InitialDirectory = InitialDirectory
                od.Filter = Filter
                If od.ShowDialog Then
                    ster = od.FileName
                Else
                    Exit Sub
                End If
            End If
            ' Slash is applied before the prefix check, so RemoveBefore must use the replaced
            ' separator. An unset Slash compares equal to "" in VB, which leaves the backslashes
            ' alone.
            If Slash = "" Then
            Else
                ster = ster.Replace("\", Slash)
            End If
            If RemoveBefore = "" Then
            Else
                ' Only the path is upper-cased, so RemoveBefore matches only when it is given in
                ' upper case. Example: RemoveBefore "C:\DATA\" (8 chars) and path
                ' "c:\data\img\a.jpg" give "C:\DATA\", and Mid from 9 leaves "img\a.jpg".
                If CommonFunctions.LeftNormal(ster, Len(RemoveBefore)).ToUpper = RemoveBefore Then
                    ster = Mid(ster, Len(RemoveBefore) + 1)
                End If
            End If
            TextBox1.Text = ster
            RaiseEvent AfterFileSelection()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub
    Public Function CleanFilename() As String
        Return ""
    End Function
    Private _Dialog As String = ""
    Public Property Dialog As String
        Get
            Return _Dialog
        End Get
        Set(value As String)
            _Dialog = value
        End Set
    End Property
    Private _DefaultExt As String = ""
    Public Property DefaultExt As String
        Get
            Return _DefaultExt
        End Get
        Set(value As String)
            _DefaultExt = value
        End Set
    End Property
    Private _InitialDirectory As String = ""
    Public Property InitialDirectory As String
        Get
            Return _InitialDirectory
        End Get
        Set(value As String)
            _InitialDirectory = value
        End Set
    End Property
    Private _Filter As String = ""
    Public Property Filter As String
        Get
            Return _Filter
        End Get
        Set(value As String)
            If value = "" Then
                _Filter = "All Files (*.*)|*.*"
            Else
                Dim arr_All_rows As ArrayList
                Dim arr_Names As New ArrayList
                Dim Echte_Arraylist As New ArrayList
                Dim arr_One_row As New ArrayList
                value = Replace(value, vbCrLf, vbCr)
                value = Replace(value, "&&", vbCr)
                arr_All_rows = CommonFunctions.ConvertTekstToArryList(value, vbCr)


                For i = 0 To arr_All_rows.Count - 1
                    arr_One_row.Clear()
                    arr_All_rows.Item(i) = Convert.ToString(arr_All_rows.Item(i)).Replace("//", vbLf)
                    arr_One_row = CommonFunctions.ConvertTekstToArryList(arr_All_rows.Item(i), vbLf)
                    ' A row without "//" gets an empty pattern so that Item(1) exists; any parts
                    ' after a second "//" are ignored.
                    If arr_One_row.Count = 1 Then
                        arr_One_row.Add("")
                    End If
                    Echte_Arraylist.Add(arr_One_row.Item(1))
                    arr_Names.Add(arr_One_row.Item(0))
                Next
                If arr_Names.Count = 0 Then
                    _Filter = "All Files (*.*)|*.*"
                Else
                    _Filter = CommonFunctions.ConvertToFilter(Echte_Arraylist, arr_Names)
                End If
            End If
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
            ' True hides BtnSelect through Modus 1, and False shows it through Modus 2.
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
            ' Modes 0 and 2 give a width of 20 and mode 1 a width of 0; any other value is stored
            ' without changing the width. The field's initial 1 does not run this setter, so the
            ' button keeps its XAML width until Modus or EditButton is assigned.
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
    Public Function ControlWidth() As Boolean

    End Function
    Public Property WidthText As Integer
        Get
            Return TextBox1.Width
        End Get
        Set(value As Integer)
            ' A value of 0 is ignored and leaves the text box width unchanged.
            If value = 0 Then
            Else
                TextBox1.Width = value
                ControlWidth()
            End If
        End Set
    End Property
    Public Property Text As String
        Get
            Return TextBox1.Text
        End Get
        Set(value As String)
            TextBox1.Text = value
        End Set
    End Property
    Private Sub CtrlFileDialog_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
End Class
