Imports System.Data.OleDb

''' <summary>
''' The "All items" list (the Mix view): every favorite, news feed, search site, folder, cloud
''' application, multiple search, favorite group, program and settings page, with TypeLink saying
''' which (the numbers of TypeControl). MixID is the item's own ID.
''' </summary>
Public Class ClsMix
    Public ErrorMessage As String
    Public Property MixID As Guid
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property GroupID As Guid
    Public Property TypeLink As Integer

    ''' <summary>
    ''' The items with their category name (GroupName, GroupsGroupName). Criteria is SQL text. A
    ''' non-administrator gets the items his rights give him (ClsCriteria) and every settings page.
    ''' </summary>
    Public Function GetListMix(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = "Select Mix.*, Groups.GroupName, Groups.GroupName as GroupsGroupName From Mix left join Groups on Mix.GroupID = Groups.GroupID"
        Dim Conditions As New List(Of String)
        If Criteria <> "" Then Conditions.Add("(" & Criteria & ")")
        If Not user.Administrator Then
            Dim Crit As New ClsCriteria("Select Mix.MixID From Mix")
            Crit.AddWhere("Mix", "MixID")
            Conditions.Add("(Mix.TypeLink = " & CInt(TypeControl.PageSpecial) & " Or Mix.MixID In (" & Crit.SqlOutput & "))")
        End If
        If Conditions.Count > 0 Then Sql &= " Where " & String.Join(" And ", Conditions)
        Return ClsGlobal.Query(Sql)
    End Function

    ''' <summary>
    ''' The categories that hold at least one item, each once, by name.
    ''' </summary>
    Public Function GetGroupName() As DataView
        Return ClsGlobal.Query("Select Groups.GroupID, GroupName From Groups Inner join Mix on Mix.GroupID = Groups.GroupID Group by Groups.GroupID, GroupName order by GroupName")
    End Function

    Public Function Fetch(ByVal MixID As Guid) As Boolean
        Dim Row = FetchRow("Mix", Parameter("MixID", OleDbType.Guid, MixID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.MixID = MixID
        Name = Row("Name").ToString
        Description = Row("Description").ToString
        GroupID = Row.Field(Of Guid?)("GroupID").GetValueOrDefault
        TypeLink = CInt(Row("TypeLink"))
        Return True
    End Function

    ''' <summary>
    ''' The kind of item MixID is (a TypeControl value), 0 when there is none.
    ''' </summary>
    Public Function GetMixType(ByVal MixID As Guid) As Integer
        If Fetch(MixID) Then Return TypeLink
        Return 0
    End Function
End Class
