' Extends the WinForms WebBrowser with events it does not expose itself. A nested sink is
' connected to the ActiveX control's DWebBrowserEvents2 connection point in CreateSink and
' disconnected in DetachSink; it forwards NewWindow2 and NavigateError to this control's events
' and passes cancel flags and the new-window object back to the browser. Document completion, a
' child-destroy notification seen in WndProc, and a Find dialog sent as an IOleCommandTarget
' command are also exposed, and two browser properties are accessed late-bound.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Class WebBrowserEx
    Inherits System.Windows.Forms.WebBrowser

    'A Guid that references IOleCommandTarget interface
    Dim cmdGUID As New Guid("{ED016940-BD5B-11cf-BA4E-00C04FD70816}")
    ''' <summary>
    ''' Written by the sink's NewWindow3 on each new-window request and never cleared here, so it
    ''' keeps the last requested URL.
    ''' </summary>
    Public urlNewWindow As String

#Region "for handling new windows"
    ''' <summary>
    ''' Holds the connection-point link made in CreateSink; DetachSink disconnects it and sets it to
    ''' Nothing, so a second detach skips the disconnect.
    ''' </summary>
    Private cookie As AxHost.ConnectionPointCookie
    Private helper As WebBrowser2EventHelper


    ' Class that handles firing of the NewWindow2 event
    Private Class WebBrowser2EventHelper
        Inherits System.Runtime.InteropServices.StandardOleMarshalObject
        Implements DWebBrowserEvents2

        Private parent As WebBrowserEx
        Public urlNewWindow As String
        Public Sub New(ByVal parent As WebBrowserEx)
            Me.parent = parent
        End Sub


        Public Sub NewWindow3(pDisp As Object, ByRef Cancel As Boolean, ByRef Flags As Object, <MarshalAs(UnmanagedType.BStr)> ByRef UrlContext As String, <MarshalAs(UnmanagedType.BStr)> ByRef Url As String) Implements DWebBrowserEvents2.NewWindow3
            ' Only stores the URL; Cancel and the other ByRef arguments go back to the browser
            ' unchanged.
            parent.urlNewWindow = Url
        End Sub

        Public Sub NewWindow2(ByRef ppDisp As Object, ByRef cancel As Boolean) Implements DWebBrowserEvents2.NewWindow2
            ' The args start with Cancel False; after subscribers run, the possibly replaced
            ' ppDisp and Cancel are written back through the ByRef parameters, which is how a
            ' handler's choices reach the browser.
            Dim e As New WebBrowserNewWindow2EventArgs(ppDisp)
            parent.OnNewWindow2(e)
            ppDisp = e.ppDisp
            cancel = e.Cancel
        End Sub

        Public Sub NavigateError(pDisp As Object, ByRef URL As Object, ByRef frame As Object, ByRef statusCode As Object, ByRef cancel As Boolean) Implements DWebBrowserEvents2.NavigateError
            ' URL and frame go through CStr and the status through CInt, so a status that cannot
            ' convert throws inside the COM callback; the incoming cancel seeds the args and the
            ' handler's choice is copied back.
            Dim e As New WebBrowserNavigateErrorEventArgs(CStr(URL), CStr(frame), CInt(statusCode), cancel)
            parent.OnNavigateError(e)
            cancel = e.Cancel
        End Sub
    End Class

    Public Delegate Sub WebBrowserNavigateErrorEventHandler(sender As Object, e As WebBrowserNavigateErrorEventArgs)
    Public Delegate Sub WebBrowserNewWindow2EventHandler(sender As Object, e As WebBrowserNewWindow2EventArgs)

    'User has a chance to cancel the event
    Public Event NewWindow2 As WebBrowserNewWindow2EventHandler
    Public Event NavigateError As WebBrowserNavigateErrorEventHandler

    ''' <summary>
    ''' The sink calls this instead of raising the event, because an event can only be raised from
    ''' its declaring class; being Overridable, a subclass can act before subscribers.
    ''' </summary>
    Protected Overridable Sub OnNewWindow2(e As WebBrowserNewWindow2EventArgs)
        RaiseEvent NewWindow2(Me, e)
    End Sub

#End Region


