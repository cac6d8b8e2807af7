Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Globalization

''' <summary>
''' Keeps an ordered list of search-criterion rows. It lays them out, together with a toolbar of
''' buttons, on a WPF Grid. It also joins the rows into one condition string, which the SQL property
''' returns. Buttons and per-row events call back into this class, and the host is notified through
''' the public events.
''' </summary>
Public Class ClsFieldsSearchActionCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Raised at the end of every BuildScreen call, including the early exit for an empty list, so
    ''' the host can resize around the rebuilt grid.
    ''' </summary>
    Public Event ResizePanel()
    ''' <summary>
    ''' Raised by the Search button, and also by Clear after the grid has been rebuilt with no
    ''' criteria.
    ''' </summary>
    Public Event SearchClick()
    Public Event HideClick()

    ''' <summary>
    ''' Toolbar buttons shared by every rebuild. InitValues sets their icon content again on each
    ''' call, and BuildHeader places them in the top row.
    ''' </summary>
    Public WithEvents LnkAddCriteria As New Button
    Public WithEvents LnkSearchNow As New Button
    Public WithEvents LnkClearAll As New Button
    Public WithEvents LnkHide As New Button

    ''' <summary>
    ''' Their enabled state is driven by statusSearchButton.
    ''' </summary>
    Public WithEvents LnkSave As New Button
    Public WithEvents LnkSaveAs As New Button
    Public WithEvents LnkDelete As New Button

    ''' <summary>
    ''' Target grid for every layout method. It must be assigned, either through the Pnl property or
    ''' BuildScreen(Pnl), before any build call.
    ''' </summary>
    Private _Pnl As New Grid
    ''' <summary>
    ''' Set True by BuildScreen and False by the Close button. statusSearchButton uses it to decide
    ''' whether Save As is enabled.
    ''' </summary>
    Private _ScreenOpen As Boolean
    Private _Sql As String
    Private _TwoRow As Integer
    ''' <summary>
    ''' A single toolbar panel reused across rebuilds. BuildHeader empties it before adding the
    ''' buttons again.
    ''' </summary>
    Private StPanel As New StackPanel
    ''' <summary>
    ''' AddCriteria and MakeFirst read Item(0), so this collection needs at least one field before
    ''' either is called.
    ''' </summary>
    Private _AllFields As New ClsFieldsSearchCollection
    Private _QueryName As String
    Private _RelatedScreen As String

    ''' <summary>
    ''' Adds a row and then rebuilds at once, so the new row appears.
    ''' </summary>
    Private Sub LnkAddCriteriaEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkAddCriteria.Click
        AddCriteria()
        BuildScreen()
    End Sub
    Private Sub SearchNow(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkSearchNow.Click
        RaiseEvent SearchClick()
    End Sub
    ''' <summary>
    ''' Removing through Remove also detaches this row's handlers. The rebuild then closes the gap
    ''' it leaves in the layout.
    ''' </summary>
    Private Sub EventHandlerDeleteMethod(ByVal sender As ClsFieldsSearchAction, ByVal e As EventArgs)
        Remove(sender)
        BuildScreen()
    End Sub

    ''' <summary>
    ''' Only adds the row. It is not drawn until the next BuildScreen call.
    ''' </summary>
    Private Sub EventHandlerAddMethod(ByVal sender As ClsFieldsSearchAction, ByVal e As EventArgs)
        AddCriteria()
    End Sub

    ''' <summary>
    ''' New rows default to the first available field, and their field combo is set to its first
    ''' entry.
    ''' </summary>
    Public Sub AddCriteria()
        Dim objFieldsSearchAction As New ClsFieldsSearchAction


        objFieldsSearchAction.Field = AllFields.Item(0)
        objFieldsSearchAction.CmbFields.SelectedIndex = 0
        Add(objFieldsSearchAction)
    End Sub

    ''' <summary>
    ''' Each row receives the shared field list. Its Add and Delete events are wired here, and
    ''' Remove unwires the same handlers.
    ''' </summary>
    Public Sub Add(ByVal ClsFieldsSearch As ClsFieldsSearchAction)
        ClsFieldsSearch.AllFields = AllFields
        AddHandler ClsFieldsSearch.AddClick, AddressOf EventHandlerAddMethod
        AddHandler ClsFieldsSearch.DeleteClick, AddressOf EventHandlerDeleteMethod
        List.Add(ClsFieldsSearch)
    End Sub
    Public Sub Remove(ByVal value As ClsFieldsSearchAction)
        RemoveHandler value.AddClick, AddressOf EventHandlerAddMethod
        RemoveHandler value.DeleteClick, AddressOf EventHandlerDeleteMethod
        List.Remove(value)
    End Sub
    ''' <summary>
    ''' List holds Object, so the getter converts the stored item back to ClsFieldsSearchAction on
    ''' return.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As ClsFieldsSearchAction
        Get
            Return List(Index)
        End Get
        Set(ByVal value As ClsFieldsSearchAction)
            List(Index) = value
        End Set
    End Property
    Property Pnl() As Grid
        Get

            Return _Pnl
        End Get
        Set(ByVal value As Grid)
            _Pnl = value
        End Set
    End Property
    Property ScreenOpen() As Boolean
        Get
            Return _ScreenOpen
        End Get
        Set(ByVal value As Boolean)
            _ScreenOpen = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the grid first because every later layout step reads Pnl.
    ''' </summary>
    Public Sub BuildScreen(ByVal Pnl As Grid)
        _Pnl = Pnl
        BuildScreen()
    End Sub

    ''' <summary>
    ''' Does the same as AddCriteria, except that the row's field combo selection is left as it is.
    ''' </summary>
    Public Sub MakeFirst()
        Dim objFieldsSearchAction As New ClsFieldsSearchAction

        objFieldsSearchAction.Field = AllFields.Item(0)
        Add(objFieldsSearchAction)

    End Sub
    ''' <summary>
    ''' Seeds one default row, then renders everything into the given panel.
    ''' </summary>
    Public Sub BuildScreenFirst(ByVal Pnl As Panel)
        MakeFirst()
        BuildScreen(Pnl)
    End Sub

    ''' <summary>
    ''' Builds a horizontal panel holding a 15x15 icon, loaded from the relative path
    ''' Resources/&lt;IconFile&gt;.png, followed by the caption text. The caller assigns the
    ''' returned panel as button content.
    ''' </summary>
    Public Function BuildButton(ByVal bt As Button, ByVal IconFile As String, ByVal txt As String)

        Dim panel1 = New StackPanel()
        panel1.Orientation = Orientation.Horizontal

        Dim Tmp As Image = New Image()
        Tmp.Height = 15
        Tmp.Width = 15
        Tmp.Margin = New Thickness(2)
        Tmp.HorizontalAlignment = Windows.HorizontalAlignment.Left
        Tmp.Stretch = Media.Stretch.Fill

        Dim bi As BitmapImage = New BitmapImage(New Uri("./Resources/" & IconFile & ".png", UriKind.Relative))
        Tmp.Source = bi

        Dim t = New TextBlock()

        t.Text = txt
        panel1.Children.Add(Tmp)
        panel1.Children.Add(t)

        Return panel1
    End Function
    ''' <summary>
    ''' Called on every BuildScreen, so each button gets freshly built icon content each time the
    ''' screen is rebuilt.
    ''' </summary>
    Sub InitValues()

        LnkAddCriteria.Content = BuildButton(LnkAddCriteria, "Add", "Add")
        LnkSearchNow.Content = BuildButton(LnkSearchNow, "SearchDocument", "Search")
        LnkClearAll.Content = BuildButton(LnkClearAll, "Clear", "Clear")
        LnkHide.Content = BuildButton(LnkHide, "Close", "Close")

        LnkSaveAs.Content = BuildButton(LnkSaveAs, "SaveAs", "Save As")
        LnkDelete.Content = BuildButton(LnkDelete, "Delete", "Delete")
        LnkSave.Content = BuildButton(LnkSave, "Save", "Save")

    End Sub

    ''' <summary>
    ''' Reading this regenerates the string from the current rows each time, so any value assigned
    ''' through the setter is replaced on the next read.
    ''' </summary>
    Property SQL() As String
        Get
            _Sql = BuildSql()
            Return _Sql
        End Get
        Set(ByVal value As String)
            _Sql = value
        End Set

    End Property

    ''' <summary>
    ''' Fields with a value list use the combo box. For the ComboBoxField type the selected
    ''' ClsTextID's ID is returned; for other types the combo's visible text is returned. Fields
    ''' without a value list use the text box. With no combo selection, SelectdItem is Nothing and
    ''' reading it throws.
    ''' </summary>
    Public Function GetText(ByVal objAction As ClsFieldsSearchAction) As String

        If objAction.Field.HasValueList Then
            Select Case objAction.Field.TypeField
                Case ETypeField.ComboBoxField

                    Dim SelectdItem As ClsTextID = objAction.CmbValue.SelectedItem
                    Dim txt As String

                    txt = SelectdItem.Text
                    txt = SelectdItem.ID
                    Return txt
                Case Else
                    Return objAction.CmbValue.Text
            End Select
        Else
            Return objAction.txtValue.Text
        End If


    End Function

    ''' <summary>
    ''' Emits one clause per row in list order: the field name, a space, then the condition text
    ''' followed directly by the formatted value. Clauses are joined by the previous row's trailing
    ''' conjunction. For example, rows (Name, Like, ab, And) and (Age, &gt;, 5) give: Name
    ''' Like'%ab%' And Age &gt;5.
    ''' </summary>
    Private Function BuildSql() As String
        Dim SqlSearch As String = ""
        Dim objFieldsSearchAction As New ClsFieldsSearchAction


        For c As Integer = 0 To (Me.Count - 1)

            objFieldsSearchAction = Me.List.Item(c)

            Select Case objFieldsSearchAction.Field.TypeField

                ' SelectedIndex times -1 turns the boolean combo index into a numeric literal.
                ' Index 1 gives -1 and index 0 gives 0.
                Case ETypeField.BooleanField

                    SqlSearch = SqlSearch + (getNameFromCaption(objFieldsSearchAction.CmbFields.Text) + " " + objFieldsSearchAction.CmbCondition.Text + (objFieldsSearchAction.CmbValue.SelectedIndex * -1).ToString)

                Case ETypeField.NummericField
                    ' The value is normalised to invariant form. Unparsable input throws a
                    ' FormatException out of the SQL getter.
                    SqlSearch = SqlSearch + (getNameFromCaption(objFieldsSearchAction.CmbFields.Text) + " " + objFieldsSearchAction.CmbCondition.Text + FormatNumericValue(objFieldsSearchAction.txtValue.Text))

                Case ETypeField.DateField

                    ' Date literals are wrapped in # delimiters around the invariant text produced
                    ' by FormatDateValue.
                    SqlSearch = SqlSearch + (getNameFromCaption(objFieldsSearchAction.CmbFields.Text) + " " + objFieldsSearchAction.CmbCondition.Text + "#" + FormatDateValue(objFieldsSearchAction.DateValue.Text) + "#")
                Case ETypeField.TextField
                    ' For Like the value is wrapped in %, and embedded single quotes are doubled.
                    ' For example, O'Neil becomes '%O''Neil%'.
                    Dim Likes As String = ""

                    If objFieldsSearchAction.CmbCondition.Text = "Like" Then
                        Likes = "%"
                    End If

                    SqlSearch = SqlSearch + (getNameFromCaption(objFieldsSearchAction.CmbFields.Text) + " " + objFieldsSearchAction.CmbCondition.Text + "'" + Likes + Replace(GetText(objFieldsSearchAction), "'", "''") + Likes + "'")

                Case ETypeField.ComboBoxField

                    ' GUID IDs are written in {guid {...}} escape form. Other IDs are concatenated
                    ' unquoted.
                    If IsGuid(GetText(objFieldsSearchAction)) Then
                        SqlSearch = SqlSearch + (getNameFromCaption(objFieldsSearchAction.CmbFields.Text) + " " + objFieldsSearchAction.CmbCondition.Text + " {guid {" + GetText(objFieldsSearchAction) + "}}")

                    Else
                        SqlSearch = SqlSearch + (getNameFromCaption(objFieldsSearchAction.CmbFields.Text) + " " + objFieldsSearchAction.CmbCondition.Text + GetText(objFieldsSearchAction))

                    End If


            End Select

            ' The conjunction is added only between clauses, never after the last one.
            If c <> (Me.Count - 1) Then
                SqlSearch = SqlSearch & " " & objFieldsSearchAction.CmbConditionAfter.Text & " "

            End If


        Next

        Return SqlSearch
    End Function

    ''' <summary>
    ''' Parsing uses NumberStyles.Float with the invariant culture. For example, 1.5e3 yields 1500,
    ''' while 1,5 fails because thousands separators are not allowed and the decimal mark must be a
    ''' dot.
    ''' </summary>
    Private Function FormatNumericValue(ByVal value As String) As String
        Dim number As Decimal
        If Not Decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
            Throw New FormatException("Invalid numeric search value: " & value)
        End If
        Return number.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Input is parsed in the current UI culture but emitted as invariant MM/dd/yyyy HH:mm:ss.
    ''' Values that are Nothing, unparsable, or that contain # or ' are rejected with a
    ''' FormatException.
    ''' </summary>
    Private Function FormatDateValue(ByVal value As String) As String
        Dim parsed As DateTime
        If value Is Nothing OrElse Not DateTime.TryParse(value, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) OrElse value.IndexOfAny(New Char() {"#"c, "'"c}) >= 0 Then
            Throw New FormatException("Invalid date search value: " & value)
        End If
        Return parsed.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Any exception from the Guid constructor, including one for Nothing or a badly formed string,
    ''' yields False. The result is returned as Object.
    ''' </summary>
    Function IsGuid(ByVal strGuid As String)
        Try
            Dim ParsedGuid = New Guid(strGuid)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A linear search by display caption that returns the first matching field's Name. If nothing
    ''' matches it returns "", and the clause then begins with a bare space.
    ''' </summary>
    Function getNameFromCaption(ByVal caption As String)
        For c As Integer = 0 To (Me.AllFields.Count - 1)
            If Me.AllFields.Item(c).Caption = caption Then
                Return Me.AllFields.Item(c).Name
            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' Removes children from last to first so indices stay valid. Row and column definitions are
    ''' left in place.
    ''' </summary>
    Public Sub ClearGrid()
        Dim c As Integer

        For c = (Pnl.Children.Count - 1) To 0 Step -1
            Pnl.Children.Remove(Pnl.Children.Item(c))

        Next
    End Sub
    ''' <summary>
    ''' Columns are created only while the grid has none, so later rebuilds keep the first set. In
    ''' two-row mode the width list is added twice. For example, five widths give ten columns, one
    ''' block for each criterion slot sharing a grid row.
    ''' </summary>
    Public Sub GridColumsWidth()
        Dim PosElem As Integer = 1
        Dim d As Integer

        If Pnl.ColumnDefinitions.Count = 0 Then
            If TwoRow Then
                PosElem = 2
            End If

            For c As Integer = 1 To PosElem

                For d = 0 To ClsLayout.Width_ColumnDefinition.Count - 1

                    Dim objcolDef As New ColumnDefinition()
                    objcolDef.Width = New GridLength(CInt(ClsLayout.Width_ColumnDefinition.Item(d)))

                    Pnl.ColumnDefinitions.Add(objcolDef)
                Next d
            Next c
        End If
    End Sub
    ''' <summary>
    ''' Adds at most one row definition per call. This is enough because BuildScreen places rows in
    ''' increasing order starting at 0. ClearGrid never removes row definitions.
    ''' </summary>
    Sub PnlControlsAdd(ByVal El As UIElement, ByVal Col As Integer, ByVal Row As Integer, ByVal ColumnSpan As Integer)

        If Pnl.RowDefinitions.Count - 1 < Row Then

            Dim objRowDefinition As New RowDefinition()
            Pnl.RowDefinitions.Add(objRowDefinition)
        End If
        Pnl.Children.Add(El)
        Grid.SetColumn(El, Col)
        Grid.SetRow(El, Row)
        Grid.SetColumnSpan(El, ColumnSpan)

    End Sub

    Sub PnlControlsAdd(ByVal El As UIElement, ByVal Col As Integer, ByVal Row As Integer)

        PnlControlsAdd(El, Col, Row, ColumnSpan:=1)

    End Sub

    Property TwoRow() As Boolean
        Get

            Return _TwoRow
        End Get
        Set(ByVal value As Boolean)
            _TwoRow = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters. The grid is cleared and its columns ensured before the toolbar takes row
    ''' 0, and only then are the criteria placed from row 1 down. TwoRow is forced True on every
    ''' build.
    ''' </summary>
    Public Sub BuildScreen()
        Dim objFieldsSearchAction As ClsFieldsSearchAction
        Dim Col As Integer = 0
        Dim MovCol As Integer = 0

        TwoRow = True


        ScreenOpen = True
        InitValues()
        ClearGrid()
        GridColumsWidth()


        If Count = 0 Then
            BuildHeader()
            RaiseEvent ResizePanel()
            Exit Sub
        End If

        BuildHeader()

        objFieldsSearchAction = New ClsFieldsSearchAction
        Col = 0
        MovCol = 0

        For c As Integer = 0 To (Count - 1)

            ' In two-row mode, even indices start a new grid row at column 0 and odd indices share
            ' that row starting at column 5. For example, three criteria give c0 at row 1 columns
            ' 0-4, c1 at row 1 columns 5-9, and c2 at row 2 columns 0-4.
            If TwoRow Then

                If c Mod 2 = 0 Then
                    MovCol = 0
                    Col = Col + 1
                Else
                    MovCol = 5
                End If
            Else
                MovCol = 0
                Col = Col + 1
            End If

            objFieldsSearchAction = List.Item(c)


            ' Widths are reapplied from ClsLayout on every rebuild, so changes there take effect
            ' at the next BuildScreen.
            objFieldsSearchAction.CmbFields.Width = ClsLayout.width_Fields
            objFieldsSearchAction.CmbCondition.Width = ClsLayout.width_Condition

            objFieldsSearchAction.txtValue.Width = ClsLayout.width_Value
            objFieldsSearchAction.CmbValue.Width = ClsLayout.width_Value
            objFieldsSearchAction.DateValue.Width = ClsLayout.width_Value

            objFieldsSearchAction.CmbConditionAfter.Width = ClsLayout.width_Condition_after
            objFieldsSearchAction.LnkDelete.Width = ClsLayout.width_Delete
            objFieldsSearchAction.LnkDelete.Content = "Delete"
            objFieldsSearchAction.LnkDelete.Margin = New Thickness(10)


            objFieldsSearchAction.LnkPlus.Width = ClsLayout.width_Add
            objFieldsSearchAction.LnkPlus.Content = "Add"


            PnlControlsAdd(objFieldsSearchAction.CmbFields, 0 + MovCol, Col)
            PnlControlsAdd(objFieldsSearchAction.CmbCondition, 1 + MovCol, Col)

            ' All three value editors share one cell, and TypeSearch decides which one is visible.
            ' Any other TypeSearch value keeps whatever visibility the editors already had.
            Select Case objFieldsSearchAction.TypeSearch

                Case ClsFieldsSearchAction.ETypeSearch.Combo
                    objFieldsSearchAction.CmbValue.Visibility = Windows.Visibility.Visible
                    objFieldsSearchAction.txtValue.Visibility = Windows.Visibility.Hidden
                    objFieldsSearchAction.DateValue.Visibility = Windows.Visibility.Hidden


                Case ClsFieldsSearchAction.ETypeSearch.Date
                    objFieldsSearchAction.CmbValue.Visibility = Windows.Visibility.Hidden
                    objFieldsSearchAction.txtValue.Visibility = Windows.Visibility.Hidden
                    objFieldsSearchAction.DateValue.Visibility = Windows.Visibility.Visible

                Case ClsFieldsSearchAction.ETypeSearch.Text
                    objFieldsSearchAction.CmbValue.Visibility = Windows.Visibility.Hidden
                    objFieldsSearchAction.txtValue.Visibility = Windows.Visibility.Visible
                    objFieldsSearchAction.DateValue.Visibility = Windows.Visibility.Hidden


            End Select
            PnlControlsAdd(objFieldsSearchAction.CmbValue, 2 + MovCol, Col)
            PnlControlsAdd(objFieldsSearchAction.txtValue, 2 + MovCol, Col)
            PnlControlsAdd(objFieldsSearchAction.DateValue, 2 + MovCol, Col)

            PnlControlsAdd(objFieldsSearchAction.CmbConditionAfter, 3 + MovCol, Col)
            PnlControlsAdd(objFieldsSearchAction.LnkDelete, 4 + MovCol, Col)

        Next

        RaiseEvent ResizePanel()

    End Sub
    ''' <summary>
    ''' Empties the list directly rather than through Remove, so the rows' AddClick and DeleteClick
    ''' handlers stay attached.
    ''' </summary>
    Public Sub ClearAll()
        Me.List.Clear()

    End Sub
    ''' <summary>
    ''' Editable toggles Save, Save As and Delete. Save As is then overridden by ScreenOpen, so its
    ''' final state depends only on whether the screen is open.
    ''' </summary>
    Public Sub statusSearchButton(ByVal Editable As Boolean)
        If Editable Then
            LnkDelete.IsEnabled = True
            LnkSave.IsEnabled = True
            LnkSaveAs.IsEnabled = True
            LnkDelete.IsEnabled = True
        Else
            LnkSave.IsEnabled = False
            LnkSaveAs.IsEnabled = False
            LnkDelete.IsEnabled = False
        End If
        If ScreenOpen Then
            LnkSaveAs.IsEnabled = True
        Else
            LnkSaveAs.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Refills the shared toolbar panel with seven 80x25 buttons, each with a margin of 5. The
    ''' panel goes in row 0, column 0, spanning six columns.
    ''' </summary>
    Public Sub BuildHeader()
        Dim h As Integer = 25
        Dim w As Integer = 80
        Dim Marg As Integer = 5
        Dim c As Integer

        For c = (StPanel.Children.Count - 1) To 0 Step -1
            StPanel.Children.Remove(StPanel.Children.Item(c))
        Next

        StPanel.Orientation = Orientation.Horizontal
        StPanel.VerticalAlignment = Windows.VerticalAlignment.Top
        StPanel.Width = Double.NaN

        LnkAddCriteria.Margin = New Thickness(Marg)
        LnkAddCriteria.Height = h
        LnkAddCriteria.Width = w
        StPanel.Children.Add(LnkAddCriteria)

        LnkClearAll.Margin = New Thickness(Marg)
        LnkClearAll.Width = w
        LnkClearAll.Height = h
        StPanel.Children.Add(LnkClearAll)

        LnkSearchNow.Margin = New Thickness(Marg)
        LnkSearchNow.Width = w
        LnkSearchNow.Height = h
        StPanel.Children.Add(LnkSearchNow)


        LnkHide.Margin = New Thickness(Marg)
        LnkHide.Width = w
        LnkHide.Height = h
        StPanel.Children.Add(LnkHide)

        LnkSave.Margin = New Thickness(Marg)
        LnkSave.Width = w
        LnkSave.Height = h
        StPanel.Children.Add(LnkSave)

        LnkSaveAs.Margin = New Thickness(Marg)
        LnkSaveAs.Width = w
        LnkSaveAs.Height = h
        StPanel.Children.Add(LnkSaveAs)

        LnkDelete.Margin = New Thickness(Marg)
        LnkDelete.Width = w
        LnkDelete.Height = h
        StPanel.Children.Add(LnkDelete)

        PnlControlsAdd(StPanel, 0, 0, 6)

    End Sub
    Property AllFields() As ClsFieldsSearchCollection
        Get
            Return _AllFields
        End Get
        Set(ByVal value As ClsFieldsSearchCollection)
            _AllFields = value
        End Set
    End Property

    ''' <summary>
    ''' With the list empty, BuildScreen takes its header-only path. SearchClick then lets the host
    ''' rerun with no criteria.
    ''' </summary>
    Private Sub LnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LnkClearAll.Click
        ClearAll()
        BuildScreen()
        RaiseEvent SearchClick()

    End Sub
    Property QueryName() As String
        Get
            Return _QueryName
        End Get
        Set(ByVal value As String)
            _QueryName = value
        End Set
    End Property

    Property RelatedScreen() As String

        Get
            Return _RelatedScreen
        End Get
        Set(ByVal value As String)
            _RelatedScreen = value
        End Set
    End Property

    ''' <summary>
    ''' Handles the Close button. Marking the screen closed makes the next statusSearchButton call
    ''' disable Save As.
    ''' </summary>
    Private Sub LnkSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LnkHide.Click
        ScreenOpen = False
        RaiseEvent HideClick()

    End Sub

    Public Event ViewSaveClick()
    ''' <summary>
    ''' These three handlers only forward the button clicks to the host through the View events.
    ''' </summary>
    Private Sub LnkSave_Click1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LnkSave.Click
        RaiseEvent ViewSaveClick()
    End Sub
    Public Event ViewSaveAsClick()
    Private Sub LnkSaveAs_Click1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LnkSaveAs.Click
        RaiseEvent ViewSaveAsClick()
    End Sub
    Public Event ViewDeleteClick()
    Private Sub LnkDelete_Click1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LnkDelete.Click
        RaiseEvent ViewDeleteClick()
    End Sub


End Class
