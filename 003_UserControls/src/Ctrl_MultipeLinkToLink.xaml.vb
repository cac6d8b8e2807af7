' Manages link groups through a master grid of groups and a detail grid of each group's entries.
' Each entry points to a favorite, RSS feed, search robot, map, cloud or multiple search. The
' constructor gives both grids their business objects, including a union query that puts every
' entry type into one column layout. It binds the master first and only then the detail grid.
' Picking a group filters the detail grid by its MultipleLinkID. Each add, edit, delete and
' reorder handler writes through Crm.ClsMultipleLink_To_Link, then calls resetView to reload,
' refilter and reselect, and may then move the selection to a particular row.
Imports System.Data
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class Ctrl_MultipeLinkToLink
    ''' <summary>
    ''' Backing fields for IdealHeight and IdealWidht. This class only stores and returns them;
    ''' nothing here reads them for layout.
    ''' </summary>
    Private _IdealHeight As Integer
    Private _IdealWidht As Integer
    Public Property IdealHeight() As Integer
        Get
            Return _IdealHeight
        End Get
        Set(ByVal value As Integer)
            _IdealHeight = value
        End Set
    End Property
    Public Property IdealWidht() As Integer
        Get
            Return _IdealWidht
        End Get
        Set(ByVal value As Integer)
            _IdealWidht = value
        End Set
    End Property
    ''' <summary>
    ''' Initializes a new instance of the <see cref="Ctrl_MultipeLinkToLink"/> class.
    ''' </summary>
    Public Sub New()


        'This call is required by the designer.
        InitializeComponent()
        ' Set on the detail grid before any binding, so the flag is already in place when BindData
        ' runs below.
        DataGridMultipleLink_To_Link.Redirect = True

        ' The master grid reads its groups through this new ClsMultipleLink instance.
        DataGridMultipleLink.MultipleLink = New Crm.ClsMultipleLink


        ' Detail rows come from this custom SQL rather than a plain table read, so the grid can
        ' show a readable type label and the referenced item's Name for every entry.
        Dim MultipleLinkToLink As New Crm.ClsMultipleLink_To_Link
        ' Six SELECTs are joined by UNION, one per TypeLinkID: 1 Favorites, 2 RssFeed, 4 Map, 3
        ' SearchRobots, 5 Clouds and 6 MultipleSearch. Each one inner-joins ReferenceID to that
        ' table's key, so an entry whose referenced item no longer exists drops out of the grid.
        ' Every branch must keep the same column list and order for the UNION to work. A new link
        ' type needs a branch here plus matching cases in the add and update handlers below. The
        ' vbTab pieces are only whitespace in the SQL text.
        MultipleLinkToLink.SqlSpecial = _
vbTab & vbTab & vbTab & vbTab & "SELECT  'Link' As TypeLinkTypeLinkName, " & _
"MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence " & _
", Favorites.Name as Name " & _
"From " & _
" MultipleLink_To_Link inner join " & _
" favorites on MultipleLink_To_Link.ReferenceID = favorites.FavoriteID where TypeLinkID = 1" & _
vbTab & vbTab & vbTab & vbTab & "union" & _
vbTab & vbTab & vbTab & vbTab & "SELECT   'RssFeed' As TypeLinkTypeLinkName, " & _
"MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  " & _
", RssFeed.Name as Name " & _
"From " & _
" MultipleLink_To_Link inner join " & _
" RssFeed on MultipleLink_To_Link.ReferenceID = RssFeed.RssFeedID  where TypeLinkID = 2" & _
vbTab & vbTab & vbTab & vbTab & "union" & _
vbTab & vbTab & vbTab & vbTab & "SELECT   'Map' As TypeLinkTypeLinkName, " & _
"MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  " & _
", Map.Name as Name " & _
"From " & _
" MultipleLink_To_Link inner join " & _
" Map on MultipleLink_To_Link.ReferenceID = Map.MapID  where TypeLinkID = 4" & _
vbTab & vbTab & vbTab & vbTab & "union" & _
vbTab & vbTab & vbTab & vbTab & "SELECT  'Search' As TypeLinkTypeLinkName, " & _
"MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  " & _
", SearchRobots.Name as Name " & _
"From " & _
" MultipleLink_To_Link inner join " & _
" SearchRobots on MultipleLink_To_Link.ReferenceID = SearchRobots.SearchRobotsID  where TypeLinkID = 3" & _
vbTab & vbTab & vbTab & vbTab & "union" & _
vbTab & vbTab & vbTab & vbTab & "SELECT  'Clouds App' As TypeLinkTypeLinkName, " & _
"MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  " & _
", Clouds.Name as Name " & _
"From " & _
" MultipleLink_To_Link inner join " & _
" Clouds on MultipleLink_To_Link.ReferenceID = Clouds.CloudID  where TypeLinkID = 5" & _
"                           " & vbTab & "union" & _
vbTab & vbTab & vbTab & vbTab & "SELECT  'Multiple' As TypeLinkTypeLinkName, " & _
"MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  " & _
", MultipleSearch.Name as Name " & _
"From " & _
" MultipleLink_To_Link inner join " & _
" MultipleSearch on MultipleLink_To_Link.ReferenceID = MultipleSearch.MultipeSearchID where TypeLinkID = 6" & _
vbTab & vbTab & vbTab
        ' The query object is attached before BindData, so the first detail bind already uses the
        ' union SQL.
        DataGridMultipleLink_To_Link.MultipleLink_To_Link = MultipleLinkToLink
        ' The master is bound and given a selection first, so that
        ' DataGridMultipleLink.SelectValue holds a group ID. Every detail filter and every new
        ' entry in this class is built from that ID.
        DataGridMultipleLink.BindData()
        DataGridMultipleLink.SelectFirstRow()
        DataGridMultipleLink_To_Link.BindData()

    End Sub

    ''' <summary>
    ''' The filter takes the group from the master grid's SelectValue, not from the event argument.
    ''' The Guid text is wrapped in single quotes, e.g. " MultipleLinkID = '&lt;guid&gt;'", and the
    ''' first entry of the newly shown group is then selected.
    ''' </summary>
    Private Sub DataGridMultipleLink_SelectionChanged(ByVal PersonID As System.Guid) Handles DataGridMultipleLink.SelectionChanged
        DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID = '" & Trim(DataGridMultipleLink.SelectValue.ToString) & "'")
        DataGridMultipleLink_To_Link.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Removes the entry selected in the detail grid. If Fetch finds no record for the selected ID,
    ''' nothing is deleted and the grid is left untouched. After a delete the list is reset and
    ''' refiltered to the current group, and the selection returns to the first row.
    ''' </summary>
    Private Sub BtnRemoveMultipleLink_To_Link_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRemoveMultipleLink_To_Link.Click
        Dim id As Guid = DataGridMultipleLink_To_Link.SelectValue
        Dim x As New Crm.ClsMultipleLink_To_Link
        If x.Fetch(id) = True Then
            x.Delete()
            DataGridMultipleLink_To_Link.MultipleLink_To_Link.ResetList()
            DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID = '" & Trim(DataGridMultipleLink.SelectValue.ToString) & "'")
            DataGridMultipleLink_To_Link.SelectFirstRow()
        End If
    End Sub
    Private Sub CtrlMM_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        Try

        Catch
            ' e.g. Control is not visible
        End Try

    End Sub
    ''' <summary>
    ''' Raised by the detail grid with a MultipleToLinkID for the new record. Only that ID and the
    ''' current group ID are set before AddNew. The grid is then refreshed the same way resetView
    ''' does it.
    ''' </summary>
    Private Sub DataGridMultipleLink_To_Link_AddNew(ByVal MultipleToLinkID As System.Guid) Handles DataGridMultipleLink_To_Link.AddNew
        Dim x As New Crm.ClsMultipleLink_To_Link
        x.MultipleToLinkID = MultipleToLinkID
        x.MultipleLinkID = DataGridMultipleLink.SelectValue
        x.AddNew()
        DataGridMultipleLink_To_Link.MultipleLink_To_Link.ResetList()
        DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID = '" & Trim(DataGridMultipleLink.SelectValue.ToString & "'"))
        DataGridMultipleLink_To_Link.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Moves the selected entry one place up by exchanging its Sequence value with the entry shown
    ''' just above it. A row must be selected, because dr is read without a check. Example: A
    ''' (Sequence 10) at index 0 and B (Sequence 20) at index 1, with B selected. B is written with
    ''' 10 and A with 20, and after the refresh the selection moves to index 0. Nothing happens when
    ''' the selected row is already first.
    ''' </summary>
    Sub CommandUp()

        Dim dr As DataRowView
        dr = DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedItem
        Dim RowIndex As Integer
        ' The index is captured now because resetView below puts the selection back on the first
        ' row.
        RowIndex = DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedIndex
        For i As Integer = 0 To DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1
            ' The row is found in the view by its MultipleToLinkID. i is its position there, and i
            ' - 1 is its upper neighbour.
            If DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i).Item("MultipleToLinkID") = dr.Item("MultipleToLinkID") Then
                If i <> 0 Then
                    Dim UpSequence As Long = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i).Item("Sequence")
                    Dim DowSequence As Long = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i - 1).Item("Sequence")

                    Dim idUp As Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i).Item("MultipleToLinkID")
                    Dim idDow As Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i - 1).Item("MultipleToLinkID")
                    Dim x As New Crm.ClsMultipleLink_To_Link
                    ' A single object is used for both records. The second Fetch reloads it with
                    ' the neighbour before the second Update, so the two writes must stay in this
                    ' order: fetch, set, update, then fetch again.
                    x.Fetch(idUp)
                    x.Sequence = DowSequence
                    x.Update()


                    x.Fetch(idDow)
                    x.Sequence = UpSequence
                    x.Update()

                    ' resetView reloads and selects the first row. SelectRow then puts the
                    ' selection on the moved entry's new position.
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(RowIndex - 1)
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of CommandUp that exchanges Sequence with the entry just below. Example: selected C
    ''' (Sequence 30) at index 2 and D (Sequence 40) at index 3. C is written with 40 and D with 30,
    ''' and the selection moves to index 3. Nothing happens when the selected row is already last in
    ''' the view.
    ''' </summary>
    Sub CommandDown()

        Dim dr As DataRowView
        dr = DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedItem
        Dim RowIndex As Integer
        RowIndex = DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedIndex
        For i As Integer = 0 To DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1
            If DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i).Item("MultipleToLinkID") = dr.Item("MultipleToLinkID") Then
                ' The last row has no lower neighbour, so the loop ends without any write.
                If i <> DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1 Then
                    Dim UpSequence As Long = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i).Item("Sequence")
                    Dim DowSequence As Long = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i + 1).Item("Sequence")

                    Dim idUp As Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i).Item("MultipleToLinkID")
                    Dim idDow As Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link(i + 1).Item("MultipleToLinkID")
                    Dim x As New Crm.ClsMultipleLink_To_Link
                    x.Fetch(idUp)
                    x.Sequence = DowSequence
                    x.Update()


                    x.Fetch(idDow)
                    x.Sequence = UpSequence
                    x.Update()

                    resetView()
                    ' The RowIndex captured before the refresh is used, plus one for the new
                    ' position.
                    DataGridMultipleLink_To_Link.SelectRow(RowIndex + 1)
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Adds an existing favorite to the selected group. The picker dialog is owned by this
    ''' control's window and blocks until it is closed. ReturnOk is true only when a favorite was
    ''' chosen. TypeLinkId 1 places the entry in the Favorites branch of the union query.
    ''' </summary>
    Private Sub BtnAddFavorites_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddFavorites.Click

        Dim x As New ScrFavoritesSelection()
        x.Favorites.GridEditInvisible()
        x.Owner = Window.GetWindow(Me)
        x.ShowDialog()


        If x.ReturnOk = True Then
            Dim y As New Crm.ClsMultipleLink_To_Link
            Dim f As New Crm.ClsFavorites
            f.Fetch(x.FavoriteID)

            y.ReferenceID = x.FavoriteID
            y.MultipleLinkID = DataGridMultipleLink.SelectValue
            y.TypeLinkId = 1
            y.AddNew()

            ' resetView selects the first row, and selectLastRow then moves the selection to the
            ' last row of the view.
            resetView()
            selectLastRow()

        End If

    End Sub

    ''' <summary>
    ''' Same flow as the favorites button, using the RSS feed picker. TypeLinkId 2 matches the
    ''' RssFeed branch of the query.
    ''' </summary>
    Private Sub BtnAddRssFeed_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddRssFeed.Click

        Dim x As New ScrRssFeedSelection()
        x.RssFeed.GridEditInvisible()
        x.Owner = Window.GetWindow(Me)
        x.ShowDialog()

        If x.ReturnOk = True Then
            Dim y As New Crm.ClsMultipleLink_To_Link
            Dim f As New Crm.ClsRssFeed
            f.Fetch(x.RssFeedID)

            y.ReferenceID = x.RssFeedID
            y.MultipleLinkID = DataGridMultipleLink.SelectValue
            y.TypeLinkId = 2
            y.AddNew()

            resetView()
            selectLastRow()

        End If
    End Sub

    ''' <summary>
    ''' Same flow, using the search robot picker. TypeLinkId 3 matches the SearchRobots branch.
    ''' </summary>
    Private Sub BtnAddSearchRobots_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddSearchRobots.Click


        Dim x As New ScrSearchRobotsSelection()
        x.SearchRobots.GridEditInvisible()
        x.Owner = Window.GetWindow(Me)
        x.ShowDialog()

        If x.ReturnOk = True Then
            Dim y As New Crm.ClsMultipleLink_To_Link
            Dim f As New Crm.ClsSearchRobots
            f.Fetch(x.SearchRobotsID)

            y.ReferenceID = x.SearchRobotsID
            y.MultipleLinkID = DataGridMultipleLink.SelectValue
            y.TypeLinkId = 3
            y.AddNew()

            resetView()
            selectLastRow()

        End If
    End Sub

    ''' <summary>
    ''' Same flow, using the map picker. TypeLinkId 4 matches the Map branch.
    ''' </summary>
    Private Sub BtnAddMap_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddMap.Click

        Dim x As New ScrMapSelection()
        x.Map.GridEditInvisible()
        x.Owner = Window.GetWindow(Me)
        x.ShowDialog()


        If x.ReturnOk = True Then
            Dim y As New Crm.ClsMultipleLink_To_Link
            Dim f As New Crm.ClsMap
            f.Fetch(x.MapID)

            y.ReferenceID = x.MapID
            y.MultipleLinkID = DataGridMultipleLink.SelectValue
            y.TypeLinkId = 4
            y.AddNew()

            resetView()
            selectLastRow()

        End If
    End Sub

    ''' <summary>
    ''' Same flow, using the multiple-search picker. The ID property is named MultipeSearchID, and
    ''' TypeLinkId 6 matches the MultipleSearch branch.
    ''' </summary>
    Private Sub BtnAddMultipleSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddMultipleSearch.Click

        Dim x As New ScrMultipleSearchSelection()
        x.MultipleSearch.GridEditInvisible()
        x.Owner = Window.GetWindow(Me)
        x.ShowDialog()


        If x.ReturnOk = True Then
            Dim y As New Crm.ClsMultipleLink_To_Link
            Dim f As New Crm.ClsMultipleSearch
            f.Fetch(x.MultipeSearchID)

            y.ReferenceID = x.MultipeSearchID
            y.MultipleLinkID = DataGridMultipleLink.SelectValue
            y.TypeLinkId = 6
            y.AddNew()

            resetView()
            selectLastRow()

        End If
    End Sub

    ''' <summary>
    ''' Same flow, using the cloud picker. TypeLinkId 5 matches the Clouds branch.
    ''' </summary>
    Private Sub BtnAddClouds_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddClouds.Click

        Dim x As New ScrCloudsSelection()
        x.Clouds.GridEditInvisible()
        x.Owner = Window.GetWindow(Me)
        x.ShowDialog()


        If x.ReturnOk = True Then
            Dim y As New Crm.ClsMultipleLink_To_Link
            Dim f As New Crm.ClsClouds
            f.Fetch(x.CloudID)

            y.ReferenceID = x.CloudID
            y.MultipleLinkID = DataGridMultipleLink.SelectValue
            y.TypeLinkId = 5
            y.AddNew()


            resetView()
            selectLastRow()

        End If
    End Sub

    ''' <summary>
    ''' Selects index Count - 1 of the detail view. With an empty view that index is -1, and any
    ''' exception SelectRow throws is swallowed here, so callers go on without a selection.
    ''' </summary>
    Public Function selectLastRow()
        Try
            DataGridMultipleLink_To_Link.SelectRow(DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Shared refresh after every change in this class. The list is reset, the filter is rebuilt
    ''' from the master grid's current group, and the first row is selected. Callers that need
    ''' another row must select it after this call.
    ''' </summary>
    Public Sub resetView()
        DataGridMultipleLink_To_Link.MultipleLink_To_Link.ResetList()
        DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID =  '" & Trim(DataGridMultipleLink.SelectValue.ToString & "'"))

        DataGridMultipleLink_To_Link.SelectFirstRow()

    End Sub
    ''' <summary>
    ''' Raised by the detail grid's delete command with the row to delete. The link record is loaded
    ''' by that row's MultipleToLinkID and deleted, and then the grid is refreshed.
    ''' </summary>
    Sub DeleteDetail(ByVal rv As System.Data.DataRowView) Handles DataGridMultipleLink_To_Link.Click_Delete
        Dim x As New Crm.ClsMultipleLink_To_Link
        x.Fetch(rv.Item("MultipleToLinkID"))
        x.Delete()
        resetView()
        Return
    End Sub
    ''' <summary>
    ''' Opens the edit screen for the item an entry points to, using the entry's ReferenceID. The
    ''' screen is chosen by the entry's TypeLinkID, using the same numbering as the union query.
    ''' </summary>
    Sub UpdateDetal(ByVal rv As System.Data.DataRowView) Handles DataGridMultipleLink_To_Link.Click_Update

        Dim row As Integer
        ' The selected row is saved before the dialog opens because resetView resets the
        ' selection. A successful edit can then put the selection back on that row.
        row = DataGridMultipleLink_To_Link.GetSelectedRows
        Dim vis As ScrFavoritesDetail
        Dim cls As Crm.ClsFavorites
        Dim vi As ScrRssFeedDetail
        Dim cl As Crm.ClsRssFeed
        Dim visR As ScrSearchRobotsDetail
        Dim clsR As Crm.ClsSearchRobots
        Dim vism As ScrMapDetail
        Dim clsm As Crm.ClsMap
        Dim vimu As ScrMultipleSearchDetail
        Dim climu As Crm.ClsMultipleSearch
        Dim c As Crm.ClsClouds
        Dim v As ScrCloudsDetail
        ' Every case follows the same pattern: give the screen a new business object, load the
        ' record with StatusUpdate, and show it modally. A Tag of "OK" after the dialog closes
        ' triggers the refresh and reselection. A TypeLinkID that no case covers falls through
        ' with no action.
        Select Case CInt(rv.Item("TypeLinkID"))
            Case Is = 1
                vis = New ScrFavoritesDetail
                cls = New Crm.ClsFavorites

                vis.Favorites = cls
                vis.StatusUpdate(rv.Item("ReferenceID"))
                vis.Owner = Window.GetWindow(Me)
                vis.ShowDialog()
                If vis.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(row)
                End If
                Return
            Case Is = 2
                vi = New ScrRssFeedDetail
                cl = New Crm.ClsRssFeed

                vi.RssFeed = cl
                vi.StatusUpdate(rv.Item("ReferenceID"))
                vi.Owner = Window.GetWindow(Me)
                vi.ShowDialog()
                If vi.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(row)
                End If
                Return
            Case Is = 3
                visR = New ScrSearchRobotsDetail
                clsR = New Crm.ClsSearchRobots

                visR.SearchRobots = clsR
                visR.StatusUpdate(rv.Item("ReferenceID"))
                visR.Owner = Window.GetWindow(Me)
                visR.ShowDialog()
                If visR.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(row)
                End If
                Return
            Case Is = 4
                vism = New ScrMapDetail
                clsm = New Crm.ClsMap

                vism.Map = clsm
                vism.StatusUpdate(rv.Item("ReferenceID"))
                vism.Owner = Window.GetWindow(Me)
                vism.ShowDialog()
                If vism.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(row)
                End If
                Return
            Case Is = 6
                vimu = New ScrMultipleSearchDetail
                climu = New Crm.ClsMultipleSearch

                vimu.MultipleSearch = climu
                vimu.StatusUpdate(rv.Item("ReferenceID"))
                vimu.Owner = Window.GetWindow(Me)
                vimu.ShowDialog()
                If vimu.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(row)
                End If
                Return
            Case Is = 5
                v = New ScrCloudsDetail
                c = New Crm.ClsClouds

                v.Clouds = c
                v.StatusUpdate(rv.Item("ReferenceID"))
                v.Owner = Window.GetWindow(Me)
                v.ShowDialog()
                If v.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(row)
                End If
                Return
        End Select

    End Sub
    ''' <summary>
    ''' Raised by the detail grid's add command. The user first picks an item type, then creates a
    ''' new item of that type in its detail screen, and the new item is linked to the current group.
    ''' </summary>
    Sub AddnewDetail() Handles DataGridMultipleLink_To_Link.Click_AddNew

        ' The options are shown in the order they are added. options.SelectIndex is a position in
        ' this list, not a TypeLinkId, so reordering the items requires the same change in the
        ' Select Case below.
        Dim options As New NorviTia.options

        Dim item1 As New NorviTia.ClsOptionsDialog
        item1.Item = "Favorites"
        item1.IconFile = "link"
        options.lstOptions.Add(item1)


        Dim item2 As New NorviTia.ClsOptionsDialog
        item2.Item = "RssFeed"
        item2.IconFile = "news"
        options.lstOptions.Add(item2)

        Dim item3 As New NorviTia.ClsOptionsDialog
        item3.Item = "SearchRobot"
        item3.IconFile = "search"
        options.lstOptions.Add(item3)

        Dim item4 As New NorviTia.ClsOptionsDialog
        item4.Item = "Folder"
        item4.IconFile = "folder"
        options.lstOptions.Add(item4)

        Dim item5 As New NorviTia.ClsOptionsDialog
        item5.Item = "Search Plus"
        item5.IconFile = "searchplus"
        options.lstOptions.Add(item5)


        Dim item6 As New NorviTia.ClsOptionsDialog
        item6.Item = "Cloud"
        item6.IconFile = "Clouds"
        options.lstOptions.Add(item6)


        options.Fill()
        options.Owner = Window.GetWindow(Me)
        options.ShowDialog()
        ' A SelectIndex of -1 means nothing was picked, so nothing is created.
        If options.SelectIndex = -1 Then
            Exit Sub
        End If

        Dim P As New Crm.ClsGroups
        Dim G As Guid = P.GetDefaultID


        ' Positions map to TypeLinkId as follows: 0 gives 1 (favorite), 1 gives 2 (RSS feed), 2
        ' gives 3 (search robot), 3 gives 4 ("Folder", a map), 4 gives 6 ("Search Plus", a
        ' multiple search) and 5 gives 5 (cloud). Positions and IDs diverge from position 3 on.
        Select Case options.SelectIndex
            Case 0
                ' StatusAddNew opens the screen in create mode. After the screen saves and sets
                ' Tag to "OK", the ID of the new favorite is read back from the screen and used as
                ' the entry's ReferenceID.
                Dim Y2 As ScrFavoritesDetail = New ScrFavoritesDetail
                Dim X2 As Crm.ClsFavorites = New Crm.ClsFavorites()

                Y2.Favorites = X2
                Y2.StatusAddNew()
                Y2.Owner = Window.GetWindow(Me)

                Y2.ShowDialog()

                If Y2.Tag = "OK" Then
                    Dim y1 As New Crm.ClsMultipleLink_To_Link

                    y1.ReferenceID = Y2.FavoriteID

                    y1.MultipleLinkID = DataGridMultipleLink.SelectValue
                    y1.TypeLinkId = 1
                    y1.AddNew()
                    resetView()
                End If
            Case 1
                ' Same create-then-link flow for an RSS feed, with TypeLinkId 2.
                Dim Y As ScrRssFeedDetail = New ScrRssFeedDetail
                Dim X As Crm.ClsRssFeed = New Crm.ClsRssFeed
                Y.RssFeed = X
                Y.StatusAddNew()
                Y.Owner = Window.GetWindow(Me)
                Y.ShowDialog()

                If Y.Tag = "OK" Then
                    Dim y1 As New Crm.ClsMultipleLink_To_Link

                    y1.ReferenceID = Y.RssFeedID

                    y1.MultipleLinkID = DataGridMultipleLink.SelectValue
                    y1.TypeLinkId = 2
                    y1.AddNew()
                    resetView()
                End If
            Case 2
                ' Same flow for a search robot, with TypeLinkId 3.
                Dim Y As ScrSearchRobotsDetail = New ScrSearchRobotsDetail
                Dim X As Crm.ClsSearchRobots = New Crm.ClsSearchRobots
                Y.SearchRobots = X
                Y.StatusAddNew()
                Y.Owner = Window.GetWindow(Me)
                Y.ShowDialog()

                If Y.Tag = "OK" Then
                    Dim y1 As New Crm.ClsMultipleLink_To_Link

                    y1.ReferenceID = Y.SearchRobotsID

                    y1.MultipleLinkID = DataGridMultipleLink.SelectValue
                    y1.TypeLinkId = 3
                    y1.AddNew()
                    resetView()
                End If
            Case 3
                ' Same flow for the "Folder" option, which creates a map and links it with
                ' TypeLinkId 4.
                Dim Y As ScrMapDetail = New ScrMapDetail
                Dim X As Crm.ClsMap = New Crm.ClsMap
                Y.Map = X
                Y.StatusAddNew()
                Y.Owner = Window.GetWindow(Me)
                Y.ShowDialog()

                If Y.Tag = "OK" Then
                    Dim y1 As New Crm.ClsMultipleLink_To_Link

                    y1.ReferenceID = Y.MapID

                    y1.MultipleLinkID = DataGridMultipleLink.SelectValue
                    y1.TypeLinkId = 4
                    y1.AddNew()
                    resetView()
                End If
            Case 4
                ' Same flow for the "Search Plus" option, which creates a multiple search and
                ' links it with TypeLinkId 6.
                Dim Y As ScrMultipleSearchDetail = New ScrMultipleSearchDetail
                Dim X As Crm.ClsMultipleSearch = New Crm.ClsMultipleSearch
                Y.MultipleSearch = X
                Y.StatusAddNew()
                Y.Owner = Window.GetWindow(Me)
                Y.ShowDialog()

                If Y.Tag = "OK" Then
                    Dim y1 As New Crm.ClsMultipleLink_To_Link

                    y1.ReferenceID = Y.MultipeSearchID

                    y1.MultipleLinkID = DataGridMultipleLink.SelectValue
                    y1.TypeLinkId = 6
                    y1.AddNew()
                    resetView()
                End If
            Case 5
                ' Same flow for a cloud, with TypeLinkId 5. As in the other cases, resetView
                ' leaves the first row selected afterwards.
                Dim Y As ScrCloudsDetail = New ScrCloudsDetail
                Dim X As Crm.ClsClouds = New Crm.ClsClouds
                Y.Clouds = X
                Y.StatusAddNew()
                Y.Owner = Window.GetWindow(Me)
                Y.ShowDialog()

                If Y.Tag = "OK" Then
                    Dim y1 As New Crm.ClsMultipleLink_To_Link

                    y1.ReferenceID = Y.CloudID

                    y1.MultipleLinkID = DataGridMultipleLink.SelectValue
                    y1.TypeLinkId = 5
                    y1.AddNew()
                    resetView()
                End If
        End Select

    End Sub
End Class
