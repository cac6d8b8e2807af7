''' <summary>
''' Wraps a base SQL statement and a list of CriteriaWhere filters, and returns the statement with
''' the filters merged into its Where clause. The constructor stores the SQL and calls Analyze,
''' which records where the first unquoted Order and Where keywords sit. Build splits the statement
''' at Order and joins any existing condition to the BuildWhere text with And. It then appends the
''' Order part again. Each criterion supplies its own trailing connector, so the list reads as one
''' condition in insertion order.
''' </summary>
Public Class ClsCriteria
    Inherits System.Collections.CollectionBase

    Private _Basicsql As String
    ''' <summary>
    ''' Set by Analyze; false when the keyword is absent or its first occurrence lies inside a
    ''' quoted literal.
    ''' </summary>
    Private HasOrder As Boolean
    Private HasWhere As Boolean

    ''' <summary>
    ''' These are 1-based InStr positions, or -1 when the keyword is absent, and they stay valid
    ''' only while SqlBasic is unchanged since the last Analyze.
    ''' </summary>
    Private PositionOrder As Integer
    Private PositionWhere As Integer


    Private _Sqloutput As String
    Public Name As String

    ''' <summary>
    ''' Adds three criteria that limit rows to the current user: rows with the user's own UserID, or
    ''' rows whose Table.Id is listed in GroupTo&lt;Table&gt; for the user's group, plus an InWhere2
    ''' part that only produces text when user.EveryThingExceptThis is set. The first ends with Or
    ''' and the others with no connector, because the InWhere2 text starts with its own And.
    ''' </summary>
    Public Sub AddWhere(ByVal Table As String, ByVal Id As String)

        Dim CriteriaW As New CriteriaWhere
        With CriteriaW
            .WhereType = EWhereType.Simple
            .FieldName = "UserID"
            .FieldType = EFieldType.Guid
            .Fieldvalue = user.UserID.ToString
            .OperatorAfter = EOperatorAfter.Or
        End With
        Add(CriteriaW)

        Dim CriteriaW4 As New CriteriaWhere
        With CriteriaW4
            .WhereType = EWhereType.InWhere
            .FieldNameWhere = "UserGroupID"
            .FieldType = EFieldType.Guid
            ' Example: Table Contacts and Id ContactID give Contacts.ContactID In (Select
            ' ContactID From GroupToContacts Where UserGroupID = {guid {...}}).
            .In_FieldNameIDWhere = Table & "." & Id
            .In_Table = "GroupTo" & Table
            .FieldName = Id
            .Fieldvalue = user.UserGroupID.ToString
            .OperatorAfter = EOperatorAfter.Nothing
        End With
        Add(CriteriaW4)

        Dim CriteriaW2 As New CriteriaWhere
        With CriteriaW2
            .WhereType = EWhereType.InWhere2
            .FieldType = EFieldType.Guid
            .In_Table = Table
            .FieldNameWhere = Id
            .FieldName = Id
            .Fieldvalue = user.UserID.ToString
            .OperatorAfter = EOperatorAfter.Nothing
        End With
        Add(CriteriaW2)
    End Sub

    ''' <summary>
    ''' Setting this does not re-run Analyze; call Analyze afterwards, or Build will cut the new
    ''' text at the old positions.
    ''' </summary>
    Public Property SqlBasic() As String
        Get
            Return _Basicsql
        End Get
        Set(ByVal Value As String)
            _Basicsql = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading runs Build again on every access.
    ''' </summary>
    Public Property SqlOutput() As String
        Get
            SqlOutput = Build()
        End Get
        Set(ByVal Value As String)
            _Sqloutput = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: SqlBasic "Select * From T Where A=1 Order By B" has Where at 17 and Order at 27, so
    ''' the start part is "Select * From T Where A=1 ", the end part is "Order By B", and the result
    ''' reads "Select * From T Where ( A=1 ) And (filters) Order By B".
    ''' </summary>
    Public Function Build() As String
        Dim ALWAYS As Boolean
        ALWAYS = True
        Dim Wheresql As String
        Dim Sql As String = ""
        Wheresql = BuildWhere()
        Dim BasicSqlStart As String = ""
        Dim BasicSqlEnd As String = ""
        Select Case HasOrder
            Case True
                BasicSqlStart = Left(SqlBasic, PositionOrder - 1)
                BasicSqlEnd = Mid(SqlBasic, PositionOrder)
            Case False
                BasicSqlStart = SqlBasic
                BasicSqlEnd = ""
        End Select

        Select Case HasWhere
            ' PositionWhere + 4 is the final e of Where, so Left keeps the keyword and Mid takes
            ' the existing condition after it.
            Case True
                ' An existing Where clause is kept in parentheses and the filter is appended with And.
                Sql = Left(BasicSqlStart, PositionWhere + 4) & " (" & Mid(BasicSqlStart, PositionWhere + 5) & ") And (" & Wheresql & ")"
            Case False
                ' With an empty criteria list BuildWhere returns a single space, giving Where ( ).
                Sql = BasicSqlStart & " Where (" & Wheresql & ")"
        End Select

        ' Appending the Order part after the merged condition keeps Order By last, as SQL
        ' requires.
        Sql = Sql & " " & BasicSqlEnd
        Return Sql

    End Function

    ''' <summary>
    ''' Each fragment is joined in list order by the connector that item carries, so the last item
    ''' needs EOperatorAfter.Nothing to avoid a trailing And or Or.
    ''' </summary>
    Public Function BuildWhere() As String
        Dim Wheres As String
        Dim Criteria As CriteriaWhere
        Wheres = " "
        For Each Criteria In List
            Wheres = Wheres & Criteria.Sql
        Next
        Return Wheres
    End Function

    Default Public Property Item(ByVal Index As Integer) As CriteriaWhere
        Get
            Return CType(List.Item(Index), CriteriaWhere)
        End Get
        Set(ByVal Value As CriteriaWhere)
            List.Item(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Item As CriteriaWhere) As Integer
        Return List.Add(Item)
    End Function

    Public Sub Analyze()
        PositionOrder = HasSqlWord("Order")
        HasOrder = (PositionOrder <> -1)

        PositionWhere = HasSqlWord("Where")
        HasWhere = (PositionWhere <> -1)
    End Sub

    ''' <summary>
    ''' Only the first case-insensitive occurrence is tested; if it falls inside a quoted literal
    ''' the result is -1, with no further search. Example: in Where N='Order' the only Order follows
    ''' one quote, so Order is reported absent.
    ''' </summary>
    Private Function HasSqlWord(ByVal Word As String) As Integer
        Dim StartChar As Integer = 1
        Dim Found As Integer
        Dim PositionSqlWord As Integer = -1

        Found = InStr(StartChar, SqlBasic.ToUpper, Word.ToUpper, CompareMethod.Text)
        If Found <> 0 Then
            If Not BetweenBrack(Found) Then
                PositionSqlWord = Found
            End If
        End If
        Return PositionSqlWord
    End Function

    ''' <summary>
    ''' Counts single quotes from the start up to Position, and an odd count means Position lies
    ''' inside a literal. A doubled quote ('') adds two, so the parity does not change.
    ''' </summary>
    Private Function BetweenBrack(ByVal Position As Integer) As Boolean
        Dim Counter As Integer
        Dim Found As Integer
        Dim StartChar As Integer = 1
        Do
            Found = InStr(StartChar, SqlBasic, "'")
            If Found = 0 Then Exit Do
            If Found > Position Then Exit Do
            StartChar = Found + 1
            Counter = Counter + 1
        Loop

        If Counter Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub New(ByVal Sql As String)
        SqlBasic = Sql
        Analyze()
    End Sub

End Class
