''' <summary>
''' The Outlook fields shown in the mapping grid, keyed by field name.
''' </summary>
Public Class cOutlookFields

    Public dicList As New Dictionary(Of String, cOutlookField)

    ''' <summary>
    ''' The grid rows as arr(column, row): column 0 the field name, 1 the data type text, 2 "True"
    ''' or "False" for a user-defined field.
    ''' </summary>
    Public Function ToArray() As Object(,)
        Dim arr(,) As Object
        Dim objField As cOutlookField
        Dim lngRow As Integer
1:      On Error GoTo L0
2:      ReDim arr(2, dicList.Count - 1)
3:      lngRow = 0
4:      For Each objField In dicList.Values
5:          arr(0, lngRow) = objField.FieldName
6:          arr(1, lngRow) = GetDataTypeText(objField.FieldType)
7:          arr(2, lngRow) = CStr(objField.UserDefined)
8:          lngRow = lngRow + 1
9:      Next
10:     ToArray = arr
11:     Exit Function
L0:
12:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cOutlookFields.ToArray")
    End Function

End Class
