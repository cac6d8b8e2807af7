' A browser tab control that wraps a hosted web browser (Brw). It adds address completion,
' forbidden-site and forbidden-word filtering, routing of links and popups to other tabs, browsing
' history, saved logons and a "web cloud" panel filled from a downloaded XML file. Navigation
' starts in NaviageTo, passes through the Brw_Navigating1 checks, and ends in Brw_LoadCompleted
' and EndLoading. The LoadingStart, LoadingEnd and IsLoading flags and the ObjSecure off/restore
' pair are shared along that path. The control acts on the rest of the program only by raising
' events keyed by UniqueIdentifier. Cloud downloads go through ftpDownload, whose replies arrive
' in FileDownloaded and cloudpresent.
Imports NorviTia
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports CommonLib

Public Class CtrlInternet
        ''' <summary>
        ''' Raised by the refresh button with this tab's UniqueIdentifier; the handler here does
        ''' nothing else.
        ''' </summary>
        Event ClossTab(ByVal UniqueIdentifier As String)
        Event ClossAllTabsExceptThis(ByVal UniqueIdentifier As String)
        Event NewTab(ByVal UniqueIdentifier As String)
        Event FullScreenClick(ByVal UniqueIdentifier As String)
        Event Navigating()
        ''' <summary>
        ''' Raised with EforbiddenType.Site from the Navigating handler, with the blocked address as
        ''' ForbiddenJob. Raised with EforbiddenType.Word from Brw_LoadCompleted, with the matched
        ''' list entry as ForbiddenJob.
        ''' </summary>
        Event Forbidden(ByVal UniqueIdentifier As String, ByVal ForbiddenJob As String, ByVal ForbiddenType As EforbiddenType)
        ''' <summary>
        ''' Raised by the clear-children button, and only when that button's opacity marks it
        ''' enabled, that is when ChildExist is True.
        ''' </summary>
        Event CloseChilderen(ByVal ParentID As String)

    Private _UrlStart As String = ""
    ''' <summary>
    ''' Reference address of the tab. The home button navigates to it, BrotherLinks compares new
    ''' links against its domain, BuildPage only parses pages whose Url starts with it, and
    ''' isForbiddenWebsite skips all checks when it equals options.PageNotAllowed.
    ''' </summary>
    Public Property UrlStart() As String
        Get
            Return _UrlStart
        End Get
        Set(ByVal value As String)
            _UrlStart = value
        End Set
    End Property
    Private _Url As String
    ''' <summary>
    ''' Last address this control navigated to or saw loaded. NaviageTo stores the completed address
    ''' in _Url, and EndLoading overwrites it with the browser's actual Url.
    ''' </summary>
    Public Property Url() As String
        Get
            Return _Url
        End Get
        Set(ByVal value As String)
            _Url = value
        End Set
    End Property


    Private _IsVisibleScreen As Boolean
    Public Property IsVisibleScreen() As Boolean
        Get
            Return _IsVisibleScreen
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleScreen = value
        End Set
    End Property
    Private _UniqueIdentifier As String
    ''' <summary>
    ''' Key sent with every event, so the host can tell which tab raised it.
    ''' </summary>
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    Private _ParentID As String = ""
    ''' <summary>
    ''' Typed As Object but backed by a String. An empty value means the tab has no parent, which
    ''' dims the previous and close-and-back buttons in StatusButtons.
    ''' </summary>
    Public Property ParentID() As Object
        Get
            Return _ParentID
        End Get
        Set(ByVal value As Object)
            _ParentID = value
        End Set
    End Property
    ''' <summary>
    ''' Switched off by NaviageTo before each navigation when Behavior.SecuredConnection is set.
    ''' Every path that ends or drops a load calls SetToOriginal.
    ''' </summary>
    Private ObjSecure As New Secure
    Private _IsLoading As Boolean
    ''' <summary>
    ''' Reading this property can finish a load. If polling finds the page source complete (IsBusy
    ''' False) while LoadingEnd is still False, EndLoading runs from inside the getter. Before
    ''' NaviageTo sets LoadingStart, and after LoadingEnd is True, it reads False.
    ''' </summary>
    Public Property IsLoading() As Boolean
        Get
            If LoadingStart Then
                If LoadingEnd Then
                    _IsLoading = False
                Else
                    _IsLoading = IsBusy()
                    If Not _IsLoading Then EndLoading()

                End If
            Else
                _IsLoading = False
            End If
            Return _IsLoading
        End Get
        Set(ByVal value As Boolean)
            _IsLoading = value
        End Set
    End Property
    Public ContactPage As Boolean
    ''' <summary>
    ''' Shows the web cloud stored for a contact. ClsWebCloud is built from the contact ID. If it
    ''' holds no entries, the contact's cloud website address is downloaded and FileDownloaded later
    ''' fills the panel. Otherwise the stored cloud is shown at once in the tree, block or
    ''' alphabetical view chosen by objWebCloud.View.
    ''' </summary>
    Public Sub ShowContactID(ByVal contactID As Guid)
        ContactPage = True
        objWebCloud = New Crm.ClsWebCloud(contactID)
        ContactIDLoaded = contactID.ToString
        If objWebCloud.DvwWebCloud.Count = 0 Then
            'make cloud website
            CtrlWebCloud.VisibleHPAddtoContacts(Visibility.Visible)
            ' Only the add-to-contacts link stays visible while the download is pending.
            CtrlWebCloud.VisibleHPLoadOnline(Visibility.Collapsed)
            CtrlWebCloud.VisibleHPMakeCloudWebsit(Visibility.Collapsed)
            PanelWebCloudVisible()
            CtrlWebCloud.Loading()
            ' Kept so FileDownloaded can stamp the address onto the parsed cloud object.
            UrlCloud = objWebCloud.UrlCloudWebSite
            ftpDownload.GetCloudWebsite(objWebCloud.UrlCloudWebSite, False)

        Else
            CtrlWebCloud.VisibleHPAddtoContacts(Visibility.Collapsed)
            ' The load-online link appears only when the stored cloud records an online address.
            If objWebCloud.UrlCloudWebSite <> "" Then
                CtrlWebCloud.VisibleHPLoadOnline(Visibility.Visible)
            Else
                CtrlWebCloud.VisibleHPLoadOnline(Visibility.Collapsed)
            End If
            CtrlWebCloud.VisibleHPMakeCloudWebsit(Visibility.Visible)
            CtrlWebCloud.webcloud = objWebCloud
            CtrlWebCloud.SetTitle(objWebCloud.Title, objWebCloud.Description)
            ' View names compare case-insensitively against Words; any other value, including an
            ' empty one, falls back to the alphabetical list.
            If objWebCloud.View.ToUpper = Words.Tree.ToUpper Then
                CtrlWebCloud.loadTreeview()
            ElseIf objWebCloud.View.ToUpper = Words.Block.ToUpper Then
                CtrlWebCloud.loadBlocks()
            Else
                CtrlWebCloud.loadAlfabet()
            End If
            PanelWebCloudVisible()

            ' Same end state FileDownloaded sets after a successful parse, so a later EndLoading
            ' may close the waiting indicator again.
            XmlWebCloud = ""
            webCloudLoading = False
            WaitingCtl.End()
        End If
    End Sub
    ''' <summary>
    ''' Opacity 1 is the "enabled" state. Every click handler that checks its button returns early
    ''' unless Opacity is exactly 1, so these assignments are what enable and disable the buttons.
    ''' </summary>
    Public Sub StatusButtons()

        ' Previous is enabled either for browser history or, when there is none, to step back to
        ' the parent tab.
        If Brw.CanGoBack Or ParentID <> "" Then
            BtnNavPrevious.Opacity = 1
        Else
            BtnNavPrevious.Opacity = 0.5
        End If

        If ParentID <> "" Then
            BtnCloseAndBack.Opacity = 1
        Else
            BtnCloseAndBack.Opacity = 0.5
        End If

        If ChildExist Then
            BtnClearChildeen.Opacity = 1
        Else
            BtnClearChildeen.Opacity = 0.5
        End If

        If Brw.CanGoForward Then
            BtnNavNext.Opacity = 1
        Else
            BtnNavNext.Opacity = 0.5
        End If
        ' For folder views Print and Search are dimmed, which their click handlers read as
        ' disabled.
        If TypePage = ETypeBrowser.Folders Then
            BtnPrint.Opacity = 0.5
            BtnSearch.Opacity = 0.5
        End If
    End Sub
    ''' <summary>
    ''' Returns False once the HTML text contains "/HTML", taken as the closing tag being present.
    ''' It returns True while it does not, including when GetPageSource gives an empty string or
    ''' Nothing.
    ''' </summary>
    Private Function IsBusy() As Boolean

        ' The True assignment is overwritten on the next line, so a match yields False.
        If InStr(GetPageSource, "/HTML") > 0 Then

            IsBusy = True 'is so far loaded but not ready

            IsBusy = False

        Else
            IsBusy = True 'is still loading
        End If

    End Function

    Private _LoadingEnd As Boolean
    ''' <summary>
    ''' Set True when a load has finished or was stopped. Together with LoadingStart it controls
    ''' whether the IsLoading getter polls.
    ''' </summary>
    Public Property LoadingEnd() As Boolean
        Get
            Return _LoadingEnd
        End Get
        Set(ByVal value As Boolean)
            _LoadingEnd = value
        End Set
    End Property
    Private _LoadingStart As Boolean
    Public Property LoadingStart() As Boolean
        Get
            Return _LoadingStart
        End Get
        Set(ByVal value As Boolean)
            _LoadingStart = value
        End Set
    End Property
    Private _RegularClose As Boolean = False
    ''' <summary>
    ''' Set by the close-and-back button just before it raises CloseAndGoToParent, so DestroyWindow
    ''' does not raise that event a second time.
    ''' </summary>
    Public Property RegularClose() As Boolean
        Get
            Return _RegularClose
        End Get
        Set(ByVal value As Boolean)
            _RegularClose = value
        End Set
    End Property
    ''' <summary>
    ''' Any browser window destruction not started by the close-and-back button asks the host to
    ''' close this tab and return to its parent.
    ''' </summary>
    Public Sub DestroyWindow() Handles Brw.DestroyWindow


        If Not RegularClose Then
            'destroywindow caused by media player or other closures that is not a 'go back to parent click.

            RaiseEvent CloseAndGoToParent(UniqueIdentifier, ParentID)
        End If
    End Sub

    ''' <summary>
    ''' Returns the OuterHtml of the first HTML element. It returns "" when there is no document and
    ''' Nothing when the document has no HTML element. It also returns Nothing when reading throws,
    ''' because the Catch falls through to the end of the function. Callers that need a string wrap
    ''' it with If(…, "").
    ''' </summary>
    Public Function GetPageSource() As String
        Dim omh As System.Windows.Forms.HtmlDocument
        Try
            omh = Me.Brw.Document
            If Not omh Is Nothing Then
                Dim htmlElemCollection As System.Windows.Forms.HtmlElementCollection = omh.GetElementsByTagName("HTML")
                If htmlElemCollection Is Nothing OrElse htmlElemCollection.Count = 0 Then Return Nothing
                Dim htmlElem As System.Windows.Forms.HtmlElement = htmlElemCollection(0)
                Return htmlElem.OuterHtml
            Else
                Return ""

            End If
        Catch ex As Exception
            'errors

        End Try

    End Function
    Private _RedirectException As String = ""
    Public Property RedirectException() As String
        Get
            Return _RedirectException
        End Get
        Set(ByVal value As String)
            _RedirectException = value
        End Set
    End Property
    ''' <summary>
    ''' Used by the home button to return to UrlStart through the same completion and loading path
    ''' as typed addresses.
    ''' </summary>
    Public Sub navigateToStartUrl()
        NaviageTo(UrlStart)
    End Sub
    ''' <summary>
    ''' Address of the cloud XML most recently requested. FileDownloaded copies it into
    ''' objWebCloud.UrlCloudWebSite.
    ''' </summary>
    Dim UrlCloud As String
    ''' <summary>
    ''' True while a cloud download started from NaviageTo is pending. EndLoading leaves the waiting
    ''' indicator running while it is set, and FileDownloaded clears it.
    ''' </summary>
    Public webCloudLoading As Boolean = False
    ''' <summary>
    ''' Central navigation entry. It first diverts cloud XML addresses to the cloud panel, then
    ''' completes bare host names, sets the loading flags and starts the browser. Any exception
    ''' while building the Uri or navigating lands in the Catch, which undoes the loading state.
    ''' </summary>
    Private Sub NaviageTo(ByVal Url As String)


        ' Position of the last "/", 1-based, or 0 when there is none. In that case UrlFile stays
        ' "".
        Dim I As Integer = InStrRev(Url, "/")
        Dim UrlFile As String = ""
        If I Then
            UrlFile = Mid(Url, I + 1)
        End If

        ' Cloud file: the XML is fetched through ftpDownload for the panel, while the browser is
        ' sent to the folder that holds the file.
        If Url.ToUpper.EndsWith(".XML") And UrlFile.ToUpper.StartsWith(Words.PrefixWebCloud.ToUpper) Then
            UrlCloud = Url
            webCloudLoading = True
            PanelWebCloudVisible()
            CtrlWebCloud.Loading()
            CtrlWebCloud.VisibleHPAddtoContacts(Visibility.Visible)
            CtrlWebCloud.VisibleHPMakeCloudWebsit(Visibility.Collapsed)
            CtrlWebCloud.VisibleHPLoadOnline(Visibility.Collapsed)
            ftpDownload.GetCloudWebsite(UrlCloud, False)
            Url = Left(Url, I - 1)
            If Url.ToUpper.StartsWith("HTTP://WWW.WEBPORTAL.EXAMPLE") Then
                ' For the portal host, the browser goes to the portal's fixed page whenever the
                ' file name differs from the prefix followed by DEFAULT.XML.
                If UrlFile.ToUpper <> Words.PrefixWebCloud.ToUpper + "DEFAULT.XML" Then
                    Url = "HTTP://WWW.WEBPORTAL.EXAMPLE/cwdefault.html"
                End If
            End If
        End If

        ' LoadingStart is set before navigating so the IsLoading getter starts polling; LoadingEnd
        ' is cleared for the new load.
        LoadingStart = True
        LoadingEnd = False
        IsLoading = True
        Try
            If Url.ToUpper.StartsWith("FILE:///") Then
                TypePage = ETypeBrowser.Folders
                Title = Url
            End If

            ' Orange-red status marks a load in progress; EndLoading turns it light green and the
            ' Catch turns it red.
            BrwStatus.Background = Brushes.OrangeRed
            WaitingCtl.Start()
            If Url <> "about:blank" Then
                If TypePage <> ETypeBrowser.Folders Then
                    If Not Url.ToUpper.StartsWith("HTTP") Then
                        ' Drive paths such as "C:\…" (second character ":") and paths starting
                        ' with "\" are left untouched.
                        If Mid(Url, 2, 1) <> ":" And Left(Url, 1) <> "\" Then
                            If Url.ToUpper.StartsWith("WWW.") Then
                                Url = "HTTP://" & Url
                            End If
                            If Not Url.ToUpper.StartsWith("HTTP://WWW.") Then
                                Url = "HTTP://WWW." & Url
                            Else
                                If Not Url.ToUpper.StartsWith("HTTP://") Then
                                    Url = "HTTP://" & Url
                                End If
                            End If
                        End If

                    End If
                End If
            End If
            Dim s As String
            s = ""
            ' RelativeOrAbsolute lets the constructor accept any text. An address that still
            ' cannot be navigated shows up as an exception, which the Catch reports with the
            ' absolute-address message.
            Dim uri As New Uri(Url, UriKind.RelativeOrAbsolute)
            ' Written to the field directly, so the Url property setter is not involved.
            _Url = Url
            ' Secure mode is switched off for the load and restored in EndLoading, or where the
            ' load is dropped, so the calls must stay paired.
            If Behavior.SecuredConnection Then
                ObjSecure.SetOff()
            End If
            Brw.Navigate(uri)
        Catch
            BrwStatus.Background = Brushes.Red
            WaitingCtl.End()
            IsLoading = False
            LoadingEnd = True
            If Behavior.SecuredConnection Then ObjSecure.SetToOriginal()
            MessageBox.Show("The Address URI must be absolute eg 'http://www.microsoft.com'" & Url)
        End Try
    End Sub
    ''' <summary>
    ''' Goes back in browser history. With no history left it asks the host, through
    ''' RedirectNavigating with an empty URL and ParentID in the identifier argument, to return to
    ''' the parent tab, passing the close-confirmation setting along.
    ''' </summary>
    Private Sub BtnNavPrevious_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNavPrevious.Click
        'go one back or close if this is the last known page of a child
        If Not BtnNavPrevious.Opacity = 1 Then Exit Sub
        If Brw.CanGoBack Then
            Brw.GoBack()
        Else
            If ParentID <> "" Then
                RaiseEvent RedirectNavigating("", "", ParentID, "", Me.Behavior.ConfirmationBeforeClose)
                Exit Sub
            End If
        End If
    End Sub
    Private Sub BtnNavNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNavNext.Click
        If Not BtnNavNext.Opacity = 1 Then Exit Sub
        If Brw.CanGoForward Then
            Brw.GoForward()
        End If
    End Sub

    ''' <summary>
    ''' Has no body and returns the default False.
    ''' </summary>
    Private Function WindowsInterop_SecurityAlertDialogWillBeShown(ByVal blnIsSSLDialog As Boolean) As Boolean

    End Function
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' The logon panel starts collapsed to zero height; HPHide restores that state.
        PnlLogon.Height = 0
        ' Add any initialization after the InitializeComponent() call.
        Brw.ScriptErrorsSuppressed = True
    End Sub
    ''' <summary>
    ''' Expects txt already upper-cased, since each list entry is upper-cased before InStr. It
    ''' returns True at the first entry found and puts that entry, in its original case, into word.
    ''' Example: entry "abc" and page text containing "ABC" give True with word = "abc". With
    ''' NoChechForbodden set it reports nothing.
    ''' </summary>
    Private Function HasForbiddenWords(ByVal txt As String, ByRef word As String) As Boolean
        If NoChechForbodden Then Return False
        For I As Integer = 0 To user.ForBiddenWords.Count - 1
            If InStr(1, txt, user.ForBiddenWords.Item(I).ToUpper) Then
                word = user.ForBiddenWords.Item(I)
                Return True
            End If

        Next
        Return False
    End Function
    Private Sub Brw_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Brw.HandleCreated

    End Sub
    ''' <summary>
    ''' Runs when the browser reports the page complete. If any forbidden word is found, the load is
    ''' stopped here, security is restored and Forbidden is raised, and EndLoading is skipped
    ''' entirely: no history, status update or cloud probe for that page.
    ''' </summary>
    Private Sub Brw_LoadCompleted() Handles Brw.LoadCompleted
        Dim word As String
        If user.ForBiddenWords.Count > 0 Then
            If HasForbiddenWords(If(GetPageSource(), "").ToUpper, word) Then
                LoadingEnd = True
                IsLoading = False
                If Behavior.SecuredConnection Then ObjSecure.SetToOriginal()
                RaiseEvent Forbidden(UniqueIdentifier, word, EforbiddenType.Word)
                Exit Sub
            End If
        End If
        EndLoading()
    End Sub

    Public Event PageIsloaded(ByVal UniqueIdentifier As String, ByVal name As String)
    Public Event IconIsloaded(ByVal UniqueIdentifier As String, ByVal FileName As String)
    ''' <summary>
    ''' Finishing step for a load, reached from Brw_LoadCompleted or from the IsLoading getter. It
    ''' fills saved logon data, syncs the buttons and address box, ends the loading flags,
    ''' optionally builds the link list, restores security, records history, probes the new domain
    ''' for a cloud file and finally raises PageIsloaded.
    ''' </summary>
    Public Sub EndLoading()
        Logon.SetFocus()
        Logon.FillInLogon()
        StatusButtons()
        ' Brw.Url can be Nothing before any document exists; the address box is then left as it
        ' was.
        If Not Brw.Url Is Nothing Then
            txtUrl.Text = Brw.Url.ToString
            Url = txtUrl.Text
        End If
        ' on page 
        If TypePage = CtrlInternet.ETypeBrowser.Folders Then
            txtUrl.Text = Brw.Url.ToString
            Title = Brw.Url.ToString
            RaiseEvent PageIsloaded(UniqueIdentifier, Title)
        End If
        BrwStatus.Background = Brushes.LightGreen

        ' While a cloud XML download is pending, FileDownloaded owns the waiting indicator.
        If Not webCloudLoading Then WaitingCtl.End()
        LoadingEnd = True
        IsLoading = False
        Icon.Refresh()

        ' BuildPage itself only acts when Url starts with UrlStart.
        If behavior.AutoLoad Then BuildPage()
        If Behavior.SecuredConnection Then
            ObjSecure.SetToOriginal()
        End If
        saveHistory()
        Dim objUrl As New ClsUrl(txtUrl.Text, "")
        ' Probes each domain once in a row: lastTest holds the last domain checked, so staying on
        ' one site does not repeat the download.
        If objUrl.DomainName <> lastTest Then
            lastTest = objUrl.DomainName

            ' With CheckCloudWebsite off, only the first domain change in this control probes,
            ' because firstCheck is set True here.
            If options.CheckCloudWebsite Or Not firstCheck Then
                firstCheck = True
                ftpDownload.GetCloudWebsite(objUrl.DomainName & "/" & Words.PrefixWebCloud & "default.xml", True)
            End If
        End If
        ' Raised after any folder-mode PageIsloaded, so in folder mode the host receives the event
        ' twice, the second time with the document title.
        RaiseEvent PageIsloaded(UniqueIdentifier, Brw.DocumentTitle)

    End Sub
    ''' <summary>
    ''' Domain of the last cloud probe made by EndLoading.
    ''' </summary>
    Dim lastTest As String
    ''' <summary>
    ''' Cloud XML downloader. Full downloads answer through Respons (FileDownloaded), and probes
    ''' answer through ResponsPassive (cloudpresent).
    ''' </summary>
    WithEvents ftpDownload As New FtpFileDownload
    ''' <summary>
    ''' Colours the cloud button light green when the probe found a cloud file, white otherwise.
    ''' </summary>
    Public Sub cloudpresent(ByVal succes As Boolean) Handles ftpDownload.ResponsPassive
        If succes Then
            BtnWebCloud.Background = Brushes.LightGreen
        Else
            BtnWebCloud.Background = Brushes.White
        End If
    End Sub
    Dim _PreviousUrl As String = ""
    Dim _PreviousTitle As String = ""
    ''' <summary>
    ''' Adds one history record per change. A record is written only when the title or address
    ''' differs from the last saved pair and the title is not empty. Any exception, for example when
    ''' Brw.Url is Nothing, is swallowed and nothing is saved.
    ''' </summary>
    Public Sub saveHistory()
        Try
            If Me.Title <> _PreviousTitle Or Brw.Url.ToString <> _PreviousUrl Then
                If Me.Title <> "" Then
                    Dim ObjH As New Crm.ClsHistory
                    With ObjH

                        .Url = Brw.Url.ToString
                        ' The last-saved pair is updated before AddNew, so if AddNew throws the
                        ' same page is not retried.
                        _PreviousUrl = Brw.Url.ToString
                        _PreviousTitle = Me.Title
                        .NameUrl = Me.Title
                        .NavigateDate = Now
                        .NavigateDateBack = Today
                        .UserID = user.UserID
                        .AddNew()
                    End With
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnNavHome_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNavHome.Click
        navigateToStartUrl()

    End Sub
    ''' <summary>
    ''' Called when a page title becomes known after the load. It refreshes the icon, retries
    ''' history and reports the new title.
    ''' </summary>
    Public Sub AfterTitle()

        Icon.Refresh()
        saveHistory()
        RaiseEvent PageIsloaded(UniqueIdentifier, Brw.DocumentTitle)
    End Sub
    Private Sub BtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRefresh.Click
        ' Only raises ClossTab with this tab's UniqueIdentifier; it does not reload the page.
        RaiseEvent ClossTab(UniqueIdentifier)
        Exit Sub
    End Sub
    Private _CancelNavigation As Boolean
    ''' <summary>
    ''' One-shot flag: the Navigating handler cancels the next navigation that passes its other
    ''' checks, then resets this to False.
    ''' </summary>
    Public Property CancelNavigation() As Boolean
        Get
            Return _CancelNavigation
        End Get
        Set(ByVal value As Boolean)
            _CancelNavigation = value
        End Set
    End Property
    ''' <summary>
    ''' Asks the host to open url in another tab, or with an empty url to switch to a tab. Callers
    ''' here pass this tab's UniqueIdentifier as Parent when opening a child.
    ''' </summary>
    Public Event RedirectNavigating(ByVal url As String, ByVal name As String, ByVal uniqueidentifier As String, ByVal Parent As String, ByVal Confirmation As Boolean)
    Public Event RedirectNavigating3(ByVal e As WebBrowserNewWindow2EventArgs, ByVal name As String, ByVal uniqueidentifier As String, ByVal Parent As String, ByVal Confirmation As Boolean, ByVal Url As String)
    Private _Title As String
    ''' <summary>
    ''' Reading the title refreshes it from Brw.DocumentTitle whenever a document is loaded, so a
    ''' value set through the setter lasts only until a document exists. Errors while reading are
    ''' ignored and the cached value is returned.
    ''' </summary>
    Public Property Title() As String
        Get
            Try

                If Not Brw.Document Is Nothing Then
                    _Title = Brw.DocumentTitle
                End If

            Catch
            End Try

            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    ''' <summary>
    ''' Saves the current page into one of eight stores chosen from an options dialog. The Case
    ''' numbers below follow the order in which the options are added, so adding or reordering an
    ''' option means renumbering the Cases. Each branch opens a detail screen in add mode with
    ''' defaults from the current title, address and default group, and sets a refresh flag only
    ''' when the screen's Tag is "OK".
    ''' </summary>
    Private Sub BtnAddFovites_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddFovites.Click
        Dim LstOptions As New NorviTia.options
        Dim ObjOptionsDialog As New ClsOptionsDialog With {.Item = "Link", .IconFile = "link"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)
        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "Folder", .IconFile = "folder"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "Search Robot", .IconFile = "search"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "Multipe Search Item", .IconFile = "searchplus"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "Cloud Application", .IconFile = "clouds"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "RssFeed", .IconFile = "news"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        Dim NewUser As Boolean = True

        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "Add Link as New Contact", .IconFile = "user"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        ObjOptionsDialog = New ClsOptionsDialog With {.Item = "Add to existing contact", .IconFile = "user"}
        LstOptions.lstOptions.Add(ObjOptionsDialog)

        LstOptions.Fill()
        LstOptions.Owner = Window.GetWindow(Me)
        LstOptions.ShowDialog()
        ' -1 means the dialog was closed without a choice.
        If LstOptions.SelectIndex = -1 Then Exit Sub
        Dim ObjGroups As New Crm.ClsGroups
        ' Default group ID given to every new record created below.
        Dim GroupID As Guid = ObjGroups.GetDefaultID
        Select Case LstOptions.SelectIndex

            Case 0
                '------------------------------------------
                '-        Link                            -
                '------------------------------------------
                Dim objFavorites = New Crm.ClsFavorites
                Dim fdf As New UserControls.ScrFavoritesDetail
                fdf.Favorites = objFavorites
                Dim defaultvalues As New Hashtable
                defaultvalues("Name") = Me.Title
                defaultvalues("Url") = txtUrl.Text
                defaultvalues("GroupID") = GroupID
                fdf.DefaulValues = defaultvalues
                fdf.HideSaveAndNew = True
                fdf.StatusAddNew()
                fdf.Owner = Window.GetWindow(Me)
                fdf.ShowDialog()
                If fdf.Tag = "OK" Then
                    Refresh.Refresh_Favorites = True
                End If
            Case 1
                '------------------------------------------
                '-        Folder                            -
                '------------------------------------------
                Dim objMap = New Crm.ClsMap
                Dim md As New UserControls.ScrMapDetail
                md.Map = objMap
                Dim defaultvalues As New Hashtable
                defaultvalues("Name") = Me.Title
                defaultvalues("Map") = txtUrl.Text
                defaultvalues("GroupID") = GroupID
                md.DefaulValues = defaultvalues
                md.HideSaveAndNew = True
                md.StatusAddNew()
                md.Owner = Window.GetWindow(Me)
                md.ShowDialog()
                If md.Tag = "OK" Then
                    Refresh.Refresh_Map = True
                End If

            Case 2
                '------------------------------------------
                '-        Search Robot                    -
                '------------------------------------------
                Dim objSearchRobots = New Crm.ClsSearchRobots
                Dim srd As New UserControls.ScrSearchRobotsDetail
                srd.SearchRobots = objSearchRobots
                Dim defaultvalues As New Hashtable
                defaultvalues("Name") = Me.Title
                defaultvalues("Url") = txtUrl.Text
                defaultvalues("GroupID") = GroupID
                srd.DefaulValues = defaultvalues
                srd.HideSaveAndNew = True
                srd.StatusAddNew()
                srd.Owner = Window.GetWindow(Me)
                srd.ShowDialog()
                If srd.Tag = "OK" Then
                    Refresh.Refresh_SearchRobots = True
                End If

            Case 3
                '------------------------------------------
                '-        Multiple Search Items           -
                '------------------------------------------
                Dim objSearch = New Crm.ClsSearch
                Dim sd As New UserControls.ScrSearchDetail
                sd.Search = objSearch
                Dim defaultvalues As New Hashtable
                defaultvalues("Name") = Me.Title
                defaultvalues("Url") = txtUrl.Text
                defaultvalues("GroupID") = GroupID
                sd.DefaulValues = defaultvalues
                sd.HideSaveAndNew = True
                sd.StatusAddNew()
                sd.Owner = Window.GetWindow(Me)
                sd.ShowDialog()
                If sd.Tag = "OK" Then
                    Refresh.Refresh_Search = True
                End If

            Case 4
                '------------------------------------------
                '-        Cloud Application                -
                '------------------------------------------
                Dim objClouds = New Crm.ClsClouds
                Dim cd As New UserControls.ScrCloudsDetail
                cd.Clouds = objClouds
                Dim defaultvalues As New Hashtable
                defaultvalues("Name") = Me.Title
                defaultvalues("Url") = txtUrl.Text
                defaultvalues("GroupID") = GroupID
                cd.DefaulValues = defaultvalues
                cd.HideSaveAndNew = True
                cd.StatusAddNew()
                cd.Owner = Window.GetWindow(Me)
                cd.ShowDialog()
                If cd.Tag = "OK" Then
                    Refresh.Refresh_Clouds = True
                End If
            Case 5
                '------------------------------------------
                '-            RSFeed                      -
                '------------------------------------------
                Dim objrssfeed = New Crm.ClsRssFeed
                Dim rd As New UserControls.ScrRssFeedDetail
                rd.RssFeed = objrssfeed
                Dim defaultvalues As New Hashtable
                defaultvalues("Name") = Me.Title
                defaultvalues("Url") = txtUrl.Text
                defaultvalues("GroupID") = GroupID
                rd.DefaulValues = defaultvalues
                rd.HideSaveAndNew = True
                rd.StatusAddNew()
                rd.Owner = Window.GetWindow(Me)
                rd.ShowDialog()
                If rd.Tag = "OK" Then
                    Refresh.Refresh_RssFeed = True
                End If
            Case 6, 7
                '------------------------------------------
                '-        Contact                         -
                '------------------------------------------
                ' Add point of interest to a contact
                If LstOptions.SelectIndex = 6 And NewUser Then
                    ' add a new Contact

                    Dim objUrl As New ClsUrl(txtUrl.Text, "")
                    Dim objContacts = New Crm.ClsContacts
                    Dim cd As New UserControls.ScrContactsDetail
                    cd.Contacts = objContacts
                    Dim defaultvalues As New Hashtable
                    ' Capitalises the first letter of the bare domain name, e.g. "abc" becomes
                    ' "Abc".
                    defaultvalues("Name") = Left(objUrl.DomainNameNaked, 1).ToUpper & Mid(objUrl.DomainNameNaked, 2)
                    defaultvalues("Startpage") = txtUrl.Text
                    defaultvalues("GroupId") = GroupID
                    cd.DefaulValues = defaultvalues
                    cd.HideSaveAndNew = True
                    cd.StatusAddNew()
                    cd.Owner = Window.GetWindow(Me)
                    cd.ShowDialog()

                    If cd.Tag = "OK" Then
                        Refresh.Refresh_Contacts = True
                    End If

                Else
                    Dim objUrl As New ClsUrl(txtUrl.Text, "")
                    Dim CSc As New UserControls.ScrContactsSelection
                    ' The selection dialog is shown without an owner window, unlike the other
                    ' dialogs here.
                    CSc.ShowDialog()
                    If CSc.ReturnOk Then

                        Dim objContactDetail = New Crm.ClsContactDetail
                        Dim csd As New UserControls.ScrContactDetailDetail
                        csd.ContactDetail = objContactDetail
                        Dim defaultvalues As New Hashtable
                        defaultvalues("Name") = Left(objUrl.DomainNameNaked, 1).ToUpper & Mid(objUrl.DomainNameNaked, 2)
                        defaultvalues("DetailUrl") = txtUrl.Text
                        defaultvalues("DetailType") = 5
                        defaultvalues("ContactID") = CSc.ContactID
                        csd.DefaulValues = defaultvalues
                        csd.HideSaveAndNew = True
                        csd.StatusAddNew()
                        csd.Owner = Window.GetWindow(Me)
                        csd.ShowDialog()
                        If csd.Tag = "OK" Then
                            Refresh.Refresh_Contacts = True
                        End If
                    End If
                End If

        End Select


    End Sub
    ''' <summary>
    ''' Clearing SaveFileName before navigating makes the icon for the new page get a new file name.
    ''' </summary>
    Private Sub BtnGo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGo.Click
        Icon.SaveFileName = ""
        NaviageTo(txtUrl.Text)
    End Sub

    Private Sub txtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtUrl.GotFocus

    End Sub
    ''' <summary>
    ''' Enter in the address box navigates the same way as the Go button.
    ''' </summary>
    Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtUrl.KeyDown


        If e.Key = Key.Enter Then
            Icon.SaveFileName = ""
            NaviageTo(txtUrl.Text)
        End If
    End Sub
    Private Sub txtUrl_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtUrl.TextChanged



    End Sub
    ''' <summary>
    ''' Puts the text on the clipboard and also types it into whatever has keyboard focus, waiting
    ''' until the keys are processed. Characters such as + ^ % ~ ( ) { } [ ] are wrapped in
    ''' braces so SendKeys types them literally.
    ''' </summary>
    Public Function sendkeys(ByVal Txt As String)
        Clipboard.SetData(DataFormats.Text, Txt)

        My.Computer.Keyboard.SendKeys(System.Text.RegularExpressions.Regex.Replace(Txt, "[+^%~(){}\[\]]", "{$0}"), True)
    End Function
    Private Sub HPCopyLogon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPCopyLogon.Click
        ' Types the saved logon ID into the control that has keyboard focus and leaves it on the
        ' clipboard.
        sendkeys(Logon.LogonID)
    End Sub
    Private Sub HPCopyPassWord_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPCopyPassWord.Click
        sendkeys(Logon.LogonPassWord)
    End Sub
    Private Sub HPHide_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPHide.Click
        PnlLogon.Visibility = Visibility.Hidden
        PnlLogon.Height = 0
    End Sub

    Private Sub BtnFull_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnFull.Click
        RaiseEvent FullScreenClick(UniqueIdentifier)
    End Sub
    ''' <summary>
    ''' True when Url belongs to the same site as urlstart. That holds when the bare domain names
    ''' are equal, or when the new one starts with "SEARCH" and contains the old one. Example: old
    ''' "ABC" and new "SEARCHABC" give True; new "XYZ" gives False.
    ''' </summary>
    Public Function BrotherLinks(ByVal Url As String, ByVal urlstart As String) As Boolean
        Dim objUrlNew As New ClsUrl(Url, options.Mapicons)
        Dim objUrlOld As New ClsUrl(urlstart, options.Mapicons)
        If objUrlNew.DomainNameNaked = objUrlOld.DomainNameNaked Then
            Return True
        Else
            If InStr(1, objUrlNew.DomainNameNaked, objUrlOld.DomainNameNaked) <> 0 And Left(objUrlNew.DomainNameNaked, 6) = "SEARCH" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Handles requests to open a new browser window. An address claimed by EvaluateUrlString is
    ''' dropped. Otherwise the popup goes to a new tab when the behaviour settings call for it or
    ''' its address is empty; if not, it is cancelled when popups are blocked, or left to open
    ''' normally.
    ''' </summary>
    Private Sub Brw_NewWindowExtended2(ByVal sender As Object, ByVal e As WebBrowserNewWindow2EventArgs) Handles Brw.NewWindow2

        If EvaluateUrlString(Brw.urlNewWindow.ToString, "") Then
            e.Cancel = True
            CancelNavigation = False
            IsLoading = False
            LoadingEnd = False
            Exit Sub
        End If
        ' Foreign links go to a new tab only when OpenLinksNewScreen is set; links within the same
        ' site (BrotherLinks) stay out of this test.
        If Behavior.PopupInNewTab Or (Behavior.OpenLinksNewScreen And Not BrotherLinks(Brw.urlNewWindow, UrlStart)) Or Brw.urlNewWindow = "" Then


            IsLoading = False
            LoadingEnd = True
            ChildExist = True
            ' The event args are passed so the host can act on the pending window. Argument order:
            ' name is this page's title, the identifier is empty, and Parent is this tab.
            RaiseEvent RedirectNavigating3(e, Brw.DocumentTitle, "", UniqueIdentifier, Behavior.ConfirmationBeforeClose, Brw.urlNewWindow)
        Else
            If Behavior.Blockpopup Then
                e.Cancel = True
                IsLoading = False
                LoadingEnd = True
            End If
        End If
    End Sub
    Private _ChildExist As Boolean
    ''' <summary>
    ''' Setting the value immediately refreshes the button opacities, so the clear-children button
    ''' follows it.
    ''' </summary>
    Public Property ChildExist() As Boolean
        Get
            Return _ChildExist
        End Get
        Set(ByVal value As Boolean)
            _ChildExist = value
            StatusButtons()
        End Set
    End Property
    ''' <summary>
    ''' Administrators, tabs with NoChechForbodden, and tabs whose UrlStart is the not-allowed page
    ''' are never blocked. When user.ForbiddenIsAllowed is set, the list acts as an allow list: a
    ''' name not starting with any entry is blocked and site gets the full Url. Otherwise the list
    ''' blocks names that start with an entry, and site gets that entry. Matching ignores case.
    ''' </summary>
    Public Function isForbiddenWebsite(ByVal Url As String, ByRef site As String) As Boolean
        If user.Administrator Then Return False
        If NoChechForbodden Then Return False

        If UrlStart = options.PageNotAllowed Then Return False
        Dim objUrl As New ClsUrl(Url, options.Mapicons)
        Dim name As String = objUrl.NameNaked

        Dim I As Integer
        If user.ForbiddenIsAllowed Then
            For I = 0 To user.ForBiddenWebsites.Count - 1
                ' An empty allow list therefore blocks every address for non-administrators.
                If name.ToUpper.StartsWith(user.ForBiddenWebsites(I).ToUpper) Then Return False
            Next
            site = Url
            Return True
        Else
            For I = 0 To user.ForBiddenWebsites.Count - 1
                If name.ToUpper.StartsWith(user.ForBiddenWebsites(I).ToUpper) Then
                    site = user.ForBiddenWebsites(I)
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    Private _NoChechForbodden As Boolean
    Public Property NoChechForbodden() As Boolean
        Get
            Return _NoChechForbodden
        End Get
        Set(ByVal value As Boolean)
            _NoChechForbodden = value
        End Set
    End Property
    ''' <summary>
    ''' Case-insensitive test for about:blank; any other address returns the default False.
    ''' </summary>
    Public Function IsBlank(ByVal strurl As String) As Boolean

        If strurl.ToUpper = "about:blank".ToUpper Then Return True

    End Function
    ''' <summary>
    ''' Gatekeeper for every navigation. In order, it drops addresses claimed by EvaluateUrlString,
    ''' blocks forbidden sites, moves foreign links to a new tab when OpenLinksNewScreen is set, and
    ''' honours a pending CancelNavigation. Each cancelling branch resets the loading flags and
    ''' restores security before leaving. Only a navigation that passes every check raises
    ''' Navigating.
    ''' </summary>
    Private Sub Brw_Navigating1(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Brw.Navigating

        If EvaluateUrlString(e.Url.AbsoluteUri.ToString, "") Then
            e.Cancel = True
            CancelNavigation = False
            IsLoading = False
            If Behavior.SecuredConnection Then ObjSecure.SetToOriginal()
            ' LoadingEnd stays False here, unlike the forbidden branch, so the loading state is
            ' left as not started rather than finished.
            LoadingEnd = False
            Exit Sub
        End If
        Dim Url As String = ""


        Url = e.Url.AbsoluteUri

        Dim site As String
        If isForbiddenWebsite(Url, site) Then
            e.Cancel = True
            IsLoading = False
            LoadingEnd = True
            If Behavior.SecuredConnection Then ObjSecure.SetToOriginal()
            RaiseEvent Forbidden(UniqueIdentifier, Url, EforbiddenType.Site)
            Exit Sub
        Else
            If IsBlank(Url) Then


            End If

            ' javascript: addresses always stay in this tab.
            If Not Url.ToUpper.StartsWith("JAVASCRIPT") Then

                If Behavior.OpenLinksNewScreen And Not BrotherLinks(Url, UrlStart) Then
                    ' Links found in the page's scripts, and ad links, are kept in this tab and
                    ' continue down to the CancelNavigation check.
                    If PossibleForNewScreen(Url) Then

                        e.Cancel = True
                        IsLoading = False
                        LoadingEnd = True
                        ChildExist = True
                        If Behavior.SecuredConnection Then ObjSecure.SetToOriginal()
                        RaiseEvent RedirectNavigating(Url, "", "", UniqueIdentifier, Me.Behavior.ConfirmationBeforeClose)
                        Exit Sub
                    End If 'not possible for new sreen, will be processed later

                End If
            End If
            If CancelNavigation Then
                e.Cancel = True
                CancelNavigation = False
                If Behavior.SecuredConnection Then ObjSecure.SetToOriginal()
                IsLoading = False
                LoadingEnd = False
                Exit Sub
            Else
                RaiseEvent Navigating()
            End If
        End If
    End Sub
    Private Function PossibleForNewScreen(ByVal StrUrl As String) As Boolean

        Try
            Dim Found As Boolean = False
            Dim oc As System.Windows.Forms.HtmlElementCollection = Me.Brw.Document.GetElementsByTagName("SCRIPT")
            If oc.Count > 0 Then
                For I As Integer = 0 To oc.Count - 1
                    Dim pos As Integer = InStr(8, StrUrl, "/")
                    Dim urlCheck As String
                    If pos Then
                        urlCheck = Left(StrUrl, pos - 1)
                    Else
                        pos = InStr(1, StrUrl, "?")
                        If pos Then
                            urlCheck = Left(StrUrl, pos - 1)
                        Else
                            urlCheck = StrUrl
                        End If

                    End If
                    If InStr(1, oc.Item(I).InnerHtml, urlCheck) Then Return False

                Next
                ' These checks run only when the page has at least one SCRIPT element.
                If InStr(1, StrUrl.ToUpper, "googleads".ToUpper) Then Return False
                If InStr(1, StrUrl.ToUpper, "webads".ToUpper) Then Return False


            End If

        Catch ex As Exception
        End Try
        Return True
    End Function
    Public Enum BrowseType
        Url = 1
        HtmlPage = 2
        WordDocument = 3
    End Enum
    Private _TypePage As ETypeBrowser = ETypeBrowser.NormalPage
    Public Enum ETypeBrowser
        SearchPage = 1
        MultiSearhResult = 2
        Webpage = 3
        Clouds = 4
        NormalPage = 5
        Folders = 6
    End Enum
    Public Property TypePage() As ETypeBrowser
        Get
            Return _TypePage

        End Get
        Set(ByVal value As ETypeBrowser)
            _TypePage = value
            If _TypePage = -1 Then

            End If
        End Set
    End Property
    Private _GuidBase As New Guid
    Public Property GuidBase() As Guid
        Get
            Return _GuidBase
        End Get
        Set(ByVal value As Guid)
            _GuidBase = value
        End Set
    End Property
    Private _GuidPartent As New Guid
    Public Property GuidPartent() As Guid
        Get
            Return _GuidPartent

        End Get
        Set(ByVal value As Guid)
            _GuidPartent = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the icon file name on to the host once the icon has loaded.
    ''' </summary>
    Private Sub IconLoad(ByVal FileNameSave) Handles Icon.Iconloaded


        RaiseEvent IconIsloaded(UniqueIdentifier, Icon.SaveFileName)
    End Sub
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        If Not BtnSearch.Opacity = 1 Then Exit Sub
        Brw.ShowFindDialog()

    End Sub

    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPrint.Click
        If Not BtnPrint.Opacity = 1 Then Exit Sub
        Brw.ShowPrintDialog()
    End Sub
    Private Sub BtnCleaarChilder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnClearChildeen.Click
        If Not BtnClearChildeen.Opacity = 1 Then Exit Sub
        RaiseEvent CloseChilderen(UniqueIdentifier)
    End Sub
    Private _Links As New List(Of HLinks)
    Public Property Links() As List(Of HLinks)
        Get
            Return _Links
        End Get
        Set(ByVal value As List(Of HLinks))
            _Links = value
        End Set
    End Property
    Public Event Finisched(ByVal links As List(Of HLinks), ByVal ParentID As String)
    ''' <summary>
    ''' Runs from EndLoading when Behavior.AutoLoad is set. It parses the page source with
    ''' SearchPage and collects each item that has a title or link and whose link does not start
    ''' with "/" into Links, then raises Finisched. Links is cleared first, so it always holds only
    ''' the last parsed page.
    ''' </summary>
    Public Sub BuildPage()
        If Url.StartsWith(UrlStart) Then
            Dim Source As String = GetPageSource()
            ' Marks the tab as having children, which enables the clear-children button.
            ChildExist = True

            Dim nextColumn As Integer
            Dim j As Integer = 1
            Dim s As New SearchPage(Source)
            Links.Clear()
            For i = 0 To s.items.Count - 1
                nextColumn += 1
                If nextColumn > 3 Then
                    j += 1
                    nextColumn = 1
                End If

                If s.items(i).Title <> "" Or s.items(i).TitleLink <> "" Then
                    If Not Left(s.items(i).TitleLink, 1) = "/" Then
                        Dim link As New HLinks(s.items(i).Title, s.items(i).TitleLink)
                        Links.Add(link)
                    Else
                        i = i
                    End If
                End If
            Next
            RaiseEvent Finisched(Links, UniqueIdentifier)
        End If
    End Sub
    ''' <summary>
    ''' Helpers created with this control as owner: the icon loader, saved logon handling and the
    ''' behaviour settings read throughout navigation.
    ''' </summary>
    Public WithEvents Icon As New ClsIcon(Me)
    Public Logon As New ClsLogon(Me)
    Public Behavior As New ClsBehavior(Me)
    Public Event CloseAndGoToParent(ByVal uniqueIdentifier As String, ByVal parentID As String)
    Private Sub BtnCloseAndBack_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCloseAndBack.Click
        If Not BtnCloseAndBack.Opacity = 1 Then Exit Sub
        ' Set before raising so the DestroyWindow that can follow the close does not raise
        ' CloseAndGoToParent again.
        RegularClose = True
        RaiseEvent CloseAndGoToParent(UniqueIdentifier, ParentID)
    End Sub
    Public FileNameDownload As String

    Public CloudWebCurrent
    Public CloudWebExam
    ''' <summary>
    ''' Holds the last downloaded cloud XML until it is parsed; cleared after a successful display.
    ''' </summary>
    Public XmlWebCloud As String = ""
    ''' <summary>
    ''' Cloud currently shown in the panel, built either from a contact (ShowContactID) or from
    ''' downloaded XML (FileDownloaded).
    ''' </summary>
    Public objWebCloud As Crm.ClsWebCloud
    Public ContactIDLoaded As String = ""
    Private Sub CtrlInternet_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded



    End Sub

    Private Sub CtrlInternet_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.PreviewKeyDown

    End Sub

    Private Sub WindowsFormsHost1_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles WindowsFormsHost1.GotFocus

    End Sub
    Private Sub WindowsFormsHost1_GotMouseCapture(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles WindowsFormsHost1.GotMouseCapture
    End Sub
    ''' <summary>
    ''' Despite its name this handles the user-data button: it toggles the personal data panel and
    ''' rebuilds its contents each time it opens.
    ''' </summary>
    Private Sub WindowsFormsHost1_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUserData.Click
        If Me.PnlPersonData.Visibility <> System.Windows.Visibility.Visible Then
            Me.PnlPersonData.Visibility = System.Windows.Visibility.Visible
            FillinpersonalLog()
        Else
            Me.PnlPersonData.Visibility = System.Windows.Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Each personal-data hyperlink stores its value in Tag; clicking types that value into the
    ''' focused control and copies it to the clipboard.
    ''' </summary>
    Public Sub UserDataClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim LinkData As Documents.Hyperlink = sender
        Me.sendkeys(LinkData.Tag)

    End Sub

    Private Sub HidePanel(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles FixHPHide.Click
        Me.PnlPersonData.Visibility = System.Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Edits the current user's record and rebuilds the panel only when the edit screen returns
    ''' "OK".
    ''' </summary>
    Private Sub editpersonalData(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles FixHPEdit.Click
        Dim objPersonalData As New Crm.ClsUsers
        Dim fud As New UserControls.ScrUsersDetail
        fud.Users = objPersonalData
        fud.StatusUpdate(user.UserID)
        fud.Owner = Window.GetWindow(Me)
        fud.ShowDialog()
        If fud.Tag = "OK" Then
            FillinpersonalLog()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the personal data panel. It first removes every TextBlock whose name does not start
    ''' with "Fix". The loop runs backwards so removals do not shift items not yet visited. It then
    ''' adds one clickable link per non-empty field of the current user, in the order written below.
    ''' If the user record cannot be fetched, the panel is left empty apart from the fixed elements.
    ''' </summary>
    Public Sub FillinpersonalLog()
        Dim i As Integer
        For i = Me.WrapUserData.Children.Count - 1 To 0 Step -1
            Dim stp As String = Me.WrapUserData.Children(i).GetType.ToString
            If stp.EndsWith("TextBlock") Then
                Dim Ctl As TextBlock = Me.WrapUserData.Children.Item(i)
                If Not Ctl.Name.StartsWith("Fix") Then
                    Me.WrapUserData.Children.Remove(Ctl)
                End If
            End If
        Next i
        Dim tpl As New TextBlock
        Dim Hp As New Documents.Hyperlink
        Dim objPersonalData As New Crm.ClsUsers

        If objPersonalData.Fetch(user.UserID) Then
            Me.FixName.Text = objPersonalData.FirstName & " " & objPersonalData.Name
            If objPersonalData.Logon <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Logon
                Hp.Focusable = False
                Hp.ToolTip = "Logon"
                Hp.Inlines.Add(objPersonalData.Logon)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Name <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Name
                Hp.Focusable = False
                Hp.ToolTip = "Name"
                Hp.Inlines.Add(objPersonalData.Name)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.FirstName <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.FirstName
                Hp.Focusable = False
                Hp.ToolTip = "Fiirst Name"
                Hp.Inlines.Add(objPersonalData.FirstName)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.PassWord <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.PassWord
                Hp.Focusable = False
                Hp.ToolTip = "PassWord"
                Hp.Inlines.Add(objPersonalData.PassWord)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Email <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Email
                Hp.Focusable = False
                Hp.ToolTip = "Email Home"
                Hp.Inlines.Add(objPersonalData.Email)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.SecondEmail <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.SecondEmail
                Hp.Focusable = False
                Hp.ToolTip = "Email Business"
                Hp.Inlines.Add(objPersonalData.SecondEmail)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Street <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Street
                Hp.Focusable = False
                Hp.ToolTip = "Street"
                Hp.Inlines.Add(objPersonalData.Street)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Zip <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Zip
                Hp.Focusable = False
                Hp.ToolTip = "Zip"
                Hp.Inlines.Add(objPersonalData.Zip)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.City <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.City
                Hp.Focusable = False
                Hp.ToolTip = "City"
                Hp.Inlines.Add(objPersonalData.City)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.State <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.State
                Hp.Focusable = False
                Hp.ToolTip = "State"
                Hp.Inlines.Add(objPersonalData.State)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Country <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Country
                Hp.Focusable = False
                Hp.ToolTip = "Country"
                Hp.Inlines.Add(objPersonalData.Country)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.MobilePhone <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.MobilePhone
                Hp.Focusable = False
                Hp.ToolTip = "Mobile Phone"
                Hp.Inlines.Add(objPersonalData.MobilePhone)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.PhoneWork <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.PhoneWork
                Hp.Focusable = False
                Hp.ToolTip = "Phone Work"
                Hp.Inlines.Add(objPersonalData.PhoneWork)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.PhoneHome <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.PhoneHome
                Hp.Focusable = False
                Hp.ToolTip = "Phone Home"
                Hp.Inlines.Add(objPersonalData.PhoneHome)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Fax <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Fax
                Hp.Focusable = False
                Hp.ToolTip = "Fax"
                Hp.Inlines.Add(objPersonalData.Fax)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Free1 <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Free1
                Hp.Focusable = False
                Hp.ToolTip = "Free1"
                Hp.Inlines.Add(objPersonalData.Free1)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Free2 <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Free2
                Hp.Focusable = False
                Hp.ToolTip = "Free2"
                Hp.Inlines.Add(objPersonalData.Free2)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Free3 <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Free3
                Hp.Focusable = False
                Hp.ToolTip = "Free3"
                Hp.Inlines.Add(objPersonalData.Free3)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Free4 <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Free4
                Hp.Focusable = False
                Hp.ToolTip = "Free4"
                Hp.Inlines.Add(objPersonalData.Free4)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.Free5 <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.Free5
                Hp.Focusable = False
                Hp.ToolTip = "Free5"
                Hp.Inlines.Add(objPersonalData.Free5)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.WebsiteProf <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.WebsiteProf
                Hp.Focusable = False
                Hp.ToolTip = "Website Work"
                Hp.Inlines.Add(objPersonalData.WebsiteProf)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
            If objPersonalData.WebsiteHome <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.WebsiteHome
                Hp.Focusable = False
                Hp.ToolTip = "Website Home"
                Hp.Inlines.Add(objPersonalData.WebsiteHome)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If


            If objPersonalData.CompanyName <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.CompanyName
                Hp.Focusable = False
                Hp.ToolTip = "Company"
                Hp.Inlines.Add(objPersonalData.CompanyName)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If

            If objPersonalData.JobTitle <> "" Then
                tpl = New TextBlock
                tpl.Margin = New Thickness(5)
                Hp = New Documents.Hyperlink
                tpl.VerticalAlignment = System.Windows.VerticalAlignment.Center
                tpl.Focusable = False
                tpl.Inlines.Add(Hp)
                Hp.Tag = objPersonalData.JobTitle
                Hp.Focusable = False
                Hp.ToolTip = "Job Title"
                Hp.Inlines.Add(objPersonalData.JobTitle)
                AddHandler Hp.Click, AddressOf UserDataClick
                Me.WrapUserData.Children.Add(tpl)
            End If
        End If
    End Sub
    Private Sub BtnDefefaultBrowser_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDefefaultBrowser.Click
        If txtUrl.Text <> "" Then
            CommonFunctions.NavigateTo(txtUrl.Text)
        End If
    End Sub
    Private Sub Brw_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles Brw.Navigated

    End Sub
    Private Sub BtnClossAllExceptThis_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnClossAllExceptThis.Click
        RaiseEvent ClossAllTabsExceptThis(UniqueIdentifier)
    End Sub
    Private Sub BtnNewTab_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNewTab.Click
        RaiseEvent NewTab(UniqueIdentifier)
    End Sub
    ''' <summary>
    ''' If a logon ID is already known and did not come from a manual pick, the logon box is shown.
    ''' Otherwise the user picks a saved password entry, filtered to the current user, which fills
    ''' Logon and marks it FromSelection. A later click then reopens the picker rather than the box.
    ''' </summary>
    Private Sub BtnPassWord_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPassWord.Click
        If Logon.LogonID <> "" And Not Logon.FromSelection Then
            Logon.ShowLogonBox = True
        Else
            Dim PsWdSelection As New UserControls.ScrPsWdsSelection
            PsWdSelection.Extrafilter("UserId = '" & user.UserID.ToString & "'")
            PsWdSelection.setEditInvisible()
            PsWdSelection.LoadAlfabet()
            PsWdSelection.Owner = Window.GetWindow(Me)
            PsWdSelection.ShowDialog()
            If PsWdSelection.ReturnOk Then
                Dim objPsWds As New Crm.ClsPsWds
                If objPsWds.Fetch(PsWdSelection.PsWdID) Then
                    Logon.FromSelection = True
                    Logon.LogonID = objPsWds.LogonID
                    Logon.LogonPassWord = objPsWds.Pswd
                    Logon.LogonPassHint = ""
                    Logon.AccountName = objPsWds.PassWordName
                    ' Overwrites the empty hint set just above with the stored one.
                    Logon.LogonPassHint = objPsWds.Hint
                    Logon.ShowLogonBox = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks for a cloud file on the current site: the browser's domain plus "/", the cloud prefix
    ''' and "default.xml". The result arrives in FileDownloaded, which needs UrlCloud set first to
    ''' stamp the address on the parsed cloud.
    ''' </summary>
    Public Sub logicWebCloud()
        Dim objurl As New ClsUrl(Brw.Url.ToString, "")
        CloudWebExam = objurl.DomainName
        UrlCloud = CloudWebExam + "/" + Words.PrefixWebCloud + "default.xml"
        CtrlWebCloud.VisibleHPAddtoContacts(Visibility.Visible)
        CtrlWebCloud.VisibleHPMakeCloudWebsit(Visibility.Collapsed)
        CtrlWebCloud.VisibleHPLoadOnline(Visibility.Collapsed)
        ftpDownload.GetCloudWebsite(CloudWebExam + "/" + Words.PrefixWebCloud + "default.xml", False)
    End Sub
    ''' <summary>
    ''' Uploads a contact's cloud website through the upload dialog. After a successful upload and a
    ''' Yes answer, it asks the host to open two result pages as children of this tab without close
    ''' confirmation.
    ''' </summary>
    Private Sub WebCloudMakeCloudWebsite(ByVal ContactID As Guid) Handles CtrlWebCloud.MakeWebCloud
        Dim upl As New upload
        Dim objContact As New Crm.ClsContacts
        If Not objContact.Fetch(ContactID) Then Exit Sub
        upl.Uploadtype = UploadType.ContactPerson
        upl.Ftp.contactID = ContactID
        upl.setTitle(objContact.Name)
        upl.setStartPage(objContact.Startpage)
        upl.setView(objContact.ViewWebCloud)
        upl.Owner = Window.GetWindow(Me)
        upl.ShowDialog()
        If upl.uploadok Then
            If clsMessageBox.MessageBoxYesNo("Do you want to see your cloud website with a link in the Albatross browser and in the webportal.example website?", "Check site", Window.GetWindow(Me)) = True Then
                RaiseEvent RedirectNavigating(upl.hyperlinkwebsite, "", "", UniqueIdentifier, False)
                RaiseEvent RedirectNavigating(upl.HyperlinkNameAPTools, "", "", UniqueIdentifier, False)
            End If
        End If


    End Sub
    Private Sub WebCloudClose() Handles CtrlWebCloud.ClickClose
        brdWebCloud.Visibility = Visibility.Collapsed
    End Sub
        ''' <summary>
        ''' Reloads the cloud from its online address while keeping the panel in its loading layout;
        ''' FileDownloaded fills it when the XML arrives.
        ''' </summary>
        Private Sub WebCloudLoadOnline(ByVal Url As String) Handles CtrlWebCloud.LoadOnlineVersion
            CtrlWebCloud.Loading()
            CtrlWebCloud.VisibleHPMakeCloudWebsit(Visibility.Hidden)
            CtrlWebCloud.VisibleHPLoadOnline(Visibility.Hidden)
            CtrlWebCloud.VisibleHPAddtoContacts(Visibility.Visible)
            UrlCloud = Url
            ftpDownload.GetCloudWebsite(Url, False)
        End Sub
        ''' <summary>
        ''' Opens the clicked cloud item in this tab unless EvaluateUrlString handles its address.
        ''' An "IMAGE:" prefix (six characters) is stripped first, e.g. "IMAGE:abc.png" navigates to
        ''' "abc.png".
        ''' </summary>
        Private Sub WebCloudClick(ByVal Wb As Guid) Handles CtrlWebCloud.ClickItem
            If Not CtrlWebCloud.webcloud.Fetch(Wb) Then Exit Sub
            If EvaluateUrlString(CtrlWebCloud.webcloud.Url, CtrlWebCloud.webcloud.Description) Then Exit Sub
            If CtrlWebCloud.webcloud.Url.ToUpper.StartsWith("IMAGE:") Then
                NaviageTo(Mid(CtrlWebCloud.webcloud.Url, 7))
            Else
            NaviageTo(CtrlWebCloud.webcloud.Url)
        End If

    End Sub
    ''' <summary>
    ''' Reply from ftpDownload for a full cloud download. Nothing is treated as a failed download,
    ''' which hides the panel and reports that no cloud exists. A non-empty string is parsed and
    ''' shown; a parse error hides the panel and shows the error text. An empty string skips parsing
    ''' and only clears webCloudLoading.
    ''' </summary>
    Public Sub FileDownloaded(ByVal XmlString As String) Handles ftpDownload.Respons
        If XmlString Is Nothing Then
            'panel connection failure
            PanelWebCloudInVisible()
            clsMessageBox.MessageBoxOK("This site has no associated cloud website. Surf to webportal.example to see an example from an associated cloud website  ", "Nothing found", Window.GetWindow(Me))
            webCloudLoading = False
            WaitingCtl.End()
           Exit Sub
        End If

        XmlWebCloud = XmlString
        If XmlWebCloud <> "" Then

            objWebCloud = New Crm.ClsWebCloud(XmlWebCloud, 2)
            ' Records where the XML came from, which ShowContactID later reads to decide whether
            ' to offer the load-online link.
            objWebCloud.UrlCloudWebSite = UrlCloud
            If Not objWebCloud.HasError Then
                If objWebCloud.StartPage <> "" Then
                    Try
                        ' Goes straight to Brw, so the address completion and loading flags of
                        ' NaviageTo are not applied; a start page that cannot be navigated is
                        ' ignored.
                        Brw.Navigate(New Uri(objWebCloud.StartPage))
                    Catch ex As Exception
                    End Try

                End If
                CtrlWebCloud.webcloud = objWebCloud
                CtrlWebCloud.SetTitle(objWebCloud.Title, objWebCloud.Description)
                If objWebCloud.View.ToUpper = Words.Tree.ToUpper Then
                    CtrlWebCloud.loadTreeview()
                ElseIf objWebCloud.View.ToUpper = Words.Block.ToUpper Then
                    CtrlWebCloud.loadBlocks()
                Else
                    CtrlWebCloud.loadAlfabet()
                End If
                PanelWebCloudVisible()

                XmlWebCloud = ""
                webCloudLoading = False
                WaitingCtl.End()
            Else
                PanelWebCloudInVisible()
                clsMessageBox.MessageBoxOK(objWebCloud.ErrorMessage, "Error in Web Cloud XML File", Window.GetWindow(Me))
                WaitingCtl.End()
            End If

        End If
        webCloudLoading = False
    End Sub
        Public Sub PanelWebCloudInVisible()
            brdWebCloud.Visibility = System.Windows.Visibility.Collapsed
            CtrlWebCloud.Visibility = System.Windows.Visibility.Collapsed
    End Sub
        Public Sub PanelWebCloudVisible()
            brdWebCloud.Visibility = System.Windows.Visibility.Visible
            CtrlWebCloud.Visibility = System.Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Starts the waiting indicator and looks for a cloud file on the current site; FileDownloaded
    ''' ends the indicator.
    ''' </summary>
    Private Sub BtnWebCloud_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnWebCloud.Click
        WaitingCtl.Start()
        logicWebCloud()

    End Sub
End Class