#Region "Events"
    Public Delegate Sub DestroyWindowEventHandler()
    Public Event DestroyWindow As DestroyWindowEventHandler

    Public Sub Destroy()
        RaiseEvent DestroyWindow()
    End Sub

    ''' <summary>
    ''' Raises the NavigateError event.
    ''' </summary>
    Protected Overridable Sub OnNavigateError(e As WebBrowserNavigateErrorEventArgs)
        RaiseEvent NavigateError(Me, e)
    End Sub

    Public Delegate Sub LoadCompletedEventHandler()

    ''' <summary>
    ''' The DocumentCompleted event occurs at least once each time a new page loads.
    ''' </summary>
    Public Event LoadCompleted As LoadCompletedEventHandler

    ''' <summary>
    ''' Forwards every DocumentCompleted without its arguments, so subscribers cannot tell which URL
    ''' or frame finished.
    ''' </summary>
    Private Sub exBrowser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles Me.DocumentCompleted
        RaiseEvent LoadCompleted()
    End Sub
#End Region

#Region "For Showing Find Dialog"
    Public Sub ShowFindDialog()
        Dim objOleCmdTarget As IOleCommandTarget
        Dim objNull As Object = Nothing
        Dim nCmdID As Object = Nothing

        'Set a reference to IOleCmdTarget interface 
        'and invoke IOleCmdTarget.Exec method
        Try
            ' Needs a loaded document: if Document is Nothing or its DOM object lacks the
            ' interface, the failure goes to the Catch.
            objOleCmdTarget = CType(Me.Document.DomDocument, IOleCommandTarget)
            ' Runs the Find command in the cmdGUID group with execution option 0 and no input or
            ' output.
            objOleCmdTarget.Exec(cmdGUID, CUInt(oCommands.Find), 0UI, objNull, objNull)
        Catch ex As Exception
            ' The rethrown exception keeps the original message and the original's InnerException,
            ' not the caught exception itself, so callers lose its type and stack trace.
            Throw New System.Exception(ex.Message.ToString, ex.InnerException)
        Finally
            objOleCmdTarget = Nothing
        End Try
    End Sub
#End Region

