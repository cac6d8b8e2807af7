Imports System.Data.OleDb
Imports CommonLib
Imports Crm

''' <summary>
''' The saved queries of the search of a screen: a name for each screen (ClsQuery, RelatedScreen is
''' the screen's NameSelection) with one condition row for each search row (ClsQueryField).
''' </summary>
Public Class ClsQueryManiputation
    Private Shared Function Key(ByVal Name As String, ByVal NameSelection As String) As OleDbParameter()
        Return {New OleDbParameter("QueryName", OleDbType.VarWChar) With {.Value = Name},
                New OleDbParameter("RelatedScreen", OleDbType.VarWChar) With {.Value = NameSelection}}
    End Function

    ''' <summary>
    ''' The choices of the screen: first no saved query, then the saved ones by name.
    ''' </summary>
    Public Shared Function GetQueries(ByVal NameSelection As String) As List(Of QueryItem)
        Dim Items As New List(Of QueryItem) From {New QueryItem}
        Dim Saved = ClsGlobal.Query("Select QueryName From Query Where RelatedScreen = @RelatedScreen Order By QueryName", New OleDbParameter("RelatedScreen", OleDbType.VarWChar) With {.Value = NameSelection})
        For Each Row As DataRowView In Saved
            Items.Add(New QueryItem With {.Name = Row("QueryName").ToString, .Editable = True})
        Next
        Return Items
    End Function

    Public Shared Sub OpenQueries(ByVal Cmb As ComboBox, ByVal NameSelection As String)
        Cmb.Items.Clear()
        For Each Item In GetQueries(NameSelection)
            Cmb.Items.Add(Item)
        Next
        Cmb.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The conditions of a saved query in the order they were saved.
    ''' </summary>
    Public Shared Function GetFields(ByVal Name As String, ByVal NameSelection As String) As DataView
        Return ClsGlobal.Query("Select QueryField.* From QueryField Inner Join Query On QueryField.QueryID = Query.QueryID Where QueryName = @QueryName And RelatedScreen = @RelatedScreen Order By QeryFieldID", Key(Name, NameSelection))
    End Function

    ''' <summary>
    ''' Puts the conditions of a saved query into the search rows, whose AllFields the screen has set.
    ''' </summary>
    Public Shared Sub Open(ByVal Name As String, ByVal NameSelection As String, ByVal Actions As ClsFieldsSearchActionCollection)
        Actions.ClearAll()
        For Each Row As DataRowView In GetFields(Name, NameSelection)
            Dim Action As New ClsFieldsSearchAction
            Actions.Add(Action)
            For i As Integer = 0 To Actions.AllFields.Count - 1
                If Actions.AllFields(i).Name = Row("Field").ToString Then Action.CmbFields.SelectedIndex = i
            Next
            Action.CmbCondition.SelectedItem = Row("Condition").ToString
            Dim Value As String = Row("Value").ToString
            Select Case Action.Field.TypeField
                Case ETypeField.BooleanField
                    Action.CmbValue.SelectedItem = Value
                Case ETypeField.ComboBoxField
                    Action.CmbValue.SelectedItem = Action.Field.CmbValueList.Cast(Of ClsTextID).FirstOrDefault(Function(t) t.ID = Value)
                Case ETypeField.DateField
                    Action.DateValue.Text = Value
                Case Else
                    Action.txtValue.Text = Value
            End Select
            Action.CmbConditionAfter.SelectedItem = Row("ConditionAfter").ToString
        Next
        Actions.BuildScreen()
    End Sub

    ''' <summary>
    ''' Saves the search rows under the name.
    ''' </summary>
    Public Shared Sub save(ByVal Name As String, ByVal NameSelection As String, ByVal Actions As ClsFieldsSearchActionCollection)
        Dim Fields As New List(Of ClsQueryField)
        For i As Integer = 0 To Actions.Count - 1
            Dim Action = Actions(i)
            Dim Value As String
            Select Case Action.Field.TypeField
                Case ETypeField.BooleanField
                    Value = Action.CmbValue.Text
                Case ETypeField.DateField
                    Value = Action.DateValue.Text
                Case Else
                    Value = Actions.GetText(Action)
            End Select
            Fields.Add(New ClsQueryField With {.FieldType = Action.Field.TypeField, .Field = Action.Field.Name, .Condition = Action.CmbCondition.Text, .Value = Value, .ConditionAfter = Action.CmbConditionAfter.Text})
        Next
        SaveFields(Name, NameSelection, Fields)
    End Sub

    ''' <summary>
    ''' Stores the conditions under the name, in place of those saved under it before.
    ''' </summary>
    Public Shared Sub SaveFields(ByVal Name As String, ByVal NameSelection As String, ByVal Fields As IEnumerable(Of ClsQueryField))
        Dim Query As New ClsQuery
        Dim Found = ClsGlobal.Query("Select QueryID From Query Where QueryName = @QueryName And RelatedScreen = @RelatedScreen", Key(Name, NameSelection))
        If Found.Count > 0 Then
            Query.QueryID = CLng(Found(0)("QueryID"))
            ClsGlobal.QueryNoView("Delete From QueryField Where QueryID = @QueryID", New OleDbParameter("QueryID", OleDbType.Integer) With {.Value = Query.QueryID})
        Else
            Query.QueryName = Name
            Query.RelatedScreen = NameSelection
            Query.AddNew()
        End If
        For Each Field In Fields
            Field.QueryID = Query.QueryID
            Field.AddNew()
        Next
    End Sub

    ''' <summary>
    ''' Deletes a saved query with its conditions; the first choice, no saved query, stays.
    ''' </summary>
    Public Shared Sub DeleteQuery(ByVal Item As QueryItem, ByVal NameSelection As String)
        If Not Item.Editable Then Return
        ClsGlobal.QueryNoView("Delete From QueryField Where QueryID In (Select QueryID From Query Where QueryName = @QueryName And RelatedScreen = @RelatedScreen)", Key(Item.Name, NameSelection))
        ClsGlobal.QueryNoView("Delete From Query Where QueryName = @QueryName And RelatedScreen = @RelatedScreen", Key(Item.Name, NameSelection))
    End Sub
End Class
