''' <summary>
''' The defaults a caller hands a detail control for a new record (DefaulValues), keyed by the
''' names of the record's properties.
''' </summary>
Public Module DetailValues
    ''' <summary>
    ''' A new record of a detail form: cleared, the logged-on user's (UserID, and PrivateItem as
    ''' his group allows) where it has those properties, then the caller's defaults.
    ''' </summary>
    Public Sub NewRecord(ByVal Record As Object, ByVal DefaulValues As Hashtable)
        Record.Clear()
        Correction(Record, New Hashtable From {{"UserID", user.UserID}, {"PrivateItem", user.PrivateItem}})
        Correction(Record, DefaulValues)
    End Sub

    ''' <summary>
    ''' Puts the defaults on the cleared record: a Guid property takes a Guid or its text; a key that
    ''' names no property of the record is passed over.
    ''' </summary>
    Public Sub Correction(ByVal Record As Object, ByVal DefaulValues As Hashtable)
        For Each Key As String In DefaulValues.Keys
            Dim Field = Record.GetType.GetProperty(Key, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If Field Is Nothing OrElse Not Field.CanWrite Then Continue For
            Dim Value As Object = DefaulValues(Key)
            If Field.PropertyType Is GetType(Guid) Then
                Value = New Guid(Value.ToString)
            Else
                Value = CTypeDynamic(Value, Field.PropertyType)
            End If
            Field.SetValue(Record, Value)
        Next
    End Sub
End Module
