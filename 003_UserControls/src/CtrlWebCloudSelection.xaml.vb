' Lets the user pick one web cloud record in one of three layouts: an alphabetical list with
' search and group filter, a tree grouped by group name, or a panel of image blocks. Load reopens
' the layout stored in options.ViewWebCloud, and setview writes the chosen layout back there, so
' the choice carries over to the next Load. Each loader rebuilds its own view from
' webcloud.GetListWebCloud and then calls setview to show that view and hide the others. A choice
' is reported through the ClickItem event and can be read back with GetWebcloudID, which reads the
' list selection, the tree selection or blockGuid depending on SelectionView. The shared webcloud
' object also holds the record last fetched by ShowToolTip, and the hyperlink handlers act on that
' record.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Public Class CtrlWebCloudSelection
    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
    ''' <summary>
    ''' Current layout; IsItemSelected and GetWebcloudID branch on it, and setview keeps it in step
    ''' with what is visible.
    ''' </summary>
    Public SelectionView As viewLayout
    Public webcloud As New Crm.ClsWebCloud
    ''' <summary>
    ''' Set while code refills or resets GrpItems, so GrpItems_SelectionChanged does not query again
    ''' for those programmatic changes.
    ''' </summary>
    Private _IsLoading As Boolean
    Private dvw As DataView
    ''' <summary>
    ''' Filter expression joined with " and " to every alphabetical query; it is empty when no extra
    ''' restriction applies.
    ''' </summary>
    Public ExtraFilter As String = ""
    Public Property ReturnOk As Boolean
    Public Property WebcloudID As Guid = Nothing
    ''' <summary>
    ''' Guid of the last clicked block; only stpClicl sets it, and loadAlfabet and loadTreeview
    ''' reset it to Guid.Empty so a block choice does not outlive the block view.
    ''' </summary>
    Dim blockGuid As Guid


    ''' <summary>
    ''' Hover handler for Border items whose Tag holds a record Guid; the cast fails if the sender
    ''' is not a Border.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As System.Object,
                         ByVal e As System.Windows.Input.MouseEventArgs)
        Dim br As New Border
        br = sender
        ShowToolTip(br.Tag)
    End Sub


    ''' <summary>
    ''' Fetches the hovered record into the shared webcloud object and shows its name and
    ''' description in the side panel. If the trimmed description is blank, the panel is still shown
    ''' with an empty description. When Fetch returns False the panel keeps its previous content.
    ''' </summary>
    Public Sub ShowToolTip(ByVal G As Guid)

        If webcloud.Fetch(G) Then
            Dim b As String
            b = Trim(webcloud.Description)
            If b <> "" Then
                stDescription.Visibility = 0
                txtTile.Text = webcloud.Name
                txtDescription.Text = webcloud.Description
            Else
                Dim ss As String = ""
                stDescription.Visibility = 0
                txtTile.Text = webcloud.Name
                txtDescription.Text = ss
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left-button release on the list confirms the current row immediately, so a single click
    ''' both selects and chooses.
    ''' </summary>
    Private Sub LstWebCloud_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstWebCloud.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstWebCloud_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWebCloud.SelectionChanged

    End Sub


    ''' <summary>
    ''' InitializeComponent must run first, because every other member reads named elements from the
    ''' XAML.
    ''' </summary>
    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub


    ''' <summary>
    ''' The loaders switch _IsLoading on and off themselves, so it is set again here to cover
    ''' focusing the search box as well.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        Select Case options.ViewWebCloud
            Case viewLayout.Alfabet
                loadAlfabet()
            Case viewLayout.Block
                loadBlocks()
            Case viewLayout.Tree
                loadTreeview()
            ' Any unknown stored value falls back to the alphabetical layout.
            Case Else
                loadAlfabet()
        End Select
        ' Keeping the list out of the tab order lets focus stay in the search box that
        ' setFocusText targets.
        LstWebCloud.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Loads the full list, limited only by ExtraFilter, and rebuilds the group filter. The combo
    ''' is shown only when there is more than one group; for example, three group rows give the
    ''' items Everything plus the three names with Everything selected, while a single group row
    ''' collapses the combo. Index 0 is always Everything, which GrpItems_SelectionChanged relies
    ''' on.
    ''' </summary>
    Function loadAlfabet()
        _IsLoading = True
        blockGuid = Guid.Empty
        dvw = webcloud.GetListWebCloud(ExtraFilter)
        Me.LstWebCloud.DataContext = dvw

        GrpItems.Items.Clear()
        Dim dvwGRP As DataView = webcloud.GetGroupName()
        If dvwGRP.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For i = 0 To dvwGRP.Count - 1
                GrpItems.Items.Add(dvwGRP.Item(i).Item("GroupName"))
            Next
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = 0
        Else
            GrpItems.Visibility = 2
        End If

        setview(viewLayout.Alfabet)

        _IsLoading = False
    End Function

    Public Sub setFocusText()
        Me.SearchAlfabet.Focus()
        Me.SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal WebcloudID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()
    ''' <summary>
    ''' Tree counts a node only when it carries a Tag, so group headers do not count; the list
    ''' counts any selected row; blocks count once a block has been clicked. Falling through to
    ''' Return Nothing yields False for a Boolean.
    ''' </summary>
    Public Function IsItemSelected() As Boolean


        Select Case SelectionView
            Case viewLayout.Tree
                Dim itm As TreeViewItem = TrvWebCloud.SelectedItem
                If Not itm Is Nothing Then
                    If Not itm.Tag = Nothing Then
                        Return True
                    End If
                End If
            Case viewLayout.Alfabet
                If LstWebCloud.SelectedIndex <> -1 Then
                    Return True
                Else
                    Return False
                End If
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return True
                Else
                    Return False
                End If
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the Guid for the current layout's selection. When nothing is selected, Return
    ''' Nothing yields Guid.Empty.
    ''' </summary>
    Public Function GetWebcloudID() As Guid
        Dim itm As TreeViewItem
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstWebCloud.SelectedIndex <> -1 Then
                    Dim itNew As DataRowView
                    itNew = LstWebCloud.SelectedItem
                    Return New Guid(Crm.ClsGuid.ToGuid(itNew("WebcloudID")))
                End If

            Case viewLayout.Tree
                itm = TrvWebCloud.SelectedItem
                If Not itm Is Nothing Then
                    If Not itm.Tag = Nothing Then
                        Return itm.Tag
                    End If
                End If
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return blockGuid
                End If
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the chosen Guid, raises ClickItem and sets ReturnOk only when a list row is selected.
    ''' </summary>
    Public Sub OkClick()
        If LstWebCloud.SelectedIndex <> -1 Then
            WebcloudID = GetWebcloudID()
            RaiseEvent ClickItem(WebcloudID)
            ReturnOk = True
        End If
    End Sub

    ''' <summary>
    ''' The search text sits inside a single-quoted literal, so each quote is doubled to keep the
    ''' expression valid; for example O'Neil becomes Name like '%O''Neil%'. When ExtraFilter is set,
    ''' the name test comes first and the extra filter is joined with " and ".
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = webcloud.GetListWebCloud("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = webcloud.GetListWebCloud("Name like '%" & safeTxt & "%'")
        End If
        dvw.Sort = "Name"
        Me.LstWebCloud.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Resets the group combo to Everything under _IsLoading, so the reset does not trigger a
    ''' second query, and then reloads the full list sorted by name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If
        dvw = webcloud.GetListWebCloud(ExtraFilter)
        dvw.Sort = "Name"
        Me.LstWebCloud.DataContext = dvw
        _IsLoading = False
    End Sub


    Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    ''' <summary>
    ''' Index 0 (Everything) loads every record allowed by ExtraFilter; any other index filters on
    ''' GroupName, with quotes in the group name doubled. Focus then goes back to the search box so
    ''' typing can continue.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If Not _IsLoading Then
            If GrpItems.SelectedIndex = 0 Then
                dvw = webcloud.GetListWebCloud(ExtraFilter)
                dvw.Sort = "Name"
                Me.LstWebCloud.DataContext = dvw
            Else
                dvw = webcloud.GetListWebCloud(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
                dvw.Sort = "Name"
                Me.LstWebCloud.DataContext = dvw
            End If
            setFocusText()
        End If
    End Sub

    Private Sub CtrlWebCloudSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub

    ''' <summary>
    ''' Enter in the search box picks the only match: the confirmation happens only when the
    ''' filtered list has exactly one row.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstWebCloud.Items.Count = 1 Then
            LstWebCloud.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Private Sub RmLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmLayTree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayIcon.Click
        loadBlocks()
    End Sub
    Private Sub RmTRLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmTRLayTree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmTRLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayIcon.Click
        loadBlocks()
    End Sub

    Private Sub RmICOLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmICOLayICOee_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmICOLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayIcon.Click
        loadBlocks()
    End Sub

    ''' <summary>
    ''' Builds one block per record from an unfiltered query, so ExtraFilter, the search text and
    ''' the group choice do not apply here. The image comes from ImageUrl when it is set, otherwise
    ''' from a Url that starts with IMAGE: (in any letter case), and otherwise from the picture
    ''' derived from the Url. Only that last case sets the block's caption.
    ''' </summary>
    Function loadBlocks()
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)
        Dim defwebcloudname As String = ""
        Dim dvw As DataView = webcloud.GetListWebCloud("")
        Dim defwebcloudpicture As String = "./Resources/webcloud.png"

        StpBlocks.Children.Clear()
        Dim b As block
        For i = 0 To dvw.Count - 1
            b = New block
            b.Margin = New Thickness(5)
            If dvw.Item(i).Item("ImageUrl").ToString <> "" Then
                b.setImageFull(dvw.Item(i).Item("ImageUrl"))
            ElseIf dvw.Item(i).Item("Url").ToString.ToUpper.StartsWith("IMAGE:") Then
                b.setImageFull(dvw.Item(i).Item("Url"))
            Else
                Dim pic As String
                pic = GetPictureFromUrl(dvw.Item(i).Item("Url").ToString)
                ' Paths that start with "." are used as they are; any other path falls back to the
                ' default picture when the file does not exist.
                If Not pic.StartsWith(".") Then
                    If Not File.Exists(pic) Then
                        pic = defwebcloudpicture
                    End If
                End If


                b.Setimage(pic)
                b.setText(dvw.Item(i).Item("Name"))
            End If
            If Not IsDBNull(dvw.Item(i).Item("Description")) Then
                b.setTOoltip(dvw.Item(i).Item("Description"))
            End If

            b.GuidITem = dvw.Item(i).Item("WebcloudID")


            ' Block clicks set blockGuid and raise ClickItem through stpClicl; hovering shows the
            ' description panel through BlockMouseEnter.
            AddHandler b.ClickOnBlock, AddressOf stpClicl
            AddHandler b.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(b)
        Next
    End Function

    ''' <summary>
    ''' Groups records under one header node per group name. Sorting by GroupsGroupName keeps rows
    ''' of the same group next to each other, so a new header is made only when the name differs
    ''' from the previous row's name; for example, groups A, A, B give header A with two children
    ''' and header B with one child. Null or empty group names are shown as General.
    ''' </summary>
    Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree

        setview(viewLayout.Tree)
        Dim dvwgroups As String = ""
        Dim defwebcloudname As String = ""
        Dim dvw As DataView = webcloud.GetListWebCloud("")
        dvw.Sort = "GroupsGroupName"

        TrvWebCloud.Items.Clear()


        Dim defwebcloudpicture As String = "./Resources/go.png"
        Dim webcloudiconpicture As String = "./Resources/webcloud.png"


        For i = 0 To dvw.Count - 1
            dvw.Sort = "GroupsGroupName"

            dvwgroups = ""
            If Not IsDBNull(dvw.Item(i).Item("GroupsGroupName")) Then
                dvwgroups = dvw.Item(i).Item("GroupsGroupName")
                If dvwgroups = "" Then
                    dvwgroups = "General"
                End If
            Else
                dvwgroups = "General"
            End If

            Dim ti As TreeViewItem
            ' The first row always makes a header, so ti is set before the first ti.Items.Add
            ' below.
            If i = 0 Or (i > 0 And dvwgroups <> defwebcloudname) Then
                ti = New TreeViewItem
                Dim st As New StackPanel
                st.Orientation = Orientation.Horizontal
                ti.Header = TreeviewHelp.getStackPanel(webcloudiconpicture, dvwgroups)
                TrvWebCloud.Items.Add(ti)
                defwebcloudname = dvwgroups
            End If

            Dim it As New TreeViewItem
            AddHandler it.MouseEnter, AddressOf treeitemMouseEnter

            Dim pic As String
            pic = GetPictureFromUrl(dvw.Item(i).Item("Url").ToString)
            If Not pic.StartsWith(".") Then
                If Not File.Exists(pic) Then
                    pic = defwebcloudpicture
                End If
            End If
            it.Header = TreeviewHelp.getStackPanel(pic, dvw.Item(i).Item("Name"))
            ' Only record nodes get a Tag, which is how the selection and hover handlers tell them
            ' apart from group headers.
            it.Tag = dvw.Item(i).Item("WebcloudID")
            ti.Items.Add(it)
        Next

    End Function

    Sub BlockMouseEnter(ByVal gd As Guid)

        ShowToolTip(gd)

    End Sub


    Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim it As TreeViewItem
        it = sender
        If Not it Is Nothing Then
            If Not it.Tag = Nothing Then
                ShowToolTip(it.Tag)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remembers the clicked block so IsItemSelected and GetWebcloudID can report it later.
    ''' </summary>
    Sub stpClicl(ByVal Gd As Guid)
        blockGuid = Gd
        RaiseEvent ClickItem(Gd)
    End Sub

    ''' <summary>
    ''' Shows the controls of the chosen layout and hides or collapses the others (0 visible, 1
    ''' hidden, 2 collapsed). It also stores the layout in options.ViewWebCloud, which Load reads
    ''' back.
    ''' </summary>
    Function setview(ByVal Tp As viewLayout)
        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = 0
                LstWebCloud.Visibility = 0
                PanelGroups.Visibility = 0
                ScrollBlocks.Visibility = 2
                TrvWebCloud.Visibility = 2
                SelectionView = viewLayout.Alfabet
                options.ViewWebCloud = viewLayout.Alfabet
            Case viewLayout.Block
                SearchAlfabet.Visibility = 2
                LstWebCloud.Visibility = 1
                PanelGroups.Visibility = 2
                TrvWebCloud.Visibility = 1
                ScrollBlocks.Visibility = 0
                SelectionView = viewLayout.Block
                options.ViewWebCloud = viewLayout.Block
            Case viewLayout.Tree
                SearchAlfabet.Visibility = 2
                LstWebCloud.Visibility = 1
                PanelGroups.Visibility = 2
                ScrollBlocks.Visibility = 2
                SelectionView = viewLayout.Tree
                TrvWebCloud.Visibility = 0
                options.ViewWebCloud = viewLayout.Tree
        End Select
    End Function

    ''' <summary>
    ''' Selecting a record node in the tree raises ClickItem at once; selecting a group header
    ''' raises nothing.
    ''' </summary>
    Private Sub TrvWebCloud_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvWebCloud.SelectedItemChanged
        Dim itm As TreeViewItem = TrvWebCloud.SelectedItem
        If Not itm Is Nothing Then
            If Not itm.Tag = Nothing Then
                RaiseEvent ClickItem(itm.Tag)
            End If
        End If
    End Sub


    Private Sub imgAlfabet_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgAlfabet.MouseLeftButtonDown
        loadAlfabet()
    End Sub

    Private Sub imgIcon_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgIcon.MouseLeftButtonDown
        loadBlocks()
    End Sub

    Private Sub imgTree_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgTree.MouseLeftButtonDown
        loadTreeview()
    End Sub

    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub
    Private Sub RmIcohid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOHid.Click
        setHide()
    End Sub
    Private Sub RmTRhid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRHid.Click
        setHide()
    End Sub

    ''' <summary>
    ''' Each of the three context menus syncs its hide item's check mark with options.HidePanels
    ''' whenever the menu's visibility changes, so the mark stays correct after a toggle from
    ''' another menu.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub

    Private Sub cmTR_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmTR.IsVisibleChanged
        If options.HidePanels = True Then
            RmTRHid.IsChecked = True
        Else
            RmTRHid.IsChecked = False
        End If
    End Sub
    Private Sub cmICO_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmICO.IsVisibleChanged
        If options.HidePanels = True Then
            RmICOHid.IsChecked = True
        Else
            RmICOHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips options.HidePanels; the menus' check marks pick up the new value the next time they
    ''' change visibility.
    ''' </summary>
    Sub setHide()
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

    ''' <summary>
    ''' Swaps the header for the loading text and progress indicator; SetTitle reverses the swap and
    ''' sets the header text and tooltip.
    ''' </summary>
    Public Sub Loading()
        txtLoading.Visibility = 0
        prgloading.Start()
        prgloading.Visibility = 0
        txtHeader.Visibility = 2
    End Sub

    Public Sub SetTitle(ByVal txt As String, ByVal Description As String)
        txtLoading.Visibility = 2
        prgloading.End()
        prgloading.Visibility = 2
        txtHeader.Visibility = 0
        txtHeader.Text = txt
        txtHeader.ToolTip = Description
    End Sub

    ''' <summary>
    ''' Acts on the state held by the shared webcloud object, which ShowToolTip updates through
    ''' Fetch when the mouse moves over an item.
    ''' </summary>
    Private Sub HPAddToCOntacts_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPAddToCOntacts.Click
        webcloud.AddToContacts()
    End Sub


    Public Event LoadOnlineVersion(ByVal webCloudUrl As String)
    Private Sub HPLoadOnlineVersion_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPLoadOnlineVersion.Click
        RaiseEvent LoadOnlineVersion(webcloud.UrlCloudWebSite)

    End Sub

    Public Event MakeWebCloud(ByVal ContactDetailID As Guid)
    Private Sub HPMakeCloudWebsite_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPMakeCloudWebsite.Click
        RaiseEvent MakeWebCloud(webcloud.ContactID)
    End Sub

    Public Sub VisibleHPLoadOnline(ByVal visible As System.Windows.Visibility)

        LblLoadOnlineVersion.Visibility = visible
    End Sub
    Public Sub VisibleHPAddtoContacts(ByVal visible As System.Windows.Visibility)

        LblAddToCOntacts.Visibility = visible
    End Sub

    Public Sub VisibleHPMakeCloudWebsit(ByVal visible As System.Windows.Visibility)
        LblMakeCloudWebsite.Visibility = visible
    End Sub

    ''' <summary>
    ''' Reloads the layout stored in options, rebuilding the current view from fresh data.
    ''' </summary>
    Private Sub ImgCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ImgCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
