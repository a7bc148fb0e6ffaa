''' <summary>
''' Actions 0 to 3 of Sub Main as the add-in starts them: publish, update, delete, whole folder.
''' </summary>
Public Class PublishTests

    ''' <summary>
    ''' Each constant is an entry ID, matched against the entryID attribute of the store file. Every
    ''' Run sends Inbox as the folder entry; the other constants name the items that the tests
    ''' publish, update or delete.
    ''' </summary>
    Private Const Inbox As String = "0000000038A1BB1005E5101AA1BB08002B2A56C2F0000002"
    Private Const Quarterly As String = "0000000038A1BB1005E5101AA1BB08002B2A56C2A0000101"
    Private Const Lunch As String = "0000000038A1BB1005E5101AA1BB08002B2A56C2A0000102"
    Private Const Welcome As String = "0000000038A1BB1005E5101AA1BB08002B2A56C2A0000103"
    Private Const Budget As String = "0000000038A1BB1005E5101AA1BB08002B2A56C2A0000401"

    ''' <summary>
    ''' Saves a mapping as the mapping dialogs do: the folder's own, or the common one for "".
    ''' </summary>
    Private Sub Map(ByVal sp As SharePointServer, ByVal strFolder As String, ByVal strList As String, ByVal strMappings As String)
        ' The mapping string goes to cMappings.FromString as it stands. SaveFieldsSettings stores
        ' it under the site URL, a slash and the list name, the same text that Run puts in the
        ' last field of the command (for example ".../sites/demo/Mail").
        Dim objSetting As New cFolderSetting
        objSetting.strFolderPath = strFolder
        objSetting.Mappings = New cMappings
        objSetting.Mappings.FromString(strMappings)
        objSetting.ListSiteURL = sp.SiteURL
        objSetting.ListName = strList
        objSetting.SaveFieldsSettings(sp.SiteURL & "/" & strList)
    End Sub

    ''' <summary>
    ''' Each argument is split at "=" into a name and a value, so "intDeleteOutlookItem=0" writes
    ''' "0" under intDeleteOutlookItem. Only the first two pieces are used, so a value containing
    ''' "=" is cut at that sign.
    ''' </summary>
    Private Sub Options(ByVal ParamArray strNames() As String)
        For Each strName As String In strNames
            WriteSettingToRegistry("", strName.Split("="c)(0), strName.Split("="c)(1))
        Next
    End Sub

    ''' <summary>
    ''' Runs Sub Main with "0|action|folder|store|folder entry|entry IDs|site/list|SharePoint ID".
    ''' </summary>
    Private Sub Run(ByVal sp As SharePointServer, ByVal intAction As Integer, ByVal strFolder As String, ByVal strEntryIDs As String, ByVal strList As String, Optional ByVal strSPID As String = "")
        ' Spaces in the folder path become "*", so "\\Mailbox - Test User\Tasks" is sent as
        ' "\\Mailbox*-*Test*User\Tasks". Several entry IDs travel in one field, joined by vbCrLf.
        Dim strCommand As String = "0|" & intAction & "|" & strFolder.Replace(" ", "*") & "|" & StoreID & "|" & Inbox & "|" & strEntryIDs & "|" & sp.SiteURL & "/" & strList
        If strSPID <> "" Then strCommand = strCommand & "|" & strSPID
        ' A nonzero exit code fails the test here, before any check on the data files.
        Assert.Equal(0, RunProgram(strCommand))
    End Sub

    Private Function Item(ByVal sp As SharePointServer, ByVal strList As String, ByVal strID As String) As XmlElement
        ' The server's data file is reloaded on each call, so the result reflects the last run. It
        ' gives Nothing when no item has that ID, which the delete tests rely on.
        Return CType(sp.List(strList).SelectSingleNode("Items/Item[@ID='" & strID & "']"), XmlElement)
    End Function

    Private Function Store() As XmlDocument
        Dim doc As New XmlDocument
        ' The file is read anew on each call because the program changes it from its own process.
        ' Any edit a test makes must be saved back to this file before the next Run.
        doc.Load(Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE"))
        Return doc
    End Function

    Private Function Outlook(ByVal strEntryID As String) As XmlElement
        Return CType(Store().SelectSingleNode("//*[@entryID='" & strEntryID & "']"), XmlElement)
    End Function

    Private Function Prop(ByVal el As XmlElement, ByVal strName As String) As String
        Dim nod As XmlNode = el.SelectSingleNode("UserProperty[@name='" & strName & "']")
        Return If(nod Is Nothing, Nothing, nod.InnerText)
    End Function

    <Fact>
    Public Sub A_mail_is_published_with_its_attachments_and_published_again_on_the_same_list_item()
        Using sp As New SharePointServer(NewEnvironment())
            ' The common mapping ("") is the one that applies, because this test runs with an
            ' empty folder path.
            Map(sp, "", "Mail", "Subject;Title:Body;MessageBody:CC;MessageBody:Importance;Importance:ReceivedTime;Received:UnRead;Unread")
            Options("intRetainAttachmentsInSharePoint=1", "intRemoveAttachmentsFromOutlook=1", "intUploadOutlookItemAsMSG=1", "intEmbedSharePointURLToOutlook=1")
            ' A second attachment: removing the first must not skip it.
            Dim olBefore As XmlElement = Outlook(Quarterly)
            ' The first Attachment is cloned and renamed, so the item carries two attachments. The
            ' store must be saved because the program reads the file, not this document.
            CType(olBefore.AppendChild(olBefore("Attachment").CloneNode(True)), XmlElement).SetAttribute("fileName", "notes.txt")
            olBefore.OwnerDocument.Save(Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE"))
            ' An entry ID that is not in the store is skipped.
            Run(sp, 0, "", "0000000038A1BB1005E5101AA1BB08002B2A56C2A0009999" & vbCrLf & Quarterly, "Mail")

            ' The sample list already holds one item, so the first item published gets ID 2.
            Dim el As XmlElement = Item(sp, "Mail", "2")
            Assert.Equal("Quarterly report", el.GetAttribute("Title"))
            Assert.Equal("Hello," & vbCrLf & "the quarterly figures are attached." & vbCrLf & "Alice" & vbCrLf & "Bob Smith", el.GetAttribute("MessageBody"))
            Assert.Equal("High", el.GetAttribute("Importance"))
            Assert.Equal("2024-05-06 09:15:00", el.GetAttribute("Received"))
            Assert.Equal("0", el.GetAttribute("Unread"))
            ' Both Outlook attachments are kept in their order, followed by the message file named
            ' after the subject.
            Assert.Equal({"report.txt", "notes.txt", "Quarterly report.msg"}, el.SelectNodes("Attachment/@FileName").Cast(Of XmlNode).Select(Function(n) n.Value).ToArray())
            ' The unknown entry ID added nothing: the list holds the sample item plus this one.
            Assert.Equal(2, sp.List("Mail").SelectNodes("Items/Item").Count)

            Dim ol As XmlElement = Outlook(Quarterly)
            Assert.Equal(sp.SiteURL, Prop(ol, "SharePointSite"))
            Assert.Equal("Mail", Prop(ol, "SharePointList"))
            Assert.Equal("2", Prop(ol, "SharePointItemID"))
            Assert.Equal("olFlagComplete", ol("FlagStatus").InnerText)
            Assert.Contains(">SharePoint URL #2<", ol("HTMLBody").InnerText)
            ' No Attachment element remains, so removal reached the cloned second attachment as
            ' well.
            Assert.Null(ol("Attachment"))

            ol("Subject").InnerText = "Quarterly report, revised"
            ol.OwnerDocument.Save(Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE"))
            ' The update passes no SharePoint ID; the tags written on the Outlook item by the
            ' publish lead back to item 2.
            Run(sp, 1, "", Quarterly, "Mail")
            Assert.Equal("Quarterly report, revised", Item(sp, "Mail", "2").GetAttribute("Title"))
            Assert.Equal(2, sp.List("Mail").SelectNodes("Items/Item").Count)
            ' Splitting on the marker and skipping the first piece leaves one piece per
            ' occurrence. Single proves that republishing did not embed the URL a second time.
            Assert.Single(Split(Outlook(Quarterly)("HTMLBody").InnerText, "SharePoint URL #").Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub A_task_is_published_on_its_folders_mapping_with_choices_and_dates()
        Using sp As New SharePointServer(NewEnvironment())
            ' The task is published with its folder's mapping, not the common one, so Title comes
            ' from Subject and not from Body.
            Map(sp, Mailbox & "\Tasks", "Tasks", "Subject;Title:Status;Status:StartDate;StartDate:DueDate;DueDate:Complete;Complete")
            Map(sp, "", "Tasks", "Body;Title")
            Options("intEmbedSharePointURLToOutlook=1")
            Run(sp, 0, Mailbox & "\Tasks", Budget, "Tasks")

            Dim el As XmlElement = Item(sp, "Tasks", "3")
            Assert.Equal("Prepare budget", el.GetAttribute("Title"))
            Assert.Equal("In Progress", el.GetAttribute("Status"))
            Assert.Equal("2024-05-06 00:00:00", el.GetAttribute("StartDate"))
            Assert.Equal("2024-05-31 00:00:00", el.GetAttribute("DueDate"))
            Assert.Equal("0", el.GetAttribute("Complete"))
            Dim ol As XmlElement = Outlook(Budget)
            Assert.Equal("3", Prop(ol, "SharePointItemID"))
            ' For this task the URL is written as plain text at the start of Body, not into an
            ' HTMLBody link as for the mail.
            Assert.StartsWith("SharePoint URL:" & sp.SiteURL & "/Lists/Tasks/DispForm.aspx?ID=3", ol("Body").InnerText)
            Assert.Null(ol("FlagStatus"))
        End Using
    End Sub

    <Fact>
    Public Sub A_delete_removes_the_list_item_then_empties_the_tags_or_deletes_the_Outlook_item()
        Using sp As New SharePointServer(NewEnvironment())
            Map(sp, "", "Tasks", "Subject;Title")
            Map(sp, "", "Mail", "Subject;Title")
            ' With intDeleteOutlookItem=0, a delete keeps the Outlook item and empties its tags.
            Options("intEmbedSharePointURLToOutlook=1", "intDeleteOutlookItem=0")
            Run(sp, 0, "", Budget, "Tasks")
            ' The delete passes the SharePoint ID that the publish gave the task.
            Run(sp, 2, "", Budget, "Tasks", "3")
            Assert.Null(Item(sp, "Tasks", "3"))
            Dim ol As XmlElement = Outlook(Budget)
            Assert.Equal("", Prop(ol, "SharePointSite") & Prop(ol, "SharePointList") & Prop(ol, "SharePointItemID"))
            ' The embedded URL was taken out again, leaving the Body as it was before publishing.
            Assert.Equal("Draft next year's budget.", ol("Body").InnerText)

            ' Writing the same name again replaces the value, so the next delete also removes the
            ' Outlook item.
            Options("intDeleteOutlookItem=1")
            Run(sp, 0, "", Welcome, "Mail")
            Run(sp, 2, "", Welcome, "Mail", "2")
            Assert.Null(Item(sp, "Mail", "2"))
            Assert.Null(Outlook(Welcome))
        End Using
    End Sub

    <Fact>
    Public Sub A_whole_folder_is_published_with_the_inline_images_of_an_HTML_body()
        Using sp As New SharePointServer(NewEnvironment())
            Map(sp, Mailbox & "\Inbox", "Mail", "Subject;Title:HTMLBody;MessageBody")
            Options("intRetainImagesInSharePoint=1")
            ' An empty entry-ID field with action 3 publishes every item in the folder.
            Run(sp, 3, Mailbox & "\Inbox", "", "Mail")

            ' The sample item comes first, then the folder's items in store order, with IDs 2 to
            ' 4.
            Assert.Equal({"Welcome to the demo site", "Quarterly report", "Team lunch", "Welcome"}, sp.List("Mail").SelectNodes("Items/Item/@Title").Cast(Of XmlNode).Select(Function(n) n.Value).ToArray())
            Dim el As XmlElement = Item(sp, "Mail", "3")
            ' The inline image's source is rewritten to the attachment URL of item 3, the item for
            ' "Team lunch".
            Assert.Contains("<img src=""" & sp.SiteURL & "/Lists/Mail/Attachments/3/logo.png"">", el.GetAttribute("MessageBody"))
            Assert.Equal("logo.png", el("Attachment").GetAttribute("FileName"))
            Assert.Equal("4", Prop(Outlook(Welcome), "SharePointItemID"))
        End Using
    End Sub

    <Fact>
    Public Sub Tags_of_another_list_or_of_a_vanished_list_item_give_a_new_item_and_a_missing_one_is_not_deleted()
        Using sp As New SharePointServer(NewEnvironment())
            Map(sp, "", "Mail", "Subject;Title")
            Dim doc As XmlDocument = Store()
            ' Lunch is tagged with another list, and Welcome with an item ID that the Mail list
            ' does not have.
            For Each strTag As String() In {New String() {Lunch, "Tasks", "1"}, New String() {Welcome, "Mail", "99"}}
                Dim ol As XmlElement = CType(doc.SelectSingleNode("//*[@entryID='" & strTag(0) & "']"), XmlElement)
                ' The tags are added as UserProperty elements, in the form the program reads.
                ol.InnerXml &= "<UserProperty name='SharePointSite' type='olText'>" & sp.SiteURL & "</UserProperty><UserProperty name='SharePointList' type='olText'>" & strTag(1) & "</UserProperty><UserProperty name='SharePointItemID' type='olText'>" & strTag(2) & "</UserProperty>"
            Next
            doc.Save(Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE"))

            ' Neither tag matches an item in Mail, so both items are added as new items 2 and 3,
            ' and item 1 stays unchanged.
            Run(sp, 1, "", Lunch & vbCrLf & Welcome, "Mail")
            Assert.Equal("Welcome to the demo site", Item(sp, "Mail", "1").GetAttribute("Title"))
            Assert.Equal("Team lunch", Item(sp, "Mail", "2").GetAttribute("Title"))
            Assert.Equal("Welcome", Item(sp, "Mail", "3").GetAttribute("Title"))
            Assert.Equal("2", Prop(Outlook(Lunch), "SharePointItemID"))
            Assert.Equal("3", Prop(Outlook(Welcome), "SharePointItemID"))

            ' Deleting item 99, which does not exist, leaves the count at 3 and keeps the Outlook
            ' item.
            Run(sp, 2, "", Quarterly, "Mail", "99")
            Assert.Equal(3, sp.List("Mail").SelectNodes("Items/Item").Count)
            Assert.NotNull(Outlook(Quarterly))
        End Using
    End Sub

End Class
