' Shows page-special records in a list bound to a DataView and lets the user pick one. Load fills
' the list in Sequence order. The search box's events re-query by name and sort by Name.
' ExtraFilter is added to every query, so it must be set before those calls. A left mouse-up, or
' Enter when only one row matches, goes through OkClick, which stores the chosen ID, raises
' ClickItem and sets ReturnOk.
Imports System.Data
Imports DataAccess
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class CtrlPageSpecialSelection

    Public SelectionView As viewLayout
    Public pagespecial As New Crm.ClsPageSpecial
    Private _IsLoading As Boolean
    Private dvw As DataView
    ''' <summary>
    ''' Used as a raw filter expression; the name search joins it with "and", and an empty string
    ''' adds no condition.
    ''' </summary>
    Public ExtraFilter As String = "" ' Filter is to set from external, 

    ''' <summary>
    ''' sender must be a Border whose Tag holds the record's Guid.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim PageSpecialView As New Border
        PageSpecialView = sender
        ShowToolTip(PageSpecialView.Tag)
    End Sub
    Public Sub ShowToolTip(ByVal G As Guid)
        Dim PageSpecial As New Crm.ClsPageSpecial
        If PageSpecial.Fetch(G) Then
            ' A blank or whitespace-only description still shows the panel, with the name and
            ' empty text; if Fetch fails the panel is left as it was.
            If Trim(PageSpecial.Description) <> "" Then

                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = PageSpecial.Name
                txtDescription.Text = PageSpecial.Description
            Else
                Dim str As String = ""
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = PageSpecial.Name
                txtDescription.Text = str
            End If
        End If
    End Sub
    Private Sub LstPageSpecial_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstPageSpecial.MouseUp
        If e.ChangedButton = Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstPageSpecial_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstPageSpecial.SelectionChanged
    End Sub
    Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public Sub Load()
        _IsLoading = True
        loadAlfabet()
        LstPageSpecial.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub

    Public Function loadAlfabet()
        ' Only this path sorts by Sequence; the search paths sort by Name.
        dvw = pagespecial.GetListPageSpecial(ExtraFilter)
        dvw.Sort = "Sequence"
        LstPageSpecial.DataContext = dvw
    End Function
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()

    End Sub
    Public Event ClickItem(ByVal PageSpecialID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()
    ''' <summary>
    ''' Falls through to the Boolean default, False, when nothing is selected.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        If LstPageSpecial.SelectedIndex <> -1 Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' With no selection it returns the default Guid, Guid.Empty.
    ''' </summary>
    Function GetPageSpecialID() As Guid
        Dim drwv As DataRowView
        If LstPageSpecial.SelectedIndex <> -1 Then
            drwv = LstPageSpecial.SelectedItem
            Dim _PageSpecialID As New Guid(Crm.ClsGuid.ToGuid(drwv("PageSpecialID")))
            Return _PageSpecialID

        End If

    End Function
    Public Sub OkClick()

        If LstPageSpecial.SelectedIndex <> -1 Then
            ' The property is set before the event is raised, so ClickItem handlers can read it;
            ' ReturnOk is set only after they run.
            PageSpecialID = GetPageSpecialID()
            RaiseEvent ClickItem(PageSpecialID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _ReturnOk As Boolean
    Private _pagespecialid As Guid
    Public Property PageSpecialID() As Guid

        Get
            Return _pagespecialid
        End Get
        Set(ByVal value As Guid)
            _pagespecialid = value
        End Set
    End Property
    

    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        ' Doubling single quotes keeps the text inside the filter's string literal: typing O'B
        ' gives "Name like '%O''B%'".
        txt = Replace(txt, "'", "''")
        ' For example, "ab" with ExtraFilter set becomes "Name like '%ab%' and " followed by
        ' ExtraFilter.
        If ExtraFilter <> "" Then
            dvw = pagespecial.GetListPageSpecial("Name like '%" & txt & "%' and " & ExtraFilter)
        Else
            dvw = pagespecial.GetListPageSpecial("Name like '%" & txt & "%'")
        End If
        dvw.Sort = "Name"
        LstPageSpecial.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Resets to the full list without the name filter, sorted by Name.
        dvw = pagespecial.GetListPageSpecial(ExtraFilter)
        dvw.Sort = "Name"
        LstPageSpecial.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub CtrlPageSpecialSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        setFocusText()
    End Sub
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Auto-selection happens only when exactly one row is listed; with zero or several rows,
        ' Enter does nothing.
        If LstPageSpecial.Items.Count = 1 Then
            LstPageSpecial.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Reloading restores Sequence order and drops any name filter shown.
        Load()
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
