' Per-folder mapping (MappingMode with a folder path): fChooseLists and fMappings as Sub Main opens them.
Public Class FolderMappingTests

    ''' <summary>
    ''' The Inbox entry ID is StoreID with a suffix. It is set as RootFolderEntryID alongside
    ''' StoreID.
    ''' </summary>
    Private Const InboxID As String = StoreID & "F0000002"

    <Fact>
    Public Sub A_folder_mapping_is_saved_under_the_folder_and_reopens_from_its_lists()
        Using sp As New SharePointServer(NewEnvironment())
            ' These globals describe the root folder in the way Sub Main would set them before the
            ' mapping steps.
            strRootFolderPath = Mailbox & "\Inbox" : RootFolderStoreID = StoreID : RootFolderEntryID = InboxID
            ' OK with the default choice starts a new mapping, which shows as the NEW key.
            OpenFolderMapping(Sub(f) f.cmdOK.PerformClick())
            Assert.Equal("NEW", SelectedRegistryKey)
            ' SelectSiteList opens the list chooser, which picks Mail. The mapping dialog shown
            ' after that maps Subject and saves.
            WhenShown(Of fMappings)(Sub(m) MapAndSave(m, "Subject", "Subject"),
                Sub() WhenShown(Of fChooseSharePointList)(Sub(c) ChooseList(c, sp.SiteURL, "Mail"), Sub() fMappingDialog.SelectSiteList()))

            Dim strKey As String = sp.SiteURL & "/Mail"
            ' A folder's mapping is stored under the encoded folder path, then "\", then the
            ' encoded list URL.
            Assert.Equal("Subject;Title", ReadSettingFromRegistry(EncodeFolderPath(strRootFolderPath) & "\" & EncodeFolderPath(strKey), "MappingFields", ""))
            ' The folder's ConfiguredLists entry starts with list URL;site URL;list name. Only the
            ' prefix is checked because the field after it is not fixed here.
            Assert.StartsWith(strKey & ";" & sp.SiteURL & ";Mail;", ReadSettingFromRegistry(EncodeFolderPath(strRootFolderPath), "ConfiguredLists", ""))

            ' The next run offers the list for this folder and shows the saved mapping.
            OpenFolderMapping(Sub(f)
                                  f.lvLists.Items(0).Selected = True
                                  f.cmdOK.PerformClick()
                              End Sub)
            Assert.Equal(strKey, SelectedRegistryKey)
            Assert.Equal("Subject", GridCell(fMappingDialog, "Subject"))
            ' The current-folder box shows the item type ("Mail or Post Items"), not the folder
            ' path.
            Assert.Equal("Mail or Post Items", fMappingDialog.txtCurrentFolder.Text)
        End Using
    End Sub

    <Fact>
    Public Sub The_list_chooser_offers_only_new_without_lists_and_warns_without_a_selection()
        NewEnvironment()
        strRootFolderPath = Mailbox & "\Inbox"
        OpenFolderMapping(Sub(f)
                              Assert.True(f.optNew.Checked)
                              ' With no configured lists for the folder, only the new-list option
                              ' can be chosen.
                              Assert.False(f.optExisting.Enabled)
                              f.cmdCancel.PerformClick()
                          End Sub, False)
        Assert.Equal("", SelectedRegistryKey)

        ' A seeded ConfiguredLists entry makes the existing option available. OK without selecting
        ' a list must warn and keep the chooser open.
        WriteSettingToRegistry(EncodeFolderPath(strRootFolderPath), "ConfiguredLists", "S/L;S;L;1")
        OpenFolderMapping(Sub(f)
                              f.cmdOK.PerformClick()
                              Assert.True(f.Visible)
                              Assert.Contains("Please select", f.lblWarning.Text)
                              f.cmdCancel.PerformClick()
                          End Sub, False)
        Assert.Equal("", SelectedRegistryKey)
    End Sub

    ' Sub Main's MappingMode steps for strRootFolderPath: fChooseLists, then the folder's setting and fMappings.LoadForm.
    Private Sub OpenFolderMapping(ByVal onChooser As Action(Of fChooseLists), Optional ByVal blnLoad As Boolean = True)
        ' A fresh settings object keeps earlier runs in the same test from carrying over folder
        ' settings.
        objGlobalSettings = New cGlobalSettings
        objGlobalSettings.ReadGeneralSettings()
        fList = New fChooseLists
        WhenShown(Of fChooseLists)(onChooser, Sub() fList.ShowDialog())
        If Not blnLoad Then Return
        fProgressDialog = New frmProgressDialog
        ' The folder path is set before ReadFieldsSettings so the settings are read under this
        ' folder's key.
        objGlobalSettings.FolderSetting.strFolderPath = strRootFolderPath
        objGlobalSettings.FolderSetting.ReadFieldsSettings(SelectedRegistryKey)
        fMappingDialog = New fMappings
        fMappingDialog.FolderSetting = objGlobalSettings.FolderSetting
        fMappingDialog.LoadForm()
    End Sub

    Friend Shared Sub ChooseList(ByVal c As fChooseSharePointList, ByVal strSite As String, ByVal strList As String)
        c.SelectedSiteURL = strSite
        c.SelectedListName = strList
        ' An empty GUID is what these tests pass when they pick a list by name.
        c.SelectedListGUID = ""
        c.cmdConfirm.PerformClick()
    End Sub

    Friend Shared Sub MapAndSave(ByVal m As fCommonMappings, ByVal strOutlook As String, ByVal strCaption As String)
        ' FPS rows are found by the Outlook name, and the caption is written to column 4.
        m.FPS.SetText(4, GridRow(m, strOutlook), strCaption)
        m.cmdSave.PerformClick()
    End Sub

    Friend Shared Function GridRow(ByVal m As fCommonMappings, ByVal strOutlook As String) As Integer
        Dim v As Object = Nothing
        ' Rows are numbered from 1 to DataRowCnt. First throws when no row's column 1 equals the
        ' name, which fails the test.
        Return Enumerable.Range(1, m.FPS.DataRowCnt).First(Function(r) m.FPS.GetText(1, r, v) AndAlso CStr(v) = strOutlook)
    End Function

    Friend Shared Function GridCell(ByVal m As fCommonMappings, ByVal strOutlook As String) As String
        Dim v As Object = Nothing
        ' If GetText returns False, the cell reads as "".
        Return If(m.FPS.GetText(4, GridRow(m, strOutlook), v), CStr(v), "")
    End Function

End Class

' Automatic publishing (AutomationMode): fAutomation, fMappings from it, fProcessAllItems and PublishWholeFolder.
Public Class AutomationTests

    Private Const Inbox As String = Mailbox & "\Inbox"

    <Fact>
    Public Sub A_picked_folder_is_mapped_added_saved_and_Proceed_publishes_its_items()
        Using sp As New SharePointServer(NewEnvironment())
            WhenShown(Of fAutomation)(
                Sub(f)
                    ' Pick Folder raises a window titled "Select Folder", where PickInList chooses
                    ' the Inbox.
                    WhenNewForm(Sub(p) PickInList(p, Inbox), Sub() f.cmdPickFolder.PerformClick(), "Select Folder")
                    Assert.Equal(Inbox, f.txtSelectedFolder.Text)
                    WhenShown(Of fMappings)(Sub(m) FolderMappingTests.MapAndSave(m, "Subject", "Subject"),
                        Sub() WhenShown(Of fChooseSharePointList)(Sub(c) FolderMappingTests.ChooseList(c, sp.SiteURL, "Mail"), Sub() f.cmdFields.PerformClick()))
                    ' The label reports how many fields are mapped: one, Subject.
                    Assert.Equal("1 fields mapped for SharePoint Publishing", f.lblFieldsCount.Text)
                    f.cmdAddFolder.PerformClick()
                    Assert.Equal(1, f.lvFolders.Items.Count)
                    ' Save opens fProcessAllItems, which lists the added folder as new. Proceed
                    ' publishes its existing items.
                    WhenShown(Of fProcessAllItems)(Sub(p)
                                                       Assert.Equal(Inbox, p.lstNew.Items(0))
                                                       p.cmdProceed.PerformClick()
                                                   End Sub, Sub() f.cmdSave.PerformClick())
                End Sub, Sub() RunAutomation())

            Assert.Equal(Monitored(sp), ReadSettingFromRegistry("", "MonitoredFoldersList", ""))
            Assert.Equal("Subject;Title", ReadSettingFromRegistry(MapKey(sp), "MappingFields", ""))
            Assert.StartsWith(sp.SiteURL & "/Mail;", ReadSettingFromRegistry(EncodeFolderPath(Inbox), "ConfiguredLists", ""))
            ' Subset only checks that these three subjects were published, so other items in the
            ' list do not fail the test.
            Assert.Subset(New HashSet(Of String)(Titles(sp)), New HashSet(Of String) From {"Quarterly report", "Team lunch", "Welcome"})
        End Using
    End Sub

    <Fact>
    Public Sub A_monitored_folder_reloads_refuses_a_second_pick_changes_and_is_removed_only_on_Save()
        Using sp As New SharePointServer(NewEnvironment())
            ' SeedInbox saves a Subject mapping and a monitored-folders entry, so fAutomation
            ' opens with the Inbox already listed.
            SeedInbox(sp)
            Dim intItems As Integer = Titles(sp).Count
            WhenShown(Of fAutomation)(
                Sub(f)
                    Assert.Equal(Inbox, f.lvFolders.Items(0).Text)
                    ' The message box (its text is drawn, not a control) is the only answer to a second pick.
                    WhenNewForm(Sub(p) PickInList(p, Inbox),
                        Sub() WhenNewForm(Sub(b) b.DialogResult = DialogResult.OK, Sub() f.cmdPickFolder.PerformClick(), "Publisher Process"), "Select Folder")
                    Assert.Equal(1, f.lvFolders.Items.Count)
                    ' A refused pick leaves no selected folder and no second entry in the folder
                    ' list.
                    Assert.Equal("", f.txtSelectedFolder.Text)
                    f.lvFolders.Items(0).Selected = True
                    ' Adding To to an already published folder makes it show as modified, not new.
                    ' Cancel then publishes nothing, so the item count does not change.
                    WhenShown(Of fMappings)(Sub(m) FolderMappingTests.MapAndSave(m, "To", "To"), Sub() f.cmdFields.PerformClick())
                    f.cmdAddFolder.PerformClick()
                    WhenShown(Of fProcessAllItems)(Sub(p)
                                                       Assert.Equal(0, p.lstNew.Items.Count)
                                                       Assert.Equal(Inbox, p.lstModified.Items(0))
                                                       p.cmdCancel.PerformClick()
                                                   End Sub, Sub() f.cmdSave.PerformClick())
                End Sub, Sub() RunAutomation())
            Assert.Equal("Subject;Title:To;To", ReadSettingFromRegistry(MapKey(sp), "MappingFields", ""))
            Assert.Equal(intItems, Titles(sp).Count)

            ' Remove, then Cancel keeps the folder; Remove, then Save drops it.
            For Each blnSave As Boolean In {False, True}
                WhenShown(Of fAutomation)(Sub(f)
                                              f.lvFolders.Items(0).Selected = True
                                              f.cmdRemoveFolder.PerformClick()
                                              Assert.Equal(0, f.lvFolders.Items.Count)
                                              ' Removing only changes the folder list in the
                                              ' dialog. The stored monitored list changes only
                                              ' when Save is pressed.
                                              If blnSave Then f.cmdSave.PerformClick() Else f.cmdCancel.PerformClick()
                                          End Sub, Sub() RunAutomation())
                Assert.Equal(If(blnSave, "", Monitored(sp)), ReadSettingFromRegistry("", "MonitoredFoldersList", ""))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Stop_on_the_progress_dialog_ends_a_whole_folder_publish_early()
        Using sp As New SharePointServer(NewEnvironment())
            Dim s As cFolderSetting = SeedInbox(sp)
            Dim intItems As Integer = Titles(sp).Count
            For i As Integer = 1 To 20
                ' Twenty extra drafts give the publish enough items that Stop can end it before
                ' the last one.
                Dim objMail As Object = oua.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
                objMail.Subject = "Draft " & i
                objMail.Save()
            Next
            s.strFolderPath = Mailbox & "\Drafts"
            strRootFolderPath = s.strFolderPath
            ' The flag is reset before and after the publish, so it is False around this run
            ' whatever the dialog leaves in it.
            blnSkipBatchProcessing = False
            WhenShown(Of frmProgressDialog2)(Sub(d) d.cmdStop.PerformClick(), Sub() PublishWholeFolder(s))
            blnSkipBatchProcessing = False
            ' At least one draft is published before Stop takes effect, and no more than the 20
            ' created.
            Assert.InRange(Titles(sp).Count - intItems, 1, 20)
        End Using
    End Sub

    ' Sub Main's AutomationMode steps.
    Private Sub RunAutomation()
        objGlobalSettings = New cGlobalSettings
        objGlobalSettings.ReadGeneralSettings()
        fChooseList = New fChooseSharePointList
        Dim f As New fAutomation
        ' Like Sub Main, this sets up fresh general settings and the shared list chooser before
        ' fAutomation, whose own buttons open it.
        f.ShowDialog()
    End Sub

    Private Function SeedInbox(ByVal sp As SharePointServer) As cFolderSetting
        Dim s As New cFolderSetting With {.strFolderPath = Inbox, .ListSiteURL = sp.SiteURL, .ListName = "Mail", .ListGUID = "", .Mappings = New cMappings}
        s.Mappings.FromString("Subject;Title")
        ' Saving under the list key writes the folder's mapping in the form MapKey reads back.
        s.SaveFieldsSettings(sp.SiteURL & "/Mail")
        WriteSettingToRegistry("", "MonitoredFoldersList", Monitored(sp))
        Return s
    End Function

    Private Function Monitored(ByVal sp As SharePointServer) As String
        Return Inbox & ";" & sp.SiteURL & "/Mail"
    End Function

    Private Function MapKey(ByVal sp As SharePointServer) As String
        Return EncodeFolderPath(Inbox) & "\" & EncodeFolderPath(sp.SiteURL & "/Mail")
    End Function

    Private Function Titles(ByVal sp As SharePointServer) As List(Of String)
        ' The titles come from the Title attribute of each Item element in the Mail list.
        Return sp.List("Mail").GetElementsByTagName("Item").Cast(Of XmlElement).Select(Function(e) e.GetAttribute("Title")).ToList()
    End Function

    Private Sub PickInList(ByVal p As Form, ByVal strPath As String)
        Dim lst As ListBox = p.Controls.OfType(Of ListBox).First()
        ' If the path is missing, IndexOf returns -1, which leaves nothing selected. Setting
        ' DialogResult closes the picker as if OK were pressed.
        lst.SelectedIndex = lst.Items.IndexOf(strPath)
        p.DialogResult = DialogResult.OK
    End Sub


End Class
