''' <summary>
''' Holds a field name and value, plus a CID string.
''' </summary>
Public Class cNameValuePair

    Public FieldName As String
    Public FieldValue As String
    Public CID As String

End Class
