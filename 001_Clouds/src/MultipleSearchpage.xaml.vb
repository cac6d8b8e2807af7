' A WPF user control that shows the sites of one stored multiple search and raises events asking
' its host to run them. LoadMultipleSeach reads the search ids linked to searchPlusID from the
' database in Sequence order, fills MultipleItems, and sets Title and Description; Load then binds
' the list. Each button, Return-key and hyperlink handler first copies TxtSearch into
' MultipleItems.SearchWord, which rebuilds every urlSearch. It then raises SerchMultiple for the
' whole collection, or SerchMultipleOne for the item whose index is in the link's Tag, always
' passing UniqueIdentifier.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports NorviTia

Partial Public Class MultipleSearchPage

    Inherits UserControl


    ''' <summary>
    ''' Checked is passed through from go: True for hpGoChecked, False for hpGo and the Return key.
    ''' </summary>
    Public Event SerchMultiple(ByVal MultipleSearchItems As MultipeSearchItems, ByVal ParentID As String, ByVal Checked As Boolean)
    ''' <summary>
    ''' GoWebsite is True only when raised from Hyperlink_ClickGo.
    ''' </summary>
    Public Event SerchMultipleOne(ByVal MultipleSearchItems As MultipeSearchItem, ByVal ParentID As String, ByVal GoWebsite As Boolean)

    Private Sub BtnGo_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGo.Click
        If checkInput() Then
            go(False)
        End If
    End Sub
    Public Sub go(ByVal Checked As Boolean)
        ' SearchWord must be set before raising, so listeners read urlSearch values built from the
        ' current text.
        MultipleItems.SearchWord = TxtSearch.Text
        RaiseEvent SerchMultiple(MultipleItems, UniqueIdentifier, Checked)
    End Sub
    Public Sub Item_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim args As System.Windows.RoutedEventArgs = CType(e, System.Windows.RoutedEventArgs)
            ' The clicked Hyperlink's Tag holds the item's index in MultipleItems; a failed cast
            ' or bad index ends the handler inside Try without raising the event.
            Dim link As Hyperlink = CType(args.OriginalSource, Hyperlink)
            MultipleItems.SearchWord = TxtSearch.Text
            RaiseEvent SerchMultipleOne(MultipleItems(CInt(link.Tag)), UniqueIdentifier, False)
        Catch ex As Exception
        End Try
    End Sub

    Private _MultipleItems As New MultipeSearchItems
    Public Property MultipleItems() As MultipeSearchItems

        Get
            Return _MultipleItems
        End Get
        Set(ByVal value As MultipeSearchItems)
            _MultipleItems = value
        End Set
    End Property
    Private _Description As String
    Public Property Description() As String

        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            txtDescription.Text = value
            _Description = value
        End Set
    End Property
    Private _Title As String
    Public Property Title() As String

        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            txtTitle.Text = value
            _Title = value
        End Set
    End Property

    Public Sub Load()
        LstMultiple.ItemsSource = Nothing
        ' Clearing ItemsSource first makes the list rebuild from the current contents, since the
        ' collection raises no change notifications.
        LstMultiple.ItemsSource = MultipleItems
        Me.Focus()
        TxtSearch.Focus()

    End Sub

    Public Sub Hyperlink_ClickGo(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim args As System.Windows.RoutedEventArgs = e
        ' Unlike Hyperlink_Click, no checkInput runs here, so the event fires even with an empty
        ' search box.
        Dim link As Hyperlink = CType(args.OriginalSource, Hyperlink)
        MultipleItems.SearchWord = TxtSearch.Text
        RaiseEvent SerchMultipleOne(MultipleItems(CInt(link.Tag)), UniqueIdentifier, True)
    End Sub
    Public Sub Hyperlink_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If checkInput() Then
                Dim args As System.Windows.RoutedEventArgs = e
                Dim link As Hyperlink = CType(args.OriginalSource, Hyperlink)
                MultipleItems.SearchWord = TxtSearch.Text
                RaiseEvent SerchMultipleOne(MultipleItems(CInt(link.Tag)), UniqueIdentifier, False)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TxtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TxtSearch.KeyDown
        ' Return starts an unchecked search without calling checkInput.
        If e.Key = System.Windows.Input.Key.Return Then
            go(False)
        End If
    End Sub

    Public Event CloseChilderen(ByVal ParentID As String)
    Private _UniqueIdentifier As String
    Public Property UniqueIdentifier() As String

        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value

        End Set
    End Property
    Private Sub hpClearChilder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnClear.Click

        RaiseEvent CloseChilderen(UniqueIdentifier)

    End Sub

    Private Sub MultipleSearchPage_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
    End Sub

    Private Sub BtnGoChecked_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGoChecked.Click
        If checkInput() Then
            go(True)
        End If
    End Sub
    Function checkInput() As Boolean
        ' An empty box shows a modal alert and returns focus to the box; callers then raise no
        ' event.
        If TxtSearch.Text = "" Then
            Dim mymsgbox As New msgboxxaml("Enter some search keywords", "No Keywords", IboxStyle.Alert)
            mymsgbox.ShowDialog()
            TxtSearch.Focus()
            Return False
        End If
        Return True
    End Function
    Private Sub ChkChecked_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim c As CheckBox = CType(sender, CheckBox)
        Dim Search As New Crm.ClsSearch
        ' The check box's Tag holds a search id. The Checked flag is written back through Update
        ' only when that search is found.
        If Search.Fetch(c.Tag) Then
            Search.Checked = c.IsChecked
            Search.Update()
        End If
    End Sub
    Private _searchPlusID As Guid
    Public Property searchPlusID() As Guid

        Get
            Return _searchPlusID
        End Get
        Set(ByVal value As Guid)
            _searchPlusID = value

        End Set
    End Property
    Sub LoadMultipleSeach()
        ' Cleared first so reloading does not append duplicates.
        MultipleItems.Clear()
        Dim DtvResults As DataView
        Dim sSQL As String
        sSQL = " SELECT Search.SearchiD  As SearchiD FROM Search " & _
               "INNER JOIN MultipleSearch_To_Search ON  MultipleSearch_To_Search.SearchiD = Search.SearchiD "
        ' searchPlusID is embedded in braces as a guid, and ORDER BY Sequence sets the list order.
        sSQL = sSQL & " where MultipeSearchID =  {guid {" & searchPlusID.ToString & "}} order by Sequence"
        DtvResults = Crm.ClsGlobal.Query(sSQL)

        ' One ClsSearch is reused, with Fetch called on it for each row in turn.
        Dim SearchItem As New Crm.ClsSearch
        Dim myTab As New TabItem

        myTab.MultipeSearch.MultipleItems.Clear()
        For i As Integer = 0 To DtvResults.Count - 1

            SearchItem.Fetch(DtvResults.Item(i).Item("SearchId"))
            Dim Item As New MultipeSearchItem
            ' Sequence is the row position after sorting, 0 for the first row, not the stored
            ' Sequence value.
            Item.Sequence = i
            Item.Name = SearchItem.Name
            Item.Checked = SearchItem.Checked
            Item.Url = SearchItem.Url
            Item.SearchID = SearchItem.SearchID
            Item.google = SearchItem.Google
            ' Description goes through its setter, so an empty stored description shows as "No
            ' description".
            Item.Description = SearchItem.Description
            Item.Logon = SearchItem.Logon
            Item.PassWord = SearchItem.PassWord
            Item.Hint = SearchItem.Hint
            Item.LogonHTMLFiekd = SearchItem.LogonHTMLFiekd
            Item.PasswordHTMLFiekd = SearchItem.PasswordHTMLFiekd
            Item.ShowLogonScreen = SearchItem.ShowLogonScreen
            MultipleItems.Add(Item)

        Next
        Dim ms As New Crm.ClsMultipleSearch
        ' Title and Description, whose setters also fill their text blocks, change only if the
        ' multiple search record is found.
        If ms.Fetch(searchPlusID) Then
            Description = ms.Description
            Title = ms.Name
        End If


    End Sub

End Class
