Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Public Class ClsLogon
    Dim Brw As CtrlInternet
    ''' <summary>
    ''' Whether the logon ID and copy controls show depends on LogonID and LogonPassWord, so set
    ''' those before this property.
    ''' </summary>
    Property ShowLogonBox As Boolean
        Set(value As Boolean)
            If LogonID <> "" Then
                Brw.TBLogon.Visibility = Visibility.Visible
                Brw.LblLogon.Visibility = Visibility.Visible
                Brw.txtCopyLogon.Visibility = System.Windows.Visibility.Visible
            Else
                Brw.TBLogon.Visibility = Visibility.Collapsed
                Brw.LblLogon.Visibility = Visibility.Collapsed
                Brw.txtCopyLogon.Visibility = System.Windows.Visibility.Collapsed

            End If
            If LogonPassWord <> "" Then
                Brw.txtCopyPassWord.Visibility = System.Windows.Visibility.Visible
            Else
                Brw.txtCopyPassWord.Visibility = System.Windows.Visibility.Collapsed

            End If
            If value = True Then
                Brw.PnlLogon.Visibility = Visibility.Visible
            Else
                Brw.PnlLogon.Visibility = Visibility.Hidden
                ' The panel ends Collapsed; the Hidden assignment just before it has no lasting
                ' effect.
                Brw.PnlLogon.Visibility = Visibility.Collapsed
            End If

            If value = True Then
                Brw.PnlLogon.Height = 30
            End If
            _ShowLogonBox = value
        End Set
        Get
            Return _ShowLogonBox
        End Get
    End Property
    Property AccountName As String
        Set(value As String)
            Brw.txtAccount.Text = value
            _aoountName = value
        End Set
        Get
            Return _aoountName
        End Get
    End Property
    ''' <summary>
    ''' An empty value does not clear TBLogon, so the previous ID stays on screen until ShowLogonBox
    ''' is set again.
    ''' </summary>
    Property LogonID As String
        Set(value As String)
            If value <> "" Then
                Brw.TBLogon.Text = value
                Brw.PnlLogon.Height = 30
            End If
            _LogonID = value

        End Set
        Get
            Return _LogonID
        End Get
    End Property
    Property LogonPassWord As String
        Set(value As String)
            ' An empty password hides TBLogon, the ID text box. Setting ShowLogonBox later makes
            ' it visible again if LogonID is not empty.
            If value = "" Then
                Brw.TBLogon.Visibility = Visibility.Hidden
            End If
            _LogonPassWord = value
        End Set
        Get
            Return _LogonPassWord
        End Get
    End Property
    ''' <summary>
    ''' When this is not empty, FillInLogon fills only the element with this exact name (any case)
    ''' and skips the name-guessing search for the ID.
    ''' </summary>
    Property LogonHTMLFiekd As String
        Get
            Return _LogonHTMLFiekd
        End Get
        Set(value As String)
            _LogonHTMLFiekd = value
        End Set
    End Property
    Property PasswordHTMLFiekd As String
        Get
            Return _PasswordHTMLFiekd
        End Get
        Set(value As String)
            _PasswordHTMLFiekd = value
        End Set
    End Property
    ''' <summary>
    ''' These flags latch to True once a field is filled. After both are True, FillInLogon returns
    ''' without touching the page.
    ''' </summary>
    Private LogOk As Boolean = False
    Private PassWordOk As Boolean = False
    Public FromSelection As Boolean = False
    Function SetFocus()
        If Not IsNothing(Brw.Brw.Document) Then
            Brw.Brw.Document.Focus()
        End If
    End Function
    ''' <summary>
    ''' Scans every element of the loaded page and writes LogonID and LogonPassWord into their value
    ''' attributes. For each field, it uses either the configured element name or a name heuristic.
    ''' </summary>
    Function FillInLogon()
        If LogonID = "" Then
            Exit Function
        End If
        If LogOk = True And PassWordOk = True Then
            Exit Function
        End If

        Dim H As Integer
        Dim elements As HtmlElementCollection = Brw.Brw.Document.All
        Dim usebyID As Boolean = True
        Dim passwordbyID As Boolean = True
        ' Each field chooses its mode on its own. For example, with LogonHTMLFiekd "j_user" and no
        ' password name, the ID goes only to J_USER, while password inputs are still found by
        ' "PAS".
        If LogonHTMLFiekd <> "" Then usebyID = False
        If PasswordHTMLFiekd <> "" Then passwordbyID = False
        For H = 0 To elements.Count - 1
            ' Explicit names are matched on INPUT and IFRAME elements.
            If elements(H).TagName.ToUpper = "INPUT" Or elements(H).TagName.ToUpper = "IFRAME" Then
                If Not usebyID Then
                    If elements(H).Name.ToUpper = LogonHTMLFiekd.ToUpper Then
                        LogOk = True
                        elements(H).SetAttribute("Value", LogonID)
                    End If
                End If
                If Not passwordbyID Then
                    If elements(H).Name.ToUpper = PasswordHTMLFiekd.ToUpper Then
                        PassWordOk = True
                        elements(H).SetAttribute("Value", LogonPassWord)
                    End If
                End If
            End If
            If elements(H).TagName = "INPUT" Then
                ' Every input whose name contains USER, MAIL or LOG receives the ID, not just the
                ' first. For example, "login_email" matches, and so does any other name containing
                ' LOG.
                If usebyID AndAlso _
                ((InStr(1, elements(H).Name.ToUpper, "USER") <> 0) Or _
                (InStr(1, elements(H).Name.ToUpper, "MAIL") <> 0) Or _
                (InStr(1, elements(H).Name.ToUpper, "LOG") <> 0)) Then
                    LogOk = True
                    elements(H).SetAttribute("Value", LogonID)
                End If

                ' Any input name containing PAS, such as "passwd", receives the password.
                If passwordbyID AndAlso InStr(1, elements(H).Name.ToUpper, "PAS") <> 0 Then
                    PassWordOk = True
                    elements(H).SetAttribute("Value", LogonPassWord)
                End If
            End If
        Next H

    End Function
    Property LogonPassHint As String
        Set(value As String)
            Brw.TbHind.Text = value
            _LogonPassHint = value
        End Set
        Get
            Return _LogonPassHint
        End Get
    End Property
    Public Sub New(ByVal D As CtrlInternet)
        Brw = D
    End Sub
    Private _ShowLogonBox As Boolean
    Private _aoountName As String
    ''' <summary>
    ''' Starts as "" so the empty checks in the setters and FillInLogon have a defined starting
    ''' value.
    ''' </summary>
    Private _LogonID As String = ""
    Private _LogonPassWord As String
    Private _LogonHTMLFiekd As String

    Private _PasswordHTMLFiekd As String
    Private _LogonPassHint As String
End Class
