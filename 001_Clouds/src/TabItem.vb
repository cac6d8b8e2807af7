' Holds the controls and state for one application tab: a WPF TabItem header, a browser, history,
' multiple-search and edit controls, and an optional news page or tab overview. The constructor
' gives one GUID to the header's Tag and to the browser, multiple-search and history controls, so
' they share one identifier. ControlType, which defaults to WebBrowser, picks the extra cleanup
' that close performs.
Imports TextBlockT
Imports System.Web.HttpUtility
Imports NorviTia

Public Class TabItem
    Public Wt As UserControls.Waiting
    Public OverviewTabs As OverviewTabs

    Property SearchPageRedirect As Boolean
    Property MultipleSearchRedirect As Boolean

    Public Property UniqueIdentifier()
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value)
            _UniqueIdentifier = value
        End Set
    End Property

    Private _UniqueIdentifier As String

    ''' <summary>
    ''' Property initializers run before this body, so Browser, MultipeSearch, History and TB
    ''' already exist when the GUID is assigned.
    ''' </summary>
    Sub New()
        Dim str As String = System.Guid.NewGuid().ToString()
        TB.Tag = str
        UniqueIdentifier = str
        Browser.UniqueIdentifier = str
        MultipeSearch.UniqueIdentifier = str
        History.UniqueIdentifier = str
    End Sub
    Property EditIcon As String

    Property EditType As EnmEditType

    Private _typecontrol As TypeControl = TypeControl.WebBrowser
    Property ControlType() As TypeControl
        Get
            Return _typecontrol
        End Get
        Set(ByVal value As TypeControl)
            _typecontrol = value
        End Set
    End Property

    Property FileName As String = ""
    Property Caption As String = ""

    Property NewsPage As Newscontrol2
    Property MultipeSearch As New MultipleSearchPage
    Property EditScreen As New CtrEditScreen
    Property History As New CtrlHistory
    Property TB As New System.Windows.Controls.TabItem
    Property Browser As New CtrlInternet


    ''' <summary>
    ''' Runs the type-specific step first, then disposes the browser's Brw and drops references.
    ''' Exceptions are swallowed, so a failure part-way leaves the later references still set.
    ''' </summary>
    Sub close()
        Try
            If Me.ControlType = TypeControl.EditControl Then
                Refresh.AllRefresh()
            End If
            If Me.ControlType = TypeControl.TabsOverview Then
                OverviewTabs.stoptimer()
            End If
            OverviewTabs = Nothing


            MultipeSearch = Nothing

            NewsPage = Nothing

            Browser.Brw.Dispose()
            Browser = Nothing
            History = Nothing
            Wt = Nothing

        Catch

        End Try

    End Sub
    Private _Visible As Boolean
    Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            ' Any assignment, true or false, starts navigation to the start URL when the browser
            ' has neither finished loading nor is loading.
            If Not Browser.LoadingEnd And Not Browser.IsLoading Then
                Browser.navigateToStartUrl()
            End If
            _Visible = value

        End Set
    End Property

End Class
