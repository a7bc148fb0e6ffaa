' Holds a field's name, URL and GUID as three public strings.
Imports PublisherProcessSP.PublisherAdmin
Public Class cField
    Public sName As String
    Public sURL As String
    Public GUID As String
End Class
