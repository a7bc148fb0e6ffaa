''' <summary>
''' Pairs one Outlook field name with its SharePoint field name.
''' </summary>
Public Class cMapping

    Public OutlookField As String

    Public SharePointField As String

End Class
