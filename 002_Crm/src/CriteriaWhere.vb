''' <summary>
''' Turns one filter condition into a SQL fragment, which ClsCriteria.BuildWhere joins in list
''' order. Sql chooses delimiters from FieldType, doubles the quotes in Fieldvalue, builds the
''' fragment for the WhereType and then appends the OperatorAfter connector. Simple gives FieldName
''' = value or FieldName &lt;&gt; value. InWhere gives In_FieldNameIDWhere In (Select FieldName From
''' In_Table Where FieldNameWhere = value).
''' </summary>
Public Class CriteriaWhere
    Public WhereType As EWhereType = EWhereType.Simple
    Public FieldName As String
    Public FieldNameWhere As String
    Public Fieldvalue As String
    Public FieldType As EFieldType
    Public OperatorSQL As EOperatorSQL = EOperatorSQL.Is
    Public OperatorAfter As EOperatorAfter = EOperatorAfter.And

    Public In_FieldNameIDWhere As String
    Public In_Table As String

    Public Function Sql() As String
        Dim StringSql As String = " "
        Dim PostNoter As String = ""
        Dim PreNoter As String = ""

        If FieldType = EFieldType.String Then
            PreNoter = "'"
            PostNoter = "'"
        End If

        ' A Guid value is written as {guid {value}}; a Nummeric field gets no delimiters at all.
        If FieldType = EFieldType.Guid Then
            PreNoter = "{guid {"
            PostNoter = "}}"
        End If

        ' Quotes inside the value are doubled so it stays one SQL literal.
        Dim SqlValue As String = Fieldvalue
        If SqlValue IsNot Nothing Then SqlValue = SqlValue.Replace("'", "''")

        Select Case WhereType
            Case EWhereType.Simple
                If FieldType = EFieldType.String Then
                    PreNoter = "'"
                    PostNoter = "'"
                End If
                StringSql = " " & FieldName
                Select Case OperatorSQL
                    Case EOperatorSQL.Is
                        StringSql = StringSql & " = "
                    Case EOperatorSQL.IsNot
                        StringSql = StringSql & " <> "
                End Select

                StringSql = StringSql & PreNoter & SqlValue & PostNoter

            Case EWhereType.InWhere
                ' user.EveryThingExceptThis turns the membership test into Not In.
                If Not user.EveryThingExceptThis Then
                    StringSql = " " & In_FieldNameIDWhere & " In ("
                Else
                    StringSql = " " & In_FieldNameIDWhere & " Not In ("
                End If

                StringSql = StringSql & "  Select " & FieldName & _
                            " From " & In_Table & _
                            " Where " & FieldNameWhere & " = " & PreNoter & SqlValue & PostNoter & ")"


            Case EWhereType.InWhere2
                ' Without EveryThingExceptThis this type adds no condition. With it, rows that
                ' other users marked privateItem = -1 are excluded, and because the text starts
                ' with its own And, the criterion before it needs OperatorAfter Nothing.
                If user.EveryThingExceptThis Then
                    StringSql = ""
                    StringSql = StringSql & " And "
                    StringSql = StringSql & " " & In_Table & "." & FieldNameWhere & " Not In ( "
                    StringSql = StringSql & " Select " & FieldNameWhere & " from " & In_Table & " where privateItem = -1 and UserID <> {guid {" & Fieldvalue & "}} ) "
                End If

        End Select

        Select Case OperatorAfter
            Case EOperatorAfter.And
                StringSql = StringSql & " And "
            Case EOperatorAfter.Or
                StringSql = StringSql & " Or "
            Case EOperatorAfter.Nothing

        End Select

        StringSql = StringSql & " "
        Return StringSql
    End Function

End Class
