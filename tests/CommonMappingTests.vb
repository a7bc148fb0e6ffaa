Imports System.Linq

' Common field mapping (MappingMode, empty folder path): fChooseCommonLists, then fCommonMappings.
Public Class CommonMappingTests

    ''' <summary>
    ''' This GUID is handed to the list chooser as the picked Mail list's GUID.
    ''' </summary>
    Private Const MailGUID As String = "{6513270E-269E-4D37-B2A7-4DE452E6B438}"

    ' Sub Main's MappingMode branch with field 2 empty; a new list is the Mail list picked in fChooseSharePointList.
    Private Sub RunCommonMapping(ByVal sp As SharePointServer, ByVal onList As Action(Of fChooseCommonLists), ByVal onGrid As Action(Of fCommonMappings))
        fProgressDialog = New frmProgressDialog
        fCommonList = New fChooseCommonLists
        WhenShown(Of fChooseCommonLists)(onList, Sub() fCommonList.ShowDialog())
        ' An empty key means the list chooser was cancelled, so no mapping dialog opens. That is
        ' why the delete scenario passes Nothing for onGrid.
        If SelectedRegistryKey = "" Then Exit Sub
        fChooseList = New fChooseSharePointList
        ' The progress dialog is shown before LoadForm and closed by EndProgressDialog before any
        ' grid appears, in the same order as Sub Main.
        fProgressDialog.Show()
        ' The empty folder path makes ReadFieldsSettings read a common mapping rather than a
        ' folder's own mapping.
        objGlobalSettings.FolderSetting.strFolderPath = ""
        objGlobalSettings.FolderSetting.ReadFieldsSettings(SelectedRegistryKey)
        fCommonMappingDialog = New fCommonMappings
        fCommonMappingDialog.FolderSetting = objGlobalSettings.FolderSetting
        fCommonMappingDialog.LoadForm()
        EndProgressDialog()
        ' A new mapping reaches the grid only through SelectSiteList, once the chooser confirms
        ' the Mail list. An existing key shows the grid directly.
        If SelectedRegistryKey = "NEW" Then
            WhenShown(Of fCommonMappings)(onGrid,
                Sub() WhenShown(Of fChooseSharePointList)(Sub(c)
                                                               c.SelectedSiteURL = sp.SiteURL
                                                               c.SelectedListName = "Mail"
                                                               c.SelectedListGUID = MailGUID
                                                               c.cmdConfirm.PerformClick()
                                                           End Sub,
                                                           Sub() fCommonMappingDialog.SelectSiteList()))
        Else
            WhenShown(Of fCommonMappings)(onGrid, Sub() fCommonMappingDialog.ShowDialog())
        End If
    End Sub

    Private Shared Function Grid(ByVal f As fCommonMappings) As DataGridView
        ' The rows are read from a DataGridView, which is the first control inside FPS.
        Return CType(f.FPS.Controls(0), DataGridView)
    End Function

    ' Picks a SharePoint caption in the row of an Outlook field, as a user's pick does.
    Private Shared Sub Pick(ByVal f As fCommonMappings, ByVal strOutlook As String, ByVal strCaption As String)
        Dim dgv As DataGridView = Grid(f)
        For r As Integer = 0 To dgv.RowCount - 1
            ' Column 0 holds the Outlook field name and column 3 the SharePoint caption. Only the
            ' first matching row is set before returning.
            If CStr(dgv(0, r).Value) = strOutlook Then dgv(3, r).Value = strCaption : Exit Sub
        Next
        ' Reaching this line means no row has that Outlook field, so the test fails with its name.
        Assert.True(False, "no row " & strOutlook)
    End Sub

    Private Shared Sub ChooseNew(ByVal f As fChooseCommonLists)
        f.optNew.Checked = True
        f.cmdOK.PerformClick()
    End Sub

    Private Shared Function Mapping(ByVal sp As SharePointServer) As String
        ' A common mapping is stored under the encoded list URL (site plus "/Mail"), not under a
        ' folder path.
        Return ReadSettingFromRegistry(EncodeFolderPath(sp.SiteURL & "/Mail"), "MappingFields", "")
    End Function

    <Fact>
    Public Sub A_new_Mail_mapping_is_saved_reopens_with_its_rows_shown_and_is_deleted()
        Dim strDir As String = NewEnvironment()
        Using sp As New SharePointServer(strDir)
            Dim dicOffered As New Dictionary(Of String, String)
            RunCommonMapping(sp, AddressOf ChooseNew,
                Sub(f)
                    Dim dgv As DataGridView = Grid(f)
                    For r As Integer = 0 To dgv.RowCount - 1
                        ' Each entry records the values of columns 1 and 2, then every caption the
                        ' row's drop-down offers, e.g. "Choice False: Importance|[NEW LIST
                        ' FIELD]".
                        dicOffered(CStr(dgv(0, r).Value)) = dgv(1, r).Value & " " & dgv(2, r).Value & ": " & String.Join("|", CType(dgv(3, r), DataGridViewComboBoxCell).Items.Cast(Of Object))
                    Next
                    Pick(f, "Subject", "Subject")
                    Pick(f, "Importance", "Importance")
                    Pick(f, "Body", "Message Body")
                    Pick(f, "HTMLBody", "Message Body")
                    f.cmdSave.PerformClick()
                End Sub)
            ' Each row offers the fields that fit its type; a Choice row only choice fields, since
            ' Save writes its values into the field's choices.
            Assert.Equal("Text False: Subject|From|To|Message Body|Categories|[NEW LIST FIELD]", dicOffered("Subject"))
            Assert.Equal("Choice False: Importance|[NEW LIST FIELD]", dicOffered("Importance"))
            Assert.Equal("Note False: Message Body|[NEW LIST FIELD]", dicOffered("HTMLBody"))
            Assert.Equal("DateTime False: Received|[NEW LIST FIELD]", dicOffered("ReceivedTime"))
            ' Pairs are saved as Outlook field;internal name, joined by ":". Captions become
            ' internal names (Subject→Title, Message Body→MessageBody). The order is Body,
            ' HTMLBody, Importance, Subject, not the order the fields were picked in.
            Assert.Equal("Body;MessageBody:HTMLBody;MessageBody:Importance;Importance:Subject;Title", Mapping(sp))
            ' The entry joins the list URL, site URL, list name and a trailing 0 with ";".
            Assert.Equal(sp.SiteURL & "/Mail;" & sp.SiteURL & ";Mail;0", ReadSettingFromRegistry("", "ConfiguredListsMail", ""))

            ' Reopened: the saved rows are on screen, each with its drop-down.
            Dim dicShown As New Dictionary(Of String, String)
            Dim intItems As Integer
            ' General settings are read again so the list chooser sees the list that the first
            ' save configured.
            objGlobalSettings.ReadGeneralSettings()
            RunCommonMapping(sp, Sub(f)
                                     Assert.True(f.optExisting.Checked)
                                     f.lvLists.Items(0).Selected = True
                                     f.cmdOK.PerformClick()
                                 End Sub,
                Sub(f)
                    Dim dgv As DataGridView = Grid(f)
                    For r As Integer = 0 To dgv.RowCount - 1
                        ' FormattedValue gives the caption shown in the cell. Rows with no caption
                        ' are left out, so only the four saved rows are collected.
                        If CStr(dgv(3, r).FormattedValue) <> "" Then dicShown(CStr(dgv(0, r).Value)) = CStr(dgv(3, r).FormattedValue)
                    Next
                    intItems = CType(dgv(3, 0), DataGridViewComboBoxCell).Items.Count
                    f.cmdExit.PerformClick()
                End Sub)
            Assert.Equal("Body=Message Body HTMLBody=Message Body Importance=Importance Subject=Subject",
                         String.Join(" ", dicShown.OrderBy(Function(p) p.Key).Select(Function(p) p.Key & "=" & p.Value)))
            ' More than one item proves the drop-down was filled with choices, not just holding
            ' the saved value.
            Assert.True(intItems > 1)

            ' Delete drops the settings key and the ConfiguredListsMail entry.
            Dim intLeft As Integer = -1
            objGlobalSettings.ReadGeneralSettings()
            RunCommonMapping(sp, Sub(f)
                                     f.lvLists.Items(0).Selected = True
                                     ' The confirmation box raised by Delete is answered Yes. The
                                     ' item count is then read while the chooser is still open.
                                     WhenNewForm(Sub(box) box.DialogResult = DialogResult.Yes, Sub() f.cmdDelete.PerformClick())
                                     intLeft = f.lvLists.Items.Count
                                     f.cmdCancel.PerformClick()
                                 End Sub, Nothing)
            Assert.Equal(0, intLeft)
            Assert.Equal("", Mapping(sp))
            Assert.Equal("", ReadSettingFromRegistry("", "ConfiguredListsMail", "x"))
        End Using
    End Sub

    <Fact>
    Public Sub Save_adds_a_new_list_field_pushes_its_choices_and_makes_the_HTML_note_rich()
        Dim strDir As String = NewEnvironment()
        ' This setting is written and read before the dialogs open. It is what the RichText check
        ' on MessageBody below relies on.
        WriteSettingToRegistry("", "intRetainImagesInSharePoint", "1")
        objGlobalSettings.ReadGeneralSettings()
        Using sp As New SharePointServer(strDir)
            RunCommonMapping(sp, AddressOf ChooseNew,
                Sub(f)
                    Pick(f, "HTMLBody", "Message Body")
                    WhenNewForm(Sub(box)
                                    ' Choosing [NEW LIST FIELD] raises a box that asks for a name.
                                    ' Its first TextBox gets the field's display name, and its OK
                                    ' button is found with the "&" mnemonic removed.
                                    Descendants(box).OfType(Of TextBox).First().Text = "Sensitivity Level"
                                    Descendants(box).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                                End Sub, Sub() Pick(f, "Sensitivity", "[NEW LIST FIELD]"))
                    f.cmdSave.PerformClick()
                End Sub)
            Dim nodList As XmlElement = sp.List("Mail")
            Dim nodField As XmlElement = CType(nodList.SelectSingleNode("Fields/Field[@DisplayName='Sensitivity Level']"), XmlElement)
            Assert.Equal("Choice", nodField.GetAttribute("Type"))
            ' The new Choice field gets one choice for each Outlook sensitivity value, in this
            ' order.
            Assert.Equal("Normal Personal Private Confidential", String.Join(" ", nodField.SelectNodes("CHOICES/CHOICE").Cast(Of XmlNode).Select(Function(n) n.InnerText)))
            Assert.Equal("TRUE", CType(nodList.SelectSingleNode("Fields/Field[@Name='MessageBody']"), XmlElement).GetAttribute("RichText"))
            ' The new field's internal name is read back from the created field, because Save
            ' generates it.
            Assert.Equal("HTMLBody;MessageBody:Sensitivity;" & nodField.GetAttribute("Name"), Mapping(sp))
        End Using
    End Sub

    <Fact>
    Public Sub Two_Outlook_fields_on_one_text_field_warn_and_save_nothing()
        Dim strDir As String = NewEnvironment()
        Using sp As New SharePointServer(strDir)
            Dim strWarning As String = ""
            RunCommonMapping(sp, AddressOf ChooseNew,
                Sub(f)
                    Pick(f, "Subject", "Subject")
                    ' Two Outlook fields now point at the one Text field Subject, so Save must
                    ' refuse.
                    Pick(f, "To", "Subject")
                    f.cmdSave.PerformClick()
                    strWarning = f.lblWarning.Text
                    ' A refused save keeps the mapping dialog open, so Exit is still needed to
                    ' close it.
                    Assert.True(f.Visible)
                    f.cmdExit.PerformClick()
                End Sub)
            Assert.StartsWith("'Subject' and 'To' cannot be mapped to the same SharePoint field.", strWarning)
            Assert.Equal("", Mapping(sp))
            Assert.Equal("", ReadSettingFromRegistry("", "ConfiguredListsMail", ""))
        End Using
    End Sub

    <Fact>
    Public Sub Specify_URL_moves_the_open_mapping_to_another_list_and_Save_writes_it_there()
        Dim strDir As String = NewEnvironment()
        Using sp As New SharePointServer(strDir)
            RunCommonMapping(sp, AddressOf ChooseNew,
                Sub(f)
                    ' Specify URL opens the list chooser, which picks Tasks with an empty GUID.
                    ' The mapping dialog must be enabled again afterwards.
                    WhenShown(Of fChooseSharePointList)(Sub(c) FolderMappingTests.ChooseList(c, sp.SiteURL, "Tasks"), Sub() f.cmdSharePointListURL.PerformClick())
                    Assert.True(f.Enabled)
                    Pick(f, "Subject", "Title")
                    f.cmdSave.PerformClick()
                End Sub)
            ' The mapping is written under the Tasks list key, where Subject maps to Title.
            Assert.Equal("Subject;Title", ReadSettingFromRegistry(EncodeFolderPath(sp.SiteURL & "/Tasks"), "MappingFields", ""))
        End Using
    End Sub

    Private Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
        ' The walk is depth-first: each control comes first, then all of its descendants. This
        ' reaches a box's TextBox and Buttons even when they sit inside containers.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

End Class
