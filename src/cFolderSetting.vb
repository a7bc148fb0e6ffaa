''' <summary>
''' Loads and saves one folder's publishing settings as registry values under a key built from the
''' folder path and a site-and-list path. ReadFieldsSettings fills the public fields and rebuilds
''' Mappings from the stored mapping text. SaveFieldsSettings writes the same values back, taking
''' the mapping text from Mappings. Both change an empty mail-post type or form type to "0" first.
''' </summary>
Public Class cFolderSetting

    Public strFolderPath As String
    Public strMessageClass As String
    Public strFormType As String
    Public strMailPostType As String

    Public Mappings As cMappings

    Public ListSiteURL As String
    Public ListName As String
    Public ListGUID As String

    ''' <summary>
    ''' Raw mapping text as read from the registry: Outlook;SharePoint pairs joined by colons, which
    ''' cMappings parses.
    ''' </summary>
    Public strFields As String

    Public Function ReadFieldsSettings(ByVal strSiteAndListPath As String) As String
        'Sample Path "Site/Customers/TestDocLib"

        Dim strPath As String

        On Error GoTo L0

        'Build the registry key folder path
        If strFolderPath <> "" Then
            ' Each part is encoded separately and the two are joined with a backslash. With no
            ' folder path, the encoded list path alone is the key.
            strPath = EncodeFolderPath(strFolderPath) & "\" & EncodeFolderPath(strSiteAndListPath)
        Else
            strPath = EncodeFolderPath(strSiteAndListPath)
        End If
10:
20:     strFields = ReadSettingFromRegistry(strPath, "MappingFields", "")

30:     strMessageClass = ReadSettingFromRegistry(strPath, "MessageClass", "")
40:     strMailPostType = ReadSettingFromRegistry(strPath, "MailPostType", "")
50:     strFormType = ReadSettingFromRegistry(strPath, "FormType", "")

60:     If strMailPostType = "" Then strMailPostType = "0"
70:     If strFormType = "" Then strFormType = "0"

80:     ReadFieldsSettings = strFields

90:     Err.Clear()

3:      ListSiteURL = ReadSettingFromRegistry(strPath, "ListURL", "")
4:      ListName = ReadSettingFromRegistry(strPath, "ListName", "")
5:      ListGUID = ReadSettingFromRegistry(strPath, "ListGUID", "")

        ' Mappings is replaced by a new object on every read, so earlier mappings are dropped and
        ' only the text in strFields is kept.
        Mappings = New cMappings
76:     Mappings.FromString(strFields)

        Exit Function
L0:
100:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "WriteFieldsToRegistry")


    End Function

    Public Sub SaveFieldsSettings(ByVal strSiteAndListPath As String)
        'Sample Path "Site/Customers/TestDocLib"

10:     On Error GoTo L0
        Dim strPath As String

        'Build the regstiry key folder path
        If strFolderPath <> "" Then
            strPath = EncodeFolderPath(strFolderPath) & "\" & EncodeFolderPath(strSiteAndListPath)
        Else
            strPath = EncodeFolderPath(strSiteAndListPath)
        End If

20:     If strMailPostType = "" Then strMailPostType = "0"
30:     If strFormType = "" Then strFormType = "0"

50:     WriteSettingToRegistry(strPath, "MessageClass", strMessageClass)
60:     WriteSettingToRegistry(strPath, "MailPostType", strMailPostType)
70:     WriteSettingToRegistry(strPath, "FormType", strFormType)
        WriteSettingToRegistry(strPath, "ListURL", ListSiteURL)
        WriteSettingToRegistry(strPath, "ListName", ListName)
        WriteSettingToRegistry(strPath, "ListGUID", ListGUID)
        ' Mappings must be set before saving. If it is Nothing, this call fails and control goes
        ' to the handler after the other values are already written.
        WriteSettingToRegistry(strPath, "MappingFields", Mappings.ToStringText())

80:
90:     Exit Sub
L0:
100:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "WriteFieldsToRegistry")

    End Sub

End Class