#Region "Below is all the plumbing to make events work"

    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("b722bccb-4e68-101b-a2bc-00aa00404770")> _
    Public Interface IOleCommandTarget
        ''' <summary>
        ''' Members must stay in this order, because an interface declared InterfaceIsIUnknown is
        ''' called by vtable slot, not by name.
        ''' </summary>
        Sub QueryStatus(ByRef pguidCmdGroup As Guid, ByVal cCmds As UInt32, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal prgCmds As OLECMD, ByRef pCmdText As OLECMDTEXT)
        Sub Exec(ByRef pguidCmdGroup As Guid, ByVal nCmdId As UInt32, ByVal nCmdExecOpt As UInt32, ByRef pvaIn As Object, ByRef pvaOut As Object)
    End Interface

    ''' <summary>
    ''' Defines standard commands for ActiveX controls used to 
    ''' access 'InternetExplorer.Automation object 
    ''' </summary>
    Public Enum oCommands As Long
        Options = &H0
        Find = &H1
        ViewSource = &H2
        ID_FILE_SAVEAS = &H8003
        ID_FILE_PAGESETUP = &H8004
        ID_FILE_IMPORTEXPORT = &H8006
        ID_FILE_PRINTPREVIEW = &H8008
        ID_FILE_NEWIE = &H800B
        ID_FILE_NEWMAIL = &H800C
        PID_FILE_NEWINTERNETCALL = &H800D
        ID_FILE_ADDTRUST = &H800E
        ID_FILE_ADDLOCAL = &H800F
        DLCTL_BGSOUNDS = &H40L
        DLCTL_DLIMAGES = &H10L
        DLCTL_DOWNLOADONLY = &H800L
        DLCTL_FORCEOFFLINE = &H10000000L
        ''' <summary>
        ''' Turns off behaviors in the download control settings.
        ''' </summary>
        DLCTL_NO_BEHAVIORS = &H8000L
        DLCTL_NO_CLIENTPULL = &H20000000L
        DLCTL_NO_DLACTIVEXCTLS = &H400L
        DLCTL_NO_FRAMEDOWNLOAD = &H1000L
        DLCTL_NO_JAVA = &H100L
        DLCTL_NO_METACHARSET = &H10000L
        DLCTL_NO_RUNACTIVEXCTLS = &H200L
        DLCTL_NO_SCRIPTS = &H80L
        DLCTL_OFFLINEIFNOTCONNECTED = &H80000000
        DLCTL_PRAGMA_NO_CACHE = &H4000L
        DLCTL_RESYNCHRONIZE = &H2000L
        DLCTL_SILENT = &H40000000L
        DLCTL_URL_ENCODING_DISABLE_UTF8 = &H20000L
        DLCTL_URL_ENCODING_ENABLE_UTF8 = &H40000L
        DLCTL_VIDEOS = &H20L
    End Enum

    ''' <summary>
    ''' Encapsulates status sent by object's browser.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure OLECMD
        Public cmdID As Long
        Public cmdf As UInt64
    End Structure
    ''' <summary>
    ''' Encapsulates information about the command.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure OLECMDTEXT
        Public cmdtextf As UInt32
        Public cwActual As UInt32
        Public cwBuf As UInt32
        Public rgwz As Char
    End Structure

#End Region


    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Protected Overrides Sub CreateSink()

        'We MUST still call the base class implementation...
        MyBase.CreateSink()

        'Setup the connection to listen for events from the ActiveX control
        helper = New WebBrowser2EventHelper(Me)
        ' After the base call, the helper is attached to the ActiveX instance's DWebBrowserEvents2
        ' connection point; the cookie is kept so DetachSink can undo this link.
        cookie = New AxHost.ConnectionPointCookie(Me.ActiveXInstance, helper, GetType(DWebBrowserEvents2))
    End Sub

    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Protected Overrides Sub DetachSink()

        'Disconenct the connection point
        If Not (cookie Is Nothing) Then
            cookie.Disconnect()
            cookie = Nothing
        End If

        'We MUST still call the base class implementation...
        MyBase.DetachSink()
    End Sub

    <DispId(200), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Application() As Object
        Get
            ' Both properties throw InvalidActiveXStateException when the ActiveX control does not
            ' exist yet, then access the property by name on the late-bound instance.
            If IsNothing(Me.ActiveXInstance) Then Throw New AxHost.InvalidActiveXStateException("Application", AxHost.ActiveXInvokeKind.PropertyGet)
            Return CallByName(Me.ActiveXInstance, "Application", CallType.Get)
        End Get
    End Property

    <DispId(552), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RegisterAsBrowser() As Boolean
        Get
            If IsNothing(Me.ActiveXInstance) Then Throw New AxHost.InvalidActiveXStateException("RegisterAsBrowser", AxHost.ActiveXInvokeKind.PropertyGet)
            Dim temp As Boolean = False
            ' The returned value is turned to text and parsed, so anything whose text is not True
            ' or False reads as False instead of throwing.
            If Boolean.TryParse(CallByName(Me.ActiveXInstance, "RegisterAsBrowser", CallType.Get).ToString, temp) = False Then
                temp = False
            End If

            Return temp

        End Get
        Set(ByVal value As Boolean)
            If IsNothing(Me.ActiveXInstance) Then Throw New AxHost.InvalidActiveXStateException("RegisterAsBrowser", AxHost.ActiveXInvokeKind.PropertySet)
            CallByName(Me.ActiveXInstance, "RegisterAsBrowser", CallType.Let, value)

        End Set
    End Property

    ''' <summary>
    ''' Of these codes only WM_PARENTNOTIFY is used by name; the WndProc cases use the decimal
    ''' values of SC_CLOSE (61536), SC_MAXIMIZE (61488), SC_RESTORE (61728) and WM_DESTROY (2).
    ''' </summary>
    Private Const WM_CLOSE = 16

    Private Const WM_QUERYENDSESSION = 17

    Private Const SC_CLOSE = &HF060

    Private Const WM_SYSCOMMAND = &H112

    Private Const WM_KEYDOWN = &H100

    Private Const WM_DESTROY = 2

    Private Const SC_MAXIMIZE = &HF030

    Private Const SC_MINIMIZE = &HF020

    Private Const SC_RESTORE = &HF120
    Private Const WM_PARENTNOTIFY = &H210

    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_PARENTNOTIFY
                ' The whole WParam is compared as an Int32 held in _lparam; a value of 2 raises
                ' DestroyWindow through Destroy, while the other three cases only show a modal
                ' message box.
                Dim param As IntPtr = m.WParam
                Dim _lparam As Integer = param.ToInt32
                Select Case _lparam
                    Case 61536
                        MsgBox("Closing")
                    Case 61488
                        MsgBox("Maximize")
                    Case 61728
                        MsgBox("Restore")
                    Case 2
                        Me.Destroy()
                End Select
        End Select

        ' Every message, matched or not, still goes to the base WndProc afterwards, so none is
        ' swallowed.
        MyBase.WndProc(m)
    End Sub



End Class

''' <summary>
''' Cancel comes from CancelEventArgs and starts False; ppDisp is settable so a handler can hand
''' back a different window object, which the sink's NewWindow2 returns to the browser.
''' </summary>
Public Class WebBrowserNewWindow2EventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private ppDispValue As Object

    Public Sub New(ByVal ppDisp As Object)
        ppDispValue = ppDisp
    End Sub

    Public Property ppDisp() As Object
        Get
            Return ppDispValue
        End Get
        Set(ByVal value As Object)
            ppDispValue = value
        End Set
    End Property
End Class
