Public Class SettingsTests

    <Fact>
    Public Sub A_folder_path_and_a_list_URL_make_one_key_each_and_read_back()
        NewEnvironment()
        Dim objSetting As New cFolderSetting
        objSetting.strFolderPath = Mailbox & "\Inbox"
        objSetting.Mappings = New cMappings
        objSetting.Mappings.FromString("Subject;Title:Body;MessageBody")
        objSetting.ListSiteURL = "http://127.0.0.1:1/sites/demo"
        objSetting.ListName = "Mail"
        objSetting.SaveFieldsSettings("http://127.0.0.1:1/sites/demo/Mail")

        Dim objRead As New cFolderSetting
        objRead.strFolderPath = Mailbox & "\Inbox"
        Assert.Equal("Subject;Title:Body;MessageBody", objRead.ReadFieldsSettings("http://127.0.0.1:1/sites/demo/Mail"))
        Assert.Equal("Mail", objRead.ListName)
        Assert.Equal("", New cFolderSetting().ReadFieldsSettings("http://127.0.0.1:1/sites/demo/Mail"))
    End Sub

End Class
