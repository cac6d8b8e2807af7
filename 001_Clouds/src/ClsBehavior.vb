Imports System.Windows
Imports System.Windows.Controls
Public Class ClsBehavior
    ''' <summary>
    ''' Browser control passed to the constructor; the HideNavigationBar setter uses it, so it must
    ''' not be Nothing.
    ''' </summary>
    Dim Brw As CtrlInternet
    Property SecuredConnection As Boolean
    Property Blockpopup As Boolean
    ''' <summary>
    ''' Defaults to True; every other flag here starts False.
    ''' </summary>
    Property PopupInNewTab As Boolean = True
    Property AutoLoad As Boolean
    Property OpenLinksNewScreen As Boolean
    Property NeverCloseAuto As Boolean
    Private _HideNavigationBar As Boolean
    Property HideNavigationBar As Boolean
        Set(value As Boolean)
            If value = True Then
                Brw.PnlNavigation.Visibility = Visibility.Hidden
                ' Only the last assignment takes effect, so the bar ends Collapsed and frees its
                ' layout space.
                Brw.PnlNavigation.Visibility = Visibility.Collapsed
            Else
                Brw.PnlNavigation.Visibility = Visibility.Visible
            End If
            _HideNavigationBar = value
        End Set
        Get
            Return _HideNavigationBar
        End Get
    End Property
    ''' <summary>
    ''' With no As clause this property is typed Object.
    ''' </summary>
    Property ConfirmationBeforeClose

    Public Sub New(ByVal internet As CtrlInternet)
        Brw = internet
    End Sub
End Class
