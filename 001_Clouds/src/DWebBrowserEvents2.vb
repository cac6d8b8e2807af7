Imports System.Runtime.InteropServices

''' <summary>
''' The part of the browser's COM event interface that WebBrowserEx listens to: a new window is
''' asked for (NewWindow2; NewWindow3 with its address) and a page could not be loaded (NavigateError).
''' </summary>
<ComImport(), Guid("34A715A0-6587-11D0-924A-0020AFC7AC4D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FHidden)>
Public Interface DWebBrowserEvents2
    <DispId(251)> Sub NewWindow2(<[In], Out, MarshalAs(UnmanagedType.IDispatch)> ByRef ppDisp As Object, <[In], Out> ByRef cancel As Boolean)
    <DispId(273)> Sub NewWindow3(<[In], MarshalAs(UnmanagedType.IDispatch)> ByVal pDisp As Object, <[In], Out> ByRef Cancel As Boolean, <[In]> ByRef Flags As Object, <[In], MarshalAs(UnmanagedType.BStr)> ByRef UrlContext As String, <[In], MarshalAs(UnmanagedType.BStr)> ByRef Url As String)
    <DispId(271)> Sub NavigateError(<[In], MarshalAs(UnmanagedType.IDispatch)> ByVal pDisp As Object, <[In]> ByRef URL As Object, <[In]> ByRef frame As Object, <[In]> ByRef statusCode As Object, <[In], Out> ByRef cancel As Boolean)
End Interface

''' <summary>
''' A page that could not be loaded: its address, frame and HTTP status; Cancel stops the error
''' page.
''' </summary>
Public Class WebBrowserNavigateErrorEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Public ReadOnly Property Url As String
    Public ReadOnly Property Frame As String
    Public ReadOnly Property StatusCode As Integer

    Public Sub New(ByVal Url As String, ByVal Frame As String, ByVal StatusCode As Integer, ByVal Cancel As Boolean)
        MyBase.New(Cancel)
        Me.Url = Url
        Me.Frame = Frame
        Me.StatusCode = StatusCode
    End Sub
End Class
