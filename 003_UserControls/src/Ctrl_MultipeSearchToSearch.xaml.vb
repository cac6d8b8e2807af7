' Links each multiple-search record to an ordered list of searches, and lets the user add, remove
' and reorder those links. A master grid lists multiple searches, and a detail grid lists searches
' joined to their link rows. Selecting a master row refilters the detail grid to that master's ID.
' Add, remove and the up/down commands each write Crm.ClsMultipleSearch_To_Search link records and
' then reset and refilter the detail list, so it shows the stored state. Order is kept in each
' link's Sequence column and is changed by swapping values between neighbouring rows.
Imports System.Windows.Controls

Partial Public Class Ctrl_MultipeSearchToSearch
    Inherits UserControl
    Private _IdealHeight As Integer
    Public Property IdealHeight() As Integer
        Get
            Return _IdealHeight
        End Get
        Set(ByVal value As Integer)
            _IdealHeight = value
        End Set
    End Property


    Private _IdealWidht As Integer
    Public Property IdealWidht() As Integer
        Get
            Return _IdealWidht
        End Get
        Set(ByVal value As Integer)
            _IdealWidht = value
        End Set
    End Property

    Public Sub New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim clsMultipleSearch As New Crm.ClsMultipleSearch
        DataGridMultipleSearch.MultipleSearch = clsMultipleSearch

        Dim clsSearch As New Crm.ClsSearch
        ' The join brings in the link-table columns (MultipeSearchID, Sequence,
        ' MultipleSearch_To_SearchID) that the filters and reordering below read, and the alias
        ' gives the result a SearchID column taken from Search.
        clsSearch.SqlSpecial = "SELECT Search.SearchID  As SearchID, * FROM Search INNER JOIN MultipleSearch_To_Search ON Search.SearchID = MultipleSearch_To_Search.SearchID"
        DataGridSearch.Search = clsSearch

        DataGridMultipleSearch.BindData()
        DataGridMultipleSearch.SelectFirstRow()

        ' The detail grid is bound unfiltered here; it is narrowed to one master only when the
        ' selection handler runs.
        DataGridSearch.BindData()

    End Sub

    ''' <summary>
    ''' The Guid argument is not read; the master grid's current SelectValue drives both the filter
    ''' and the default value stored under the key DataGridSearch.
    ''' </summary>
    Private Sub DataGridMultipleSearch_SelectionChanged(ByVal PersonID As System.Guid) Handles DataGridMultipleSearch.SelectionChanged

        DataGridSearch.BindDataFilter(" MultipeSearchID =  '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")

        DataGridSearch.SelectFirstRow()

        DataGridSearch.DefaulValues("DataGridSearch") = Trim(DataGridMultipleSearch.SelectValue.ToString)

    End Sub


    ''' <summary>
    ''' ShowDialog blocks, so ReturnOk and SearchID are read only after the picker closes; nothing
    ''' is written if it did not return OK.
    ''' </summary>
    Private Sub BtnAddSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddSearch.Click

        Dim WdwSearch As New ScrSearchSelection
        WdwSearch.Search.GridEditInvisible()

        ' Setting Owner ties the modal picker to the window that hosts this control.
        WdwSearch.Owner = Windows.Window.GetWindow(Me)
        WdwSearch.ShowDialog()

        If WdwSearch.ReturnOk Then

            Dim ClsMultipleSearch As New Crm.ClsMultipleSearch_To_Search
            ClsMultipleSearch.SearchID = WdwSearch.SearchID
            ClsMultipleSearch.MultipeSearchID = DataGridMultipleSearch.SelectValue
            ' The new link pairs the picked search with the currently selected master.
            ClsMultipleSearch.AddNew()

            DataGridSearch.Search.ResetList()
            DataGridSearch.BindDataFilter(" MultipeSearchID = '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
            DataGridSearch.SelectFirstRow()
            ' Selects the last row of the reloaded view, index Count - 1, for example index 3 when
            ' four links are shown.
            DataGridSearch.SelectRow(DataGridSearch.DvwSearch.Count - 1)

        End If

    End Sub
    ''' <summary>
    ''' Looks up the link row that joins the selected search to the selected master, using {guid
    ''' {...}} literals in the filter, and deletes it by its MultipleSearch_To_SearchID. If no link
    ''' row matches, nothing changes.
    ''' </summary>
    Private Sub BtnRemoveSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRemoveSearch.Click

        Dim idSearch As Guid
        Dim idMultiple As Guid
        Dim cls As Crm.ClsMultipleSearch_To_Search
        Dim DvwSearchToMultiple As DataView

        idSearch = DataGridSearch.SelectValue

        idMultiple = DataGridMultipleSearch.SelectValue
        cls = New Crm.ClsMultipleSearch_To_Search
        DvwSearchToMultiple = cls.GetListMultipleSearch_To_Search("SearchID  =   {guid {" & idSearch.ToString & "}}" & " And  " & "MultipeSearchID  = {guid {" & idMultiple.ToString & "}}")

        If DvwSearchToMultiple.Count > 0 Then

            ' Only the first matching link row is fetched and deleted.
            cls.Fetch(DvwSearchToMultiple.Item(0)("MultipleSearch_To_SearchID"))
            cls.Delete()

            DataGridSearch.Search.ResetList()
            DataGridSearch.BindDataFilter(" MultipeSearchID =  '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
            DataGridSearch.SelectFirstRow()
        End If

    End Sub

    Private Sub CtrlMM_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    ''' <summary>
    ''' Same write-and-reload path as the add button, but the SearchID comes from the detail grid's
    ''' AddNew event.
    ''' </summary>
    Private Sub DataGridSearch_AddNew(ByVal SearchID As System.Guid) Handles DataGridSearch.AddNew

        Dim ClsMultipleSearch As New Crm.ClsMultipleSearch_To_Search
        ClsMultipleSearch.SearchID = SearchID
        ClsMultipleSearch.MultipeSearchID = DataGridMultipleSearch.SelectValue
        ClsMultipleSearch.AddNew()

        DataGridSearch.Search.ResetList()
        DataGridSearch.BindDataFilter(" MultipeSearchID = '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
        DataGridSearch.SelectFirstRow()

    End Sub

    ''' <summary>
    ''' Finds the selected item in DvwSearch by its link ID; row 0 is excluded, so the top item
    ''' cannot move up. Sequence values are swapped with the row above: with Sequence 10 at index 0
    ''' and 20 at index 1, moving index 1 up stores 10 on it and 20 on the other row. After sorting
    ''' by Sequence it sits at index 0, which SelectRow(Index - 1) then selects.
    ''' </summary>
    Public Sub CommandUp()

        Dim rowView As System.Data.DataRowView
        Dim Row As Integer
        rowView = DataGridSearch.LstSearch.SelectedItem
        Dim Index As Integer = DataGridSearch.LstSearch.SelectedIndex


        For Row = 0 To DataGridSearch.DvwSearch.Count - 1
            If DataGridSearch.DvwSearch.Item(Row)("MultipleSearch_To_SearchID") = rowView("MultipleSearch_To_SearchID") AndAlso Row <> 0 Then
                Dim ClsActual As Crm.ClsMultipleSearch_To_Search
                Dim Seq1 As Long
                Dim Seq2 As Long
                Dim ID1 As System.Guid
                Dim ID2 As System.Guid
                Seq1 = DataGridSearch.DvwSearch.Item(Row)("Sequence")
                Seq2 = DataGridSearch.DvwSearch.Item(Row - 1)("Sequence")

                ID1 = DataGridSearch.DvwSearch.Item(Row)("MultipleSearch_To_SearchID")
                ID2 = DataGridSearch.DvwSearch.Item(Row - 1)("MultipleSearch_To_SearchID")



                ' One instance is reused: fetch, set Sequence and update, first for the moved row,
                ' then for its neighbour.
                ClsActual = New Crm.ClsMultipleSearch_To_Search
                ClsActual.Fetch(ID1)
                ClsActual.Sequence = Seq2
                ClsActual.Update()

                ClsActual.Fetch(ID2)
                ClsActual.Sequence = Seq1
                ClsActual.Update()

                ' Passing False keeps resetView from selecting the first row, so the selection can
                ' follow the moved item.
                resetView(False)
                DataGridSearch.SelectRow(Index - 1)

                Exit For
            End If
        Next Row

    End Sub
    ''' <summary>
    ''' Mirror of CommandUp: the last row is excluded, Sequence is swapped with the row below, and
    ''' the item is reselected at Index + 1.
    ''' </summary>
    Public Sub CommandDown()

        Dim rowView As System.Data.DataRowView
        Dim Row As Integer
        rowView = DataGridSearch.LstSearch.SelectedItem
        Dim Index As Integer = DataGridSearch.LstSearch.SelectedIndex


        For Row = 0 To DataGridSearch.DvwSearch.Count - 1
            If DataGridSearch.DvwSearch.Item(Row)("MultipleSearch_To_SearchID") = rowView("MultipleSearch_To_SearchID") AndAlso Row <> DataGridSearch.DvwSearch.Count - 1 Then
                Dim ClsActual As Crm.ClsMultipleSearch_To_Search
                Dim Seq1 As Long
                Dim Seq2 As Long
                Dim ID1 As System.Guid
                Dim ID2 As System.Guid

                Seq1 = DataGridSearch.DvwSearch.Item(Row)("Sequence")
                Seq2 = DataGridSearch.DvwSearch.Item(Row + 1)("Sequence")

                ID1 = DataGridSearch.DvwSearch.Item(Row)("MultipleSearch_To_SearchID")
                ID2 = DataGridSearch.DvwSearch.Item(Row + 1)("MultipleSearch_To_SearchID")

                ClsActual = New Crm.ClsMultipleSearch_To_Search
                ClsActual.Fetch(ID1)
                ClsActual.Sequence = Seq2
                ClsActual.Update()

                ClsActual.Fetch(ID2)
                ClsActual.Sequence = Seq1
                ClsActual.Update()

                resetView(False)
                DataGridSearch.SelectRow(Index + 1)

                Exit For
            End If
        Next Row

    End Sub

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click

        CommandUp()
    End Sub

    ''' <summary>
    ''' Shared reload for the reorder commands: reset the list, filter to the selected master, then
    ''' sort by Sequence so row order matches the stored order.
    ''' </summary>
    Sub resetView(ByVal SelectFirst As Boolean)
        DataGridSearch.Search.ResetList()

        DataGridSearch.BindDataFilter(" MultipeSearchID =  '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
        DataGridSearch.DvwSearch.Sort = "Sequence"

        If (SelectFirst) Then
            DataGridSearch.SelectFirstRow()
        End If
    End Sub


End Class
