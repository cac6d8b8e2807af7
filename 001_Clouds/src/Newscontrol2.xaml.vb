Imports System.ComponentModel
Imports Crm
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging


Partial Public Class Newscontrol2

    ''' <summary>
    ''' Helper that stores a fetched feed's items; FetchNewsGroup calls it on the worker thread.
    ''' </summary>
    Dim AddToTable As New RsFeedAddToTables
    Public Event CloseChilderen(ByVal ParentID As String)
    ''' <summary>
    ''' Asks the host to open a link. It carries the link, a display name, an identifier for the new
    ''' view, this control's identifier as parent, and a confirmation flag that every raise in this
    ''' class passes as False.
    ''' </summary>
    Public Event HyperlinkClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Forwards an outside link request, passing the same identifier as both the new view's id and
    ''' its parent.
    ''' </summary>
    Public Sub LinkClick(ByVal url As String, ByVal name As String, ByVal UniqueIdentifier As String)
        RaiseEvent HyperlinkClick(url, name, UniqueIdentifier, UniqueIdentifier, False)
    End Sub


    ''' <summary>
    ''' Runs on the BackgroundWorker thread started by Dothework, so the work it calls only sets
    ''' HasError and ErrorMessage and leaves the UI to RunWorkerCompleted.
    ''' </summary>
    Private Sub TestWorker_DoWork(ByVal sender As Object, _
                                  ByVal e As DoWorkEventArgs) Handles TestWorker.DoWork
        FetchNewsGroup()
    End Sub

    ''' <summary>
    ''' These two carry the worker's outcome across threads: FetchNewsGroup resets them first and
    ''' RunWorkerCompleted reads them.
    ''' </summary>
    Public Property ErrorMessage As String
    Public Property HasError As Boolean

    Private _UniqueIdentifier As String
    ''' <summary>
    ''' Typed as Object but stored in a String field, so an assigned value is converted to a string.
    ''' </summary>
    Public Property UniqueIdentifier As Object
        Get
            Return _UniqueIdentifier
        End Get
        Set(value As Object)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' Downloads the feed named by RssFeedID, stores its items, then stamps LastUpdate. A failure
    ''' at any step sets HasError and the message instead of letting an exception leave the worker.
    ''' </summary>
    Sub FetchNewsGroup()
        Try
            HasError = False
            ErrorMessage = ""

            Dim cltfeed As New ClsRssFeed

            cltfeed.Fetch(RssFeedID)
            Dim RsFeed As RsFeed = New RsFeed(cltfeed.Url)
            ' A download error returns before anything is stored, so LastUpdate keeps its old
            ' value.
            If RsFeed.HasError = True Then
                HasError = RsFeed.HasError
                ErrorMessage = RsFeed.ErrorMessage
                Exit Sub
            End If
            Dim cltfeeditem As New ClsRssFeedItem
            AddToTable.add(RsFeed, RssFeedID)
            ' LastUpdate is written only after the items were added, so it marks the last
            ' successful load.
            cltfeed.LastUpdate = DateTime.Now
            cltfeed.Update()
        Catch ex As Exception
            HasError = True
            ErrorMessage = ex.Message
        End Try


    End Sub
    ''' <summary>
    ''' Runs back on the UI thread. Clearing AutoLoadStart makes a later loadScreen show stored
    ''' items instead of downloading again.
    ''' </summary>
    Private Sub TestWorker_RunWorkerCompleted(ByVal sender As Object, _
                                              ByVal e As RunWorkerCompletedEventArgs) Handles TestWorker.RunWorkerCompleted

        AutoLoadStart = False
        If HasError = True Then
            TxtError.Text = "Error loading feed: " & ErrorMessage
            WaitingCtl.[End]()
        Else
            TxtError.Text = ""
            showscreen()
        End If

    End Sub
    Public Property AutoLoadStart As Boolean
    Public Property RssFeedRootID As Long

    ''' <summary>
    ''' Resets the loading flags and the description pane and fills the header from the stored feed
    ''' record. It then either downloads first when AutoLoadStart is set or shows what is already
    ''' stored.
    ''' </summary>
    Public Sub loadScreen()
        IsLoading = True
        LoadingEnd = False
        WbItem.DocumentText = " "
        Dim cltfeed As New ClsRssFeed
        If cltfeed.Fetch(RssFeedID) Then
            tblName.Text = cltfeed.Name
            ' An empty Website falls back to the feed URL as the button's target.
            If cltfeed.Website <> "" Then
                hpWebsite.SetTag(cltfeed.Website)
            Else
                hpWebsite.SetTag(cltfeed.Url)
            End If
            ' An icon file named by the feed ID plus ".jpg" inside options.Mapicons is preferred
            ' over the bundled default image.
            If File.Exists(options.Mapicons & cltfeed.RssFeedID.ToString & ".jpg") Then
                Dim myBitmap As BitmapImage = New BitmapImage(New Uri((options.Mapicons & cltfeed.RssFeedID.ToString & ".jpg"), UriKind.Absolute))
                ImageFeed.Source = myBitmap
            Else
                Dim myBitmap As BitmapImage = New BitmapImage(New Uri("./Resources/news.png", UriKind.Relative))
                ImageFeed.Source = myBitmap
            End If
        End If

        If AutoLoadStart = True Then
            Dothework()
        Else
            showscreen()
        End If

    End Sub
    ''' <summary>
    ''' Finds this feed's root record and binds the list to its unread or kept items, newest first.
    ''' RefreshTime set here is the starting point for the RefreshNeeded interval.
    ''' </summary>
    Public Sub showscreen()
        WaitingCtl.Start()
        Dim dv As DataView
        Dim ClsNewsGroupSelect = New ClsRssFeedRoot
        dv = ClsNewsGroupSelect.GetListRssFeedRoot(" rssfeedId = {guid {" & RssFeedID.ToString & "}}")

        ' With no matching root record, RssFeedRootID keeps its previous value.
        If dv.Count > 0 Then
            RssFeedRootID = dv(0)("RssFeedRootID")
        End If

        ' Nothing compares equal to 0 for a Long, so this block is skipped while RssFeedRootID is
        ' 0.
        If RssFeedRootID <> Nothing Then
            Dim ClsNewsGroupitemSelect = New ClsRssFeedItem
            dvw = ClsNewsGroupitemSelect.GetListRssFeedItem("RssFeedRootID =" & RssFeedRootID.ToString & " And ( [Read] = 0  or [keep] = -1) order by CVDate Desc")
            Dim BindNews As New Binding
            BindNews.Source = dvw
            LstNews.SetBinding(ListBox.ItemsSourceProperty, BindNews)
            WaitingCtl.[End]()
            Dim cltfeed As New ClsRssFeed
            cltfeed.Fetch(RssFeedID)
            TxtLastUpdate.Text = cltfeed.LastUpdate

        End If
        LoadingEnd = True
        IsLoading = False
        AutoLoadStart = False
        RefreshTime = DateTime.Now
        WaitingCtl.End()
    End Sub
    Public Property RefreshNews As Boolean
    Private _RefreshNeeded As Boolean
    ''' <summary>
    ''' Reading this has side effects: it recomputes the flag and, when a refresh is due, sets
    ''' AutoLoadStart so the next loadScreen downloads. Example: with RefreshSeconds = 300 and
    ''' RefreshTime 10:00:00, a read at 10:05:01 gives 301 &gt; 300 and returns True, while a read
    ''' at 10:05:00 returns False. A value set through the setter is overwritten by the next read.
    ''' </summary>
    Public Property RefreshNeeded As Boolean
        Set(value As Boolean)
            _RefreshNeeded = value
        End Set
        Get
            _RefreshNeeded = False
            If RefreshNews = True Then
                Dim psnow As DateTime = DateTime.Now
                ' No refresh is reported while a load is running or before the first load has
                ' finished.
                If LoadingEnd = True And IsLoading = False Then
                    If DateDiff(DateInterval.Second, RefreshTime, psnow) > RefreshSeconds Then
                        _RefreshNeeded = True
                        AutoLoadStart = True
                    End If
                End If
            End If
            Return _RefreshNeeded
        End Get
    End Property

    Public Property IsLoading As Boolean

    Public Property RefreshTime As DateTime
    Public Property Url As String

    Public Property RefreshSeconds As Integer

    Public Property LoadingEnd As Boolean

    Public Property RssFeedID As New Guid

    ''' <summary>
    ''' A manual refresh always downloads before showing the list.
    ''' </summary>
    Private Sub hpRefresh_Click(sender As Object, e As RoutedEventArgs) Handles hpRefresh.Click
        AutoLoadStart = True
        loadScreen()
    End Sub
    Public Sub HpGoCllick(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim hp As Hyperlink = sender
        Gotoitem(hp.Tag)

    End Sub

    ''' <summary>
    ''' Marks the item read in storage before asking the host to open its link under a newly
    ''' generated identifier, with this control as parent.
    ''' </summary>
    Public Sub Gotoitem(ByVal id As Long)
        Dim cltitem As New ClsRssFeedItem
        If cltitem.Fetch(id) Then

            cltitem.Read = True
            cltitem.Update()
            RaiseEvent HyperlinkClick(cltitem.link, Me.Name, Guid.NewGuid().ToString(), UniqueIdentifier, False)
        End If
    End Sub
    ''' <summary>
    ''' The checkbox Tag holds the item's ID, and its checked state is written straight to the
    ''' stored item.
    ''' </summary>
    Public Sub ChkKeepClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim chkbox As CheckBox = sender
        Dim cltitem As New ClsRssFeedItem
        If cltitem.Fetch(chkbox.Tag) Then
            cltitem.keep = chkbox.IsChecked
            cltitem.Update()
        End If
    End Sub
    Public Sub ChkReadClick(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim chkbox As CheckBox = sender
        Dim cltitem As New ClsRssFeedItem
        If cltitem.Fetch(chkbox.Tag) Then
            cltitem.Read = chkbox.IsChecked
            cltitem.Update()
        End If
    End Sub
    ''' <summary>
    ''' The button's Tag is the website or URL set in loadScreen.
    ''' </summary>
    Private Sub hpWebsite_Click(sender As Object, e As RoutedEventArgs) Handles hpWebsite.Click
        Dim bn As Button = sender
        RaiseEvent HyperlinkClick(bn.Tag, "", "", UniqueIdentifier, False)
    End Sub
    Private WithEvents TestWorker As BackgroundWorker

    ''' <summary>
    ''' Deletes every stored item of this feed's root, then downloads again so the list holds only
    ''' what the feed currently offers.
    ''' </summary>
    Private Sub hpOrginial_Click(sender As Object, e As RoutedEventArgs) Handles hpOrginial.Click
        ClsGlobal.QueryNoView("Delete From RssFeedItem where  RssFeedRootID = " & RssFeedRootID.ToString)
        AutoLoadStart = True
        loadScreen()
    End Sub
    ''' <summary>
    ''' IsLoading is set before the worker starts, which keeps RefreshNeeded from reporting a
    ''' refresh while it runs.
    ''' </summary>
    Sub Dothework()
        WaitingCtl.Start()
        IsLoading = True
        LoadingEnd = False
        TestWorker = New BackgroundWorker()
        TestWorker.WorkerReportsProgress = True
        TestWorker.WorkerSupportsCancellation = True
        TestWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Rows currently bound to LstNews; each successful showscreen replaces them.
    ''' </summary>
    Dim dvw As DataView
    ''' <summary>
    ''' A double-click opens the selected item's link through Gotoitem.
    ''' </summary>
    Private Sub LstNews_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstNews.MouseDoubleClick
        Dim dr As DataRowView = LstNews.SelectedItem
        If dr IsNot Nothing Then
            Gotoitem(dr("RssFeedItemID"))
        End If
    End Sub


    ''' <summary>
    ''' Marks the selected row read in the bound row and in storage, but not while IsLoading, so
    ''' rebinding during a load leaves items unread. It then shows the description in the hosted
    ''' browser.
    ''' </summary>
    Private Sub LstNews_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstNews.SelectionChanged
        Dim dr As DataRowView = LstNews.SelectedItem
        If dr Is Nothing Then Exit Sub
        If IsLoading = False Then
            dr("Read") = True
            Dim cltitem As New ClsRssFeedItem
            If cltitem.Fetch(dr("RssFeedItemID")) Then
                cltitem.Read = True
                cltitem.Update()
            End If
        End If

        ' Rows without a description leave the browser pane as it was.
        If IsDBNull(dr("description")) Then Exit Sub
        ' InStr is 1-based, so this branch is taken when the first "<" is the third character, and
        ' the pane is then hidden.
        If InStr(1, dr("description"), "<") = 3 Then
            WindowsFormsHost1.Visibility = Visibility.Collapsed
            WindowsFormsHost1.Visibility = Visibility.Hidden
            Exit Sub
        Else
            WbItem.DocumentText = dr("description")
            WindowsFormsHost1.Visibility = Visibility.Visible
        End If

    End Sub

    ''' <summary>
    ''' Asks the host to close the views that were opened with this control as their parent.
    ''' </summary>
    Private Sub hpClearChilder_Click(sender As Object, e As RoutedEventArgs) Handles hpClearChilder.Click
        RaiseEvent CloseChilderen(UniqueIdentifier)
    End Sub

    ''' <summary>
    ''' -1 is the stored True value. The reload downloads only if AutoLoadStart is already set.
    ''' </summary>
    Private Sub hpEveryRead_Click(sender As Object, e As RoutedEventArgs) Handles hpEveryRead.Click
        ClsGlobal.QueryNoView("Update RssFeedItem set [Read] = -1 where  RssFeedRootID = " & RssFeedRootID.ToString)
        loadScreen()
    End Sub
End Class
