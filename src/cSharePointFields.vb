''' <summary>
''' The fields of a SharePoint list that can take Outlook values, keyed by internal name.
''' </summary>
Public Class cSharePointFields

    Public dicList As New Dictionary(Of String, cSharePointField)

    ''' <summary>
    ''' Tab-separated captions of the fields whose SharePoint type can hold a value of the grid's
    ''' data type, followed by "[NEW LIST FIELD]".
    ''' </summary>
    Public Function ToDropDownList(ByVal strDataType As String, ByVal strOutlookField As String) As String
        Dim objField As cSharePointField
        Dim strList As String = ""
1:      On Error GoTo L0
2:      For Each objField In dicList.Values
3:          If FieldTakes(objField.FieldType, strDataType) Then
4:              strList = strList & objField.Caption & vbTab
5:          End If
6:      Next
7:      ToDropDownList = strList & "[NEW LIST FIELD]"
8:      Exit Function
L0:
9:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cSharePointFields.ToDropDownList")
    End Function

    ''' <summary>
    ''' Whether a SharePoint field of type strFieldType can hold a value of the grid's data type.
    ''' </summary>
    Private Function FieldTakes(ByVal strFieldType As String, ByVal strDataType As String) As Boolean
        Select Case strFieldType
            Case "Note"
                FieldTakes = (strDataType = "Text" Or strDataType = "Note")
            Case "Text"
                ' Not "Choice": Save pushes a Choice row's values into its field as CHOICES, which
                ' would turn a text field into a choice field.
                FieldTakes = (strDataType = "Text" Or strDataType = "Number")
            Case "DateTime"
                FieldTakes = (strDataType = "DateTime")
            Case "Number"
                FieldTakes = (strDataType = "Number")
            Case "Boolean"
                FieldTakes = (strDataType = "Boolean")
            Case "Choice"
                FieldTakes = (strDataType = "Choice")
            Case Else
                FieldTakes = False
        End Select
    End Function

    ''' <summary>
    ''' The internal name of the first field with this caption; "" when there is none.
    ''' </summary>
    Public Function GetSharePointFieldName(ByVal strCaption As String) As String
        Dim objField As cSharePointField
1:      On Error GoTo L0
2:      GetSharePointFieldName = ""
3:      For Each objField In dicList.Values
4:          If objField.Caption = strCaption Then
5:              GetSharePointFieldName = objField.Name
6:              Exit For
7:          End If
8:      Next
9:      Exit Function
L0:
10:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cSharePointFields.GetSharePointFieldName")
    End Function

    ''' <summary>
    ''' True when the field is a Note, which may take several Outlook fields.
    ''' </summary>
    Public Function GetDataType(ByVal strFieldName As String) As Boolean
        GetDataType = False
        If strFieldName Is Nothing Then Exit Function
        If dicList.ContainsKey(strFieldName) Then
            GetDataType = (dicList(strFieldName).FieldType = "Note")
        End If
    End Function

End Class

''' <summary>
''' One field of a SharePoint list, read from a Field node of the list schema.
''' </summary>
Public Class cSharePointField

    Public Name As String
    Public Caption As String
    Public FieldType As String
    Public Hidden As Boolean
    Public bReadOnly As Boolean

    Public Sub FromXML(ByVal objNode As System.Xml.XmlNode)
1:      On Error GoTo L0
2:      Name = cSharePointConnection.fncAttribute(objNode, "Name")
3:      Caption = cSharePointConnection.fncAttribute(objNode, "DisplayName")
4:      FieldType = cSharePointConnection.fncAttribute(objNode, "Type")
5:      Hidden = (UCase(cSharePointConnection.fncAttribute(objNode, "Hidden")) = "TRUE")
6:      bReadOnly = (UCase(cSharePointConnection.fncAttribute(objNode, "ReadOnly")) = "TRUE")
7:      Exit Sub
L0:
8:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cSharePointField.FromXML")
    End Sub

End Class
