' Builds one row of a WPF search filter: a field combo, an operator combo, an AND/OR combo and one
' of three value editors (combo, text box or date picker), chosen by the selected field's type.
' Setting AllFields fills the field combo with captions. Picking a caption finds the matching
' ClsFieldsSearch, assigns it to Field, which rebuilds the operator list and switches editor
' visibility, and then FillValues fills the value combo. The plus and delete buttons re-raise
' their clicks as AddClick and DeleteClick with the row itself as sender.
' ClsFieldsSearchCollection holds the field definitions, and ClsFieldsSearch describes one field
' with its caption, type and optional value list.
Imports System.Collections
Imports System.Windows.Controls


Public Class ClsFieldsSearchAction
    Public Event PlusClick(ByVal sender As ClsFieldsSearchAction, ByVal e As System.EventArgs)
    Public Event AddClick(ByVal sender As ClsFieldsSearchAction, ByVal e As System.EventArgs)
    Public Enum ETypeSearch
        Combo = 1
        Text = 2
        [Date] = 3
    End Enum

    Public Event DeleteClick(ByVal sender As ClsFieldsSearchAction, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Both start as empty instances, so TypeSearch and ComboSearch can read Field.CmbValueList
    ''' (count 0) before any field is picked.
    ''' </summary>
    Private _AllFields As New ClsFieldsSearchCollection
    Private _Field As New ClsFieldsSearch

    ''' <summary>
    ''' These are plain stored values; nothing in this class syncs them with the selections in
    ''' CmbCondition or CmbConditionAfter.
    ''' </summary>
    Private _Condition As ECondition
    Private _ConditionAfter As EConditionAfter

    Public WithEvents LnkPlus As New Button
    Public WithEvents LnkDelete As New Button
    Public WithEvents CmbFields As New ComboBox

    Private _CmbConditionAfter As New ComboBox
    Private _CmbCondition As New ComboBox

    Private _CmbValue As New ComboBox

    Private _DateValue As New ControlLibrary.DateControls.DatePicker
    Private _txtValue As New TextBox
    Private _TypeSearch As ETypeSearch
    Private _ComboSearch As Boolean

    ''' <summary>
    ''' Only sizes and styles the controls (height 22, orange borders on the value editors, blue on
    ''' the field combo); no control is placed in a layout here. Reading CmbConditionAfter here also
    ''' fills its AND/OR list.
    ''' </summary>
    Public Sub New()
        CmbCondition.Height = 22
        CmbConditionAfter.Height = 22
        CmbFields.Height = 22
        CmbValue.Height = 22
        LnkDelete.Height = 22
        txtValue.Height = 22

        LnkPlus.Height = 22
        DateValue.Height = 22
        txtValue.BorderBrush = Windows.Media.Brushes.Orange
        txtValue.BorderThickness = New Windows.Thickness(1)

        CmbValue.BorderBrush = Windows.Media.Brushes.Orange
        CmbValue.BorderThickness = New Windows.Thickness(1)

        CmbFields.BorderBrush = Windows.Media.Brushes.Blue
        CmbFields.BorderThickness = New Windows.Thickness(1)

    End Sub
    Public Property AllFields() As ClsFieldsSearchCollection
        Get
            Return _AllFields
        End Get
        Set(ByVal value As ClsFieldsSearchCollection)
            ' Captions are added in collection order, so position i in CmbFields matches
            ' AllFields(i); with duplicate captions FieldsChange resolves to the first match.
            _AllFields = value
            CmbFields.Items.Clear()
            For i = 0 To _AllFields.Count - 1
                CmbFields.Items.Add(_AllFields(i).Caption)
            Next i
        End Set
    End Property
    Public Property Field() As ClsFieldsSearch
        Get
            Return _Field
        End Get
        Set(ByVal value As ClsFieldsSearch)
            _Field = value
            CmbCondition.Items.Clear()
            Select Case _Field.TypeField
                Case ETypeField.TextField
                    CmbCondition.Items.Add("=")
                    CmbCondition.Items.Add("<>")
                    CmbCondition.Items.Add("Like")
                Case ETypeField.NummericField, ETypeField.DateField
                    CmbCondition.Items.Add("=")
                    CmbCondition.Items.Add("<>")
                    CmbCondition.Items.Add("<")
                    CmbCondition.Items.Add(">")
                    CmbCondition.Items.Add(">=")
                    CmbCondition.Items.Add("<=")
                Case ETypeField.BooleanField, ETypeField.ComboBoxField
                    CmbCondition.Items.Add("=")
                    CmbCondition.Items.Add("<>")
            End Select

            ' Exactly one editor ends up Visible. Hidden, unlike Collapsed, keeps the other
            ' editors' layout space. Text and numeric fields fall to Case Else and use the text
            ' box.
            Select Case _Field.TypeField
                Case ETypeField.DateField
                    Me.ComboSearch = False
                    DateValue.Visibility = Windows.Visibility.Visible
                    CmbValue.Visibility = Windows.Visibility.Hidden
                    txtValue.Visibility = Windows.Visibility.Hidden


                Case ETypeField.BooleanField, ETypeField.ComboBoxField
                    Me.ComboSearch = True
                    CmbValue.Visibility = Windows.Visibility.Visible
                    txtValue.Visibility = Windows.Visibility.Hidden
                    DateValue.Visibility = Windows.Visibility.Hidden

                Case Else
                    Me.ComboSearch = False
                    CmbValue.Visibility = Windows.Visibility.Hidden
                    txtValue.Visibility = Windows.Visibility.Visible
                    DateValue.Visibility = Windows.Visibility.Hidden
            End Select
            CmbCondition.SelectedIndex = 0
            ' Setting the text keeps the field combo showing this field when Field is assigned
            ' from code rather than through a selection.
            CmbFields.Text = _Field.Caption
        End Set
    End Property
    Public Property Condition() As ECondition
        Get
            Return _Condition
        End Get
        Set(ByVal value As ECondition)
            _Condition = value
        End Set
    End Property
    Public Property ConditionAfter() As EConditionAfter
        Get
            Return _ConditionAfter
        End Get
        Set(ByVal value As EConditionAfter)
            _ConditionAfter = value
        End Set
    End Property
    Private Sub LnkPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkPlus.Click
        RaiseEvent AddClick(Me, e)
    End Sub
    Private Sub LnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkDelete.Click
        RaiseEvent DeleteClick(Me, e)
    End Sub
    ''' <summary>
    ''' The Static flag lives per instance and blocks re-entry: assigning Field sets CmbFields.Text,
    ''' which can raise SelectionChanged again, and the nested call then returns at once. FillValues
    ''' runs after Field is set, so it fills values for the new field's type.
    ''' </summary>
    Public Sub FieldsChange(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbFields.SelectionChanged
        Static Ischanging As Boolean
        If Ischanging = True Then Return
        Ischanging = True
        For i = 0 To AllFields.Count - 1
            If AllFields(i).Caption = CmbFields.SelectedItem Then
                Field = AllFields(i)
                FillValues()
                Exit For
            End If
        Next
        Ischanging = False
    End Sub
    Public Property CmbConditionAfter() As ComboBox
        Get
            ' Filled lazily on first read with AND selected. A combo assigned through the setter
            ' gets the same list if it is empty when first read.
            If _CmbConditionAfter.Items.Count = 0 Then
                _CmbConditionAfter.Items.Add("AND")
                _CmbConditionAfter.Items.Add("OR")
                _CmbConditionAfter.SelectedIndex = 0
            End If
            Return _CmbConditionAfter
        End Get
        Set(ByVal value As ComboBox)
            _CmbConditionAfter = value
        End Set
    End Property
    Public Property CmbCondition() As ComboBox
        Get
            Return _CmbCondition
        End Get
        Set(ByVal value As ComboBox)
            _CmbCondition = value
        End Set
    End Property
    Public Sub FillValues()
        ' The list is cleared first, so both Count = 0 checks below always pass. Date fields leave
        ' the date picker untouched.
        _CmbValue.Items.Clear()

        Select Case _Field.TypeField
            Case ETypeField.BooleanField
                If _CmbValue.Items.Count = 0 Then
                    _CmbValue.Items.Add("False")
                    _CmbValue.Items.Add("True")
                    ' Boolean choices are plain strings, so no display path is needed.
                    _CmbValue.DisplayMemberPath = ""
                    _CmbValue.SelectedIndex = 0

                End If
            Case ETypeField.ComboBoxField
                If _CmbValue.Items.Count = 0 Then
                    ' Entries are taken as ClsTextID and shown through their "text" member. With
                    ' an empty value list the combo stays empty and nothing is selected.
                    If _Field.HasValueList Then
                        Dim i As Integer
                        Dim t As ClsTextID
                        For i = 0 To _Field.CmbValueList.Count - 1
                            t = Field.CmbValueList(i)
                            _CmbValue.Items.Add(t)
                            _CmbValue.DisplayMemberPath = "text"
                        Next
                        _CmbValue.SelectedIndex = 0
                    End If
                End If

            Case ETypeField.TextField, ETypeField.NummericField
                txtValue.Text = ""
        End Select
    End Sub
    Public Property CmbValue() As ComboBox
        Get
            Return _CmbValue
        End Get
        Set(ByVal value As ComboBox)
            _CmbValue = value
        End Set
    End Property
    Public Property DateValue() As ControlLibrary.DateControls.DatePicker
        Get
            Return _DateValue
        End Get
        Set(ByVal value As ControlLibrary.DateControls.DatePicker)
            _DateValue = value
        End Set
    End Property
    Public Property txtValue() As TextBox
        Get
            Return _txtValue
        End Get
        Set(ByVal value As TextBox)
            _txtValue = value
        End Set
    End Property
    Public Property TypeSearch() As ETypeSearch
        Get
            ' Recomputed on every read, so any value given to the setter is overwritten. The Count
            ' is used as a truth value: 0 Or False gives 0, meaning not Combo, and 3 Or False
            ' gives 3, meaning Combo. A DateField that has a nonempty value list therefore still
            ' reports Combo, because that test comes first.
            If Field.CmbValueList.Count Or Field.TypeField = ETypeField.BooleanField Then
                _TypeSearch = ClsFieldsSearchAction.ETypeSearch.Combo
            ElseIf (Field.TypeField = ETypeField.DateField) Then
                _TypeSearch = ClsFieldsSearchAction.ETypeSearch.Date
            Else
                _TypeSearch = ClsFieldsSearchAction.ETypeSearch.Text
            End If
            Return Me._TypeSearch
        End Get
        Set(ByVal value As ETypeSearch)
            _TypeSearch = value
        End Set
    End Property
    Public Property ComboSearch() As Boolean
        Get
            ' Same rule as TypeSearch, so the values Field assigns to ComboSearch are replaced on
            ' the next read.
            If Field.CmbValueList.Count Or Field.TypeField = ETypeField.BooleanField Then
                _ComboSearch = True
            Else
                _ComboSearch = False
            End If

            Return _ComboSearch
        End Get
        Set(ByVal value As Boolean)
            _ComboSearch = value
        End Set
    End Property
    ''' <summary>
    ''' Appends the string form of each list entry without clearing first, so repeated calls
    ''' duplicate items. FillValues, by contrast, adds the entry objects themselves.
    ''' </summary>
    Public Sub AddCmbValue()
        Dim i As Integer
        For i = 0 To Field.CmbValueList.Count - 1
            CmbValue.Items.Add(CStr(Field.CmbValueList(i)))
        Next
    End Sub
End Class
''' <summary>
''' Typed wrapper over CollectionBase holding the field definitions offered in CmbFields.
''' </summary>
Public Class ClsFieldsSearchCollection
    Inherits CollectionBase
    Private _NameSearch As String
    Public Sub Add(ByVal ClsFieldsSearch As ClsFieldsSearch)
        List.Add(ClsFieldsSearch)
    End Sub
    Public Sub Remove(ByVal index As Integer)
        ' Indexes past the end or below 1 are ignored without error, so index 0 is never removed
        ' by this method; ClearAll still empties the whole list.
        If (index > Count - 1 Or index < 1) Then
        Else
            List.RemoveAt(index)
        End If
    End Sub
    Default Public Property Item(ByVal Index As Integer) As ClsFieldsSearch
        Get
            ' The cast assumes every stored item is a ClsFieldsSearch. An out-of-range index
            ' throws from the underlying list.
            Return CType(List.Item(Index), ClsFieldsSearch)
        End Get
        Set(ByVal value As ClsFieldsSearch)
            List.Item(Index) = value
        End Set
    End Property
    Public Sub ClearAll()
        List.Clear()
    End Sub
    Public Property NameSearh() As String
        Get
            Return _NameSearch
        End Get
        Set(ByVal value As String)
            _NameSearch = value
        End Set
    End Property
    Public Sub Open()


    End Sub
    Public Sub Save()

    End Sub

End Class
Public Class ClsFieldsSearch


    Private _CmbValueList As New ArrayList
    ''' <summary>
    ''' Derived only from the value list's count; assigning it has no effect.
    ''' </summary>
    Public Property HasValueList() As Boolean
        Get
            If CmbValueList.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' FillValues reads these entries as ClsTextID for ComboBoxField fields, and any entry count
    ''' above zero makes the row a combo search.
    ''' </summary>
    Public Property CmbValueList() As ArrayList
        Get
            Return _CmbValueList
        End Get
        Set(ByVal value As ArrayList)
            _CmbValueList = value
        End Set
    End Property
    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Private _Caption As String
    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            _Caption = value
        End Set
    End Property
    Private _TypeField As ETypeField
    Public Property TypeField() As ETypeField
        Get
            Return _TypeField
        End Get
        Set(ByVal value As ETypeField)
            _TypeField = value
        End Set
    End Property

End Class
