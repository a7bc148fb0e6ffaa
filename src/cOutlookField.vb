''' <summary>
''' Describes an Outlook field's name, type, user-defined flag and SharePoint field.
''' </summary>
Public Class cOutlookField

    Public FieldName As String
    Public FieldType As Long
    Public UserDefined As Boolean
    Public SharePointField As String

End Class
