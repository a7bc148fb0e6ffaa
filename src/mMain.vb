' Runs a publisher that Outlook is meant to launch with a "|"-separated command line, and sends
' Outlook items to SharePoint lists. Main picks one of three modes from that text: a mapping mode
' that shows list-choice and field-mapping dialogs, an automation mode that shows fAutomation, and
' a publish mode that creates, updates or deletes items or walks a whole folder. Publishing passes
' from Main or PublishWholeFolder through CreateUpdateItemToSharePoint to ToSharePoint.
' ToSharePoint sends the item through cData, writes the returned ID back into the item's published
' fields and body link, and then sends a token message. The module fields carry the parsed command
' values and the chosen settings key between these routines, so Main must fill them, and
' objGlobalSettings.FolderSetting must hold the target list, before any publishing routine runs.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Module mMain

    ''' <summary>
    ''' The numeric values match the action field (index 1) of the publish-mode command. Main
    ''' converts that text straight to this type, so "2" selects DeleteItem.
    ''' </summary>
    Public Enum enActionMode
        NewItem = 0
        UpdateItem = 1
        DeleteItem = 2
        WholeFolder = 3
    End Enum
    
    Public APP_CODE As String
    ''' <summary>
    ''' Settings key passed to ReadFieldsSettings. It comes from command field 6, from the
    ''' list-choice dialogs, or from PublishWholeFolder. The value "NEW" makes Main ask for a new
    ''' site and list instead of showing the mapping dialog.
    ''' </summary>
    Public SelectedRegistryKey As String
    ''' <summary>
    ''' Each token joins a prefix and the SharePoint ID as text, then converts the result to Long.
    ''' Item 42 gives 100042 when new, 200042 when updated and 300042 when deleted.
    ''' </summary>
    Public Const strNewItemToken As String = "1000"
    Public Const strUpdatedItemToken As String = "2000"
    Public Const strDeleteItemToken As String = "3000"
    Public CommonConfiguredLists As cConfiguredLists
    Public strRootFolderPath As String = ""
    ''' <summary>
    ''' Names of the user-defined fields on each Outlook item that record where it was published:
    ''' site URL, list name and item ID. The embed and remove routines rebuild the DispForm link
    ''' from these three, so they are written and cleared together.
    ''' </summary>
    Public Const PUBLISHED_SITE As String = "SharePointSite"
    Public Const PUBLISHED_LIST As String = "SharePointList"
    Public Const PUBLISHED_ID As String = "SharePointItemID"

    Public Enum enDefaultFolderMode
        MailFolder
        AppointmentFolder
        TaskFolder
        JournalFolder
        ContactFolder
    End Enum
    Public DefaultFolderMode As enDefaultFolderMode
    Public strRootFolderName As String = ""
    ''' <summary>
    ''' Store and entry IDs of the target folder, taken from command fields 3 and 4.
    ''' PublishWholeFolder tries them before falling back to a folder path, and the store ID is also
    ''' used to look up each item.
    ''' </summary>
    Public RootFolderStoreID As String = ""
    Public RootFolderEntryID As String = ""
    ''' <summary>
    ''' Reads the command line, where each "*" becomes a space and "|" separates the fields. The
    ''' fields are: 0 team mode, 1 action, 2 folder path, 3 store ID, 4 folder entry ID, 5 item
    ''' entry IDs joined by CRLF, 6 settings key, and 7 an optional SharePoint ID to delete. Any
    ''' runtime error jumps to Err_Main, which reports it with Erl and skips EndProgressDialog and
    ''' subEnd.
    ''' </summary>
    Public Sub Main()
        ' Raw field 5. For create and update it is split on CRLF and each non-empty ID is
        ' published. For delete it is passed whole as one entry ID, so a delete command carries a
        ' single ID.
        Dim strEntryIDs As String
        Dim varItemIDs As Object
        Dim enAction As enActionMode
        Dim bolRunOK As Boolean
        Dim lngTeamMode As Integer
        Dim strEntryID As String
        Dim strEntryIDList As String = ""
        Dim strStoreID As String
        Dim lngEntryIDCount As Integer
        bolRunOK = False
        strStoreID = ""
        lngEntryIDCount = 0
        Dim strDeletedEntryID As String = ""
        ' From here every runtime error in Main goes to Err_Main. The short Resume Next blocks
        ' below switch that off for one risky statement, and each one restores it afterwards.
        On Error GoTo Err_Main
1:      Application.EnableVisualStyles()
2:      Application.DoEvents()
        
3:      If bolRunOK = False Then
4:          Dim strCommand As String = VB.Command
            ' In MappingMode a non-empty folder path opens the per-folder list chooser, and an
            ' empty path opens the common-list chooser. Either chooser sets SelectedRegistryKey,
            ' and "NEW" leads to a site and list pick whose cancel discards the mapping form. In
            ' publish mode, index 7 is read under Resume Next, so a command with only seven fields
            ' still runs, with an empty deleted ID.
            Dim varStrSplit As Object
5:          If strCommand = "" Then
6:              MsgBox("This application is designed to be executed from Outlook!", MsgBoxStyle.Critical, "Publisher Process")
7:              Return
8:
            Else
9:              strCommand = Trim(VB.Replace(strCommand, "*", " "))

10:             subGetRootCurrent(Outlook.OlDefaultFolders.olFolderCalendar)
11:             LoadSupportFields()
12:
14:             If InStr(strCommand, "MappingMode") > 0 Then
15:
16:                 varStrSplit = VB.Split(strCommand, "|")
17:
18:                 lngTeamMode = varStrSplit(0)
19:                 InitializeWindowsMessagingClass(lngTeamMode)
20:                 strRootFolderPath = varStrSplit(2)
21:                 RootFolderStoreID = varStrSplit(3)
22:                 RootFolderEntryID = varStrSplit(4)
23:
24:
25:                 objGlobalSettings = New cGlobalSettings
26:                 objGlobalSettings.ReadGeneralSettings()
27:
28:                 If strRootFolderPath <> "" Then
29:                     fList = New fChooseLists
3001:                   On Error Resume Next
3002:                   fList.strFolder = oua.ActiveExplorer.CurrentFolder.Name
3003:                   Err.Clear()
3004:                   On Error GoTo Err_Main
30:                     fList.ShowDialog()
31:                     If SelectedRegistryKey <> "" Then
32:                         fProgressDialog.Show()
33:                         objGlobalSettings.FolderSetting.strFolderPath = strRootFolderPath
34:                         objGlobalSettings.FolderSetting.ReadFieldsSettings(SelectedRegistryKey)
35:                         fChooseList = New fChooseSharePointList
36:                         fMappingDialog = New fMappings
37:                         fMappingDialog.FolderSetting = objGlobalSettings.FolderSetting
38:                         fMappingDialog.LoadForm()
39:                         EndProgressDialog()
3005:                       If SelectedRegistryKey = "NEW" Then
3006:                           If fMappingDialog.SelectSiteList = False Then
3007:                               fMappingDialog.Visible = False
3008:                               fMappingDialog = Nothing
                                End If
                            Else
40:                             fMappingDialog.ShowDialog()
                            End If
41:
                        End If
42:                     fList = Nothing
43:
                    Else
44:                     fCommonList = New fChooseCommonLists
45:                     fCommonList.ShowDialog()
46:                     If SelectedRegistryKey <> "" Then
47:                         fChooseList = New fChooseSharePointList
58:                         fProgressDialog.Show()
59:                         objGlobalSettings.FolderSetting.strFolderPath = ""
60:                         objGlobalSettings.FolderSetting.ReadFieldsSettings(SelectedRegistryKey)
61:
62:                         fCommonMappingDialog = New fCommonMappings
63:                         fCommonMappingDialog.FolderSetting = objGlobalSettings.FolderSetting
64:                         fCommonMappingDialog.LoadForm()
65:                         EndProgressDialog()
66:                         If SelectedRegistryKey = "NEW" Then
67:                             If fCommonMappingDialog.SelectSiteList = False Then
670:                                fCommonMappingDialog.Visible = False
671:                                fCommonMappingDialog = Nothing
                                End If
68:
                            Else
69:                             fCommonMappingDialog.ShowDialog()
70:
                            End If
71:
72:
                        End If
73:                     fCommonList = Nothing
74:
                    End If
75:
77:
                ElseIf InStr(strCommand, "AutomationMode") > 0 Then
78:                 varStrSplit = VB.Split(strCommand, "|")
79:                 lngTeamMode = varStrSplit(0)
80:                 InitializeWindowsMessagingClass(lngTeamMode)
81:                 objGlobalSettings = New cGlobalSettings
82:                 objGlobalSettings.ReadGeneralSettings()
83:                 fChooseList = New fChooseSharePointList
84:                 fAutomation.ShowDialog()
85:
                Else
86:                 varStrSplit = VB.Split(strCommand, "|")
87:
88:                 lngTeamMode = varStrSplit(0)
89:                 InitializeWindowsMessagingClass(lngTeamMode)
90:
91:                 enAction = varStrSplit(1)
92:                 strRootFolderPath = varStrSplit(2)
93:                 RootFolderStoreID = varStrSplit(3)
94:                 RootFolderEntryID = varStrSplit(4)
95:                 strEntryIDs = varStrSplit(5)
96:                 varItemIDs = VB.Split(strEntryIDs, vbCrLf)
97:
98:                 SelectedRegistryKey = varStrSplit(6)
99:                 On Error Resume Next
100:                strDeletedEntryID = varStrSplit(7)
101:                Err.Clear()
102:
103:                On Error GoTo Err_Main
104:
105:                objGlobalSettings = New cGlobalSettings
106:                objGlobalSettings.ReadGeneralSettings()
107:                objGlobalSettings.FolderSetting.ReadFieldsSettings(SelectedRegistryKey)
108:
110:
111:                objSharePoint = New cSharePointConnection
112:                If objGlobalSettings.HideProgressBar = 0 Then
                        ' Shown only when HideProgressBar is zero. On the normal path,
                        ' EndProgressDialog closes it after the action.
                        fProgressDialog.Show()
                    End If
113:                funcStartRedemption()
114:                strUserName = funcMailboxName
115:
116:                If enAction = enActionMode.NewItem Or enAction = enActionMode.UpdateItem Then
117:                    For Each strEntryID In varItemIDs
118:                        If strEntryID <> "" Then
119:                            CreateUpdateItemToSharePoint(RootFolderStoreID, strEntryID)
120:
                            End If
121:
                        Next
122:
                    ElseIf enAction = enActionMode.DeleteItem Then
123:
124:                    If strDeletedEntryID <> "" Then
125:                        If DeleteItemFromSharePoint(strDeletedEntryID) Then
126:                            If objGlobalSettings.DeleteOutlookItem Then
127:                                subDeleteOutlookItem(strEntryIDs, RootFolderStoreID)
128:
                                Else
129:                                subEmptyPublishedTagsFromOutlookItem(strEntryIDs, RootFolderStoreID)
130:
                                End If
131:
                                ' Reached only after DeleteItemFromSharePoint returns True and the
                                ' Outlook item has been deleted or stripped of its tags, as
                                ' DeleteOutlookItem chooses. "3000" & "42" gives "300042", which
                                ' converts to the Long 300042. An ID with non-digit characters
                                ' makes the conversion fail, and Err_Main runs.
                                Dim lngToken As Long
132:                            lngToken = strDeleteItemToken & strDeletedEntryID
133:                            subSendMessage(lngToken)
134:
                            End If
135:
                        End If
136:
137:
                    ElseIf enAction = enActionMode.WholeFolder Then
138:
139:                    PublishWholeFolder(objGlobalSettings.FolderSetting)
140:
141:
                    End If
142:
                End If
143:
            End If
        Else
144:
145:
146:        subGetRootCurrent(Outlook.OlDefaultFolders.olFolderCalendar)
147:        LoadSupportFields()
148:        objGlobalSettings = New cGlobalSettings
149:        objGlobalSettings.ReadGeneralSettings()
150:        strRootFolderPath = oua.ActiveExplorer.CurrentFolder.FolderPath
151:        objGlobalSettings.FolderSetting.ReadFieldsSettings(strRootFolderPath)
152:        fChooseList = New fChooseSharePointList
153:        fMappingDialog = New fMappings

154:        fMappingDialog.LoadForm()
155:        fMappingDialog.ShowDialog()
156:
157:
        End If
158:    EndProgressDialog()
159:    subEnd()

        ' Normal exit. Without it, control would fall through into the handler below.
        Exit Sub
Err_Main:
162:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "App.Main")

    End Sub
    ''' <summary>
    ''' Publishes each item of the target folder in enumeration order and shows its own progress
    ''' form. SelectedRegistryKey is rewritten to the site URL and list name joined by "/". The
    ''' setting is copied into objGlobalSettings.FolderSetting because ToSharePoint and the tag
    ''' writers read the target list from there.
    ''' </summary>
    Public Sub PublishWholeFolder(ByVal objFolderSetting As cFolderSetting)
        Dim lngCount As Long
        Dim lngItemCount As Long
        Dim ouiItem As Object
        On Error GoTo Err_PublishWholeFolder
        lngCount = 0
20:     SelectedRegistryKey = objFolderSetting.ListSiteURL & "/" & objFolderSetting.ListName
40:     On Error Resume Next
        ' Looked up by IDs first. If that fails, it is found by strRootFolderPath, or by the
        ' setting's own folder path when the module path is empty. Lookup errors are swallowed, so
        ' a folder that cannot be found leaves this Nothing and nothing is published.
        Dim oufFolder As Outlook.MAPIFolder
50:     oufFolder = ounCurrNameSpace.GetFolderFromID(RootFolderEntryID, RootFolderStoreID)
51:     Err.Clear()
52:     If oufFolder Is Nothing Then
            If strRootFolderPath = "" Then strRootFolderPath = objFolderSetting.strFolderPath
            If strRootFolderPath <> "" Then
53:             On Error Resume Next
54:             oufFolder = funcFolderFromPath(strRootFolderPath, False)
55:             Err.Clear()
            End If
        End If
        ' Restores the handler after the lookups, so errors while publishing are reported.
        On Error GoTo Err_PublishWholeFolder
60:     If Not oufFolder Is Nothing Then
70:         lngItemCount = oufFolder.Items.Count
80:         If lngItemCount > 0 Then
                ' The progress range runs from 0 to the item count read before the loop. For 250
                ' items, the third pass shows "Publishing item 3 of 250".
                Dim ProgressDialog As frmProgressDialog2
90:             ProgressDialog = New frmProgressDialog2
100:            ProgressDialog.pb.Maximum = lngItemCount
110:            ProgressDialog.pb.Minimum = 0
120:            ProgressDialog.Show()

                objGlobalSettings.FolderSetting = objFolderSetting
130:            For Each ouiItem In oufFolder.Items
                    ' blnSkipBatchProcessing is checked before each item, and DoEvents lets the
                    ' forms handle input between items. A flag set during that handling stops the
                    ' batch before the next item is published.
                    If blnSkipBatchProcessing Then Exit For
140:                System.Windows.Forms.Application.DoEvents()
150:                lngCount = lngCount + 1
160:                ProgressDialog.pb.Value = lngCount
170:                ProgressDialog.lblProgress.Text = "Publishing item " & lngCount & " of " & lngItemCount

180:                ToSharePoint(ouiItem)
190:
                Next
200:            On Error Resume Next
210:            ProgressDialog.Close()
220:            ProgressDialog = Nothing
230:            Err.Clear()
240:
            End If
250:
        End If
260:    oufFolder = Nothing
        Exit Sub
Err_PublishWholeFolder:
300:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "App.PublishWholeFolder")
    End Sub
    ''' <summary>
    ''' Removes the publish marks from one item after its SharePoint record is deleted. The link
    ''' goes first, because EmptySharePointURLFromOutlookItem rebuilds it from the published fields,
    ''' which are cleared only afterwards. Mail items also get a flag note. A failed lookup does
    ''' nothing, and save errors are ignored.
    ''' </summary>
    Private Sub subEmptyPublishedTagsFromOutlookItem(ByVal EntryID As String, ByVal StoreID As String)
        Dim ouiCase As Object
        On Error GoTo Err_subEmptyPublishedTagsFromOutlookItem
15:     If ounCurrNameSpace Is Nothing Then
16:         subGetRootCurrent(Outlook.OlDefaultFolders.olFolderCalendar)
17:
        End If
18:     If Not ounCurrNameSpace Is Nothing Then
19:         On Error Resume Next
20:         ouiCase = ounCurrNameSpace.GetItemFromID(EntryID, StoreID)
21:         Err.Clear()
30:         If Not ouiCase Is Nothing Then
31:             EmptySharePointURLFromOutlookItem(ouiCase)
32:             subSetUserDefinedFieldValue(ouiCase, PUBLISHED_SITE, "", VariantType.String, True, True)
33:             subSetUserDefinedFieldValue(ouiCase, PUBLISHED_LIST, "", VariantType.String, True, True)
34:             subSetUserDefinedFieldValue(ouiCase, PUBLISHED_ID, "", VariantType.String, True, True)

35:             If TypeOf ouiCase Is Outlook.MailItem Then
36:                 ouiCase.FlagRequest = "Deleted from SharePoint at '" & FormatDateTime(Now, DateFormat.GeneralDate) & "'"
37:                 ouiCase.FlagStatus = Outlook.OlFlagStatus.olNoFlag
38:
                End If
                                            
39:             On Error Resume Next
40:             ouiCase.Save()
41:
            End If
42:         ouiCase = Nothing
43:
        End If

        Exit Sub
Err_subEmptyPublishedTagsFromOutlookItem:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "App.subEmptyPublishedTagsFromOutlookItem")
    End Sub
    ''' <summary>
    ''' Closes any open inspector without saving, then deletes the item. The variable is typed
    ''' MailItem, so under Resume Next an item that cannot be converted to MailItem leaves it
    ''' Nothing, and that item is not deleted.
    ''' </summary>
    Private Sub subDeleteOutlookItem(ByVal EntryID As String, ByVal StoreID As String)
        Dim ouiCase As Outlook.MailItem
        On Error GoTo Err_subDeleteOutlookItem
15:     If ounCurrNameSpace Is Nothing Then
16:         subGetRootCurrent(Outlook.OlDefaultFolders.olFolderCalendar)
17:
        End If
18:     If Not ounCurrNameSpace Is Nothing Then
19:         On Error Resume Next
20:         ouiCase = ounCurrNameSpace.GetItemFromID(EntryID, StoreID)
21:         Err.Clear()
30:         If Not ouiCase Is Nothing Then
31:             On Error Resume Next
32:             DirectCast(ouiCase, Outlook._MailItem).Close(Outlook.OlInspectorClose.olDiscard)
33:             ouiCase.Delete()
34:             Err.Clear()
35:
            End If
            ouiCase = Nothing
        End If
        Exit Sub
Err_subDeleteOutlookItem:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "App.subDeleteOutlookItem")
    End Sub
    ''' <summary>
    ''' Team mode 0 selects code DPS and messaging class DATA; any other number selects TPS and
    ''' TEAM. Main calls this right after reading field 0 in each command mode.
    ''' </summary>
    Private Sub InitializeWindowsMessagingClass(ByVal TeamMode As Integer)
        If TeamMode = 0 Then
            APP_CODE = "DPS"
            mWindowMessagingClass = New clsWindowMessaging("DATA")
        Else
            APP_CODE = "TPS"
            mWindowMessagingClass = New clsWindowMessaging("TEAM")
        End If
    End Sub
    ''' <summary>
    ''' Sets up the namespace if it is missing, looks the item up by entry ID in the given store,
    ''' and publishes it. An item that cannot be found is skipped without an error.
    ''' </summary>
    Public Function CreateUpdateItemToSharePoint(ByVal StoreID As String, ByVal EntryID As String) As Boolean
        Dim ouiItem As Object
1:      On Error GoTo Err_CreateUpdateItemToSharePoint
2:
15:     If ounCurrNameSpace Is Nothing Then
16:         subGetRootCurrent(Outlook.OlDefaultFolders.olFolderCalendar)
17:
        End If
18:     If Not ounCurrNameSpace Is Nothing Then
19:         On Error Resume Next
20:         ouiItem = ounCurrNameSpace.GetItemFromID(EntryID, StoreID)
21:         Err.Clear()
30:         If Not ouiItem Is Nothing Then
31:             ToSharePoint(ouiItem)
            End If
79:
        End If
81:     ouiItem = Nothing
83:     Exit Function
Err_CreateUpdateItemToSharePoint:
84:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "CreateUpdateItemToSharePoint")
    End Function
    ''' <summary>
    ''' Chooses between create and update from the ID that cData.FromItem reads off the item. It
    ''' then records the result on the item and sends a token for it.
    ''' </summary>
    Public Function ToSharePoint(ByVal ouiItem As Object) As Boolean
        Dim objData As cData
        Dim bolNewItem As Boolean
        Dim strReturnID As String
        Dim flgUpdated As Boolean
        Dim strID As String
        Dim lngToken As Long
1:      On Error GoTo Err_ToSharePoint
3:
4:
5:      bolNewItem = False
30:     If Not ouiItem Is Nothing Then
            ' True for mail and post items only; the value is passed to cData.ToSharePoint as it
            ' is.
            If TypeOf ouiItem Is Outlook.MailItem Or TypeOf ouiItem Is Outlook.PostItem Then bolNewItem = True
31:         objData = New cData
            ' An empty or "0" ID means the item has not been published yet, so a "New" request is
            ' sent instead of "Update".
            strID = objData.FromItem(ouiItem)
49:
50:         If strID <> "" And strID <> "0" Then
51:             flgUpdated = False
52:             strReturnID = objData.ToSharePoint("Update", strID, bolNewItem)
53:             If strReturnID <> "" And strReturnID <> strID Then
54:
55:                 strID = strReturnID
56:                 flgUpdated = True
57:
                End If
58:
            Else
59:             strReturnID = objData.ToSharePoint("New", strID, bolNewItem)
60:             If strReturnID <> "" Then flgUpdated = True
61:
            End If
            ' Worked cases. FromItem gives "17" and Update returns "17": UpdateResponseFlag runs
            ' and the token is 200017. Update returns "23": strID becomes 23, flgUpdated is set,
            ' SaveResponseFlag runs and the token is 100023. FromItem gives "" and New returns
            ' "5": the token is 10005. New returns "": strID stays empty and nothing is written.
            On Error GoTo Err_ToSharePoint
62:         If strID = "0" Or strID = "" Then
63:             strID = strReturnID
64:
            End If
            ' flgUpdated marks a fresh SharePoint record, whether new or re-created under another
            ' ID, whose tags are written in full. Otherwise the tags are refreshed only if the
            ' list link changed.
            If strID <> "" Then
65:             If flgUpdated Then
650:
660:                If SaveResponseFlagToOutlookItem(ouiItem, strID) Then
670:
680:                    lngToken = strNewItemToken & strID
690:                    subSendMessage(lngToken)
                    End If
66:
                Else
700:                If UpdateResponseFlagToOutlookItem(ouiItem, strID) Then
701:                    lngToken = strUpdatedItemToken & strID
702:                    subSendMessage(lngToken)
                    End If
67:
                End If
            End If
77:
        End If
82:     objData = Nothing
83:     Exit Function
Err_ToSharePoint:
84:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ToSharePoint")
    End Function
    ''' <summary>
    ''' Returns False only when Save fails, and the caller then sends no token. The published tags
    ''' are read before they are overwritten below, so an item that was already published passes
    ''' its old link to the embed step, which replaces it. The attachments are stripped
    ''' only when both UploadAttachments and RemoveAttachmentsFromOutlook are non-zero.
    ''' </summary>
    Private Function SaveResponseFlagToOutlookItem(ByRef objCaseItem As Object, ByVal strID As String) As Boolean
        ' The published time, formatted with strDateTimeFormat, goes into the mail flag request.
        Dim strFlagMessage As String
        Dim strExistingSiteURL As String
        ' Stays empty for an item that was never published, so the embed step adds a new banner.
        ' Otherwise it is the stored site passed through fncClearEndSlash, followed by /Lists/,
        ' the list name, /DispForm.aspx?ID= and the stored ID.
        Dim strCaseURL As String = ""
        On Error GoTo Err_SaveResponseFlagToOutlookItem

10:     SaveResponseFlagToOutlookItem = True
20:
30:
40:
50:
60:     strExistingSiteURL = GetFieldValueFromItem(objCaseItem, PUBLISHED_SITE, VariantType.String)
70:     If strExistingSiteURL <> "" Then
80:         strCaseURL = fncClearEndSlash(strExistingSiteURL) & "/Lists/" & GetFieldValueFromItem(objCaseItem, PUBLISHED_LIST, VariantType.String) & "/DispForm.aspx?ID=" & GetFieldValueFromItem(objCaseItem, PUBLISHED_ID, VariantType.String)
90:
        End If
100:
110:    strFlagMessage = "Published Time: " & Format(Now, objGlobalSettings.strDateTimeFormat)

120:    subSetUserDefinedFieldValue(objCaseItem, PUBLISHED_SITE, objGlobalSettings.FolderSetting.ListSiteURL, VariantType.String, True, True)
130:    subSetUserDefinedFieldValue(objCaseItem, PUBLISHED_LIST, objGlobalSettings.FolderSetting.ListName, VariantType.String, True, True)
140:    subSetUserDefinedFieldValue(objCaseItem, PUBLISHED_ID, strID, VariantType.String, True, True)
160:    EmbedSharePointURLToOutlookItem(strID, objCaseItem, strCaseURL)

180:    If TypeOf objCaseItem Is Outlook.MailItem Then
190:        objCaseItem.FlagRequest = strFlagMessage
200:        objCaseItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
210:
        End If
        
211:    If objGlobalSettings.UploadAttachments <> 0 And objGlobalSettings.RemoveAttachmentsFromOutlook <> 0 Then
212:
            ' Attachments are removed from the object that GetSafeObject returns. If it returns
            ' Nothing, the attachments stay.
            Dim objOutlookItem As Object
213:        objOutlookItem = GetSafeObject(objCaseItem)
214:        If objOutlookItem IsNot Nothing Then
215:            RemoveAllAttachmentsFromOutlookItem(objOutlookItem)
216:
            End If
217:        objOutlookItem = Nothing
        End If
220:    On Error Resume Next
230:    objCaseItem.Save()
240:    If Err.Number <> 0 Then
250:        SaveResponseFlagToOutlookItem = False
260:
        End If
270:    Err.Clear()

280:    Exit Function
Err_SaveResponseFlagToOutlookItem:
290:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "SaveResponseFlagToOutlookItem")

    End Function
    ''' <summary>
    ''' Deletes each attachment whose content ID is empty and keeps those that have one, since an
    ''' HTML body can refer to those inline by cid. An item without an Attachments collection is
    ''' left as it is, and no error is reported.
    ''' </summary>
    Public Sub RemoveAllAttachmentsFromOutlookItem(ByRef ouiSource As Object)
1:
2:
        Dim msgAttachments As Object
        Dim itmAttachment As Object
        Dim strContentID As String = ""
        Dim i As Integer
7:      On Error GoTo Err_RemoveAllAttachmentsFromOutlookItem
9:      If ouiSource Is Nothing Then
11:         Exit Sub
12:
        Else
            On Error Resume Next
13:         msgAttachments = ouiSource.Attachments
14:         If Err.Number <> 0 Then
15:             Err.Clear()
17:             Exit Sub
18:
            End If
            On Error GoTo Err_RemoveAllAttachmentsFromOutlookItem
24:         If msgAttachments.Count > 0 Then
                ' Counts down, so a deletion does not move the attachments still to be checked.
28:             For i = msgAttachments.Count To 1 Step -1
                    itmAttachment = msgAttachments.Item(i)
                    ' The value is trimmed, so a content ID made only of spaces counts as empty
                    ' and that attachment is deleted.
                    strContentID = Trim(itmAttachment.Fields(&H3712001E)) 'PR_ATTACH_CONTENT_ID
                    If strContentID = "" Then
                        itmAttachment.Delete()

                    End If
47:
                Next
48:
            End If
        End If
63:     itmAttachment = Nothing
64:     msgAttachments = Nothing
65:     Exit Sub
Err_RemoveAllAttachmentsFromOutlookItem:
66:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "RemoveAllAttachmentsFromOutlookItem")
    End Sub
    ''' <summary>
    ''' Compares the link built from the stored published fields with the one built from the current
    ''' list setting and strID. Only when they differ does it re-embed, rewrite the three fields,
    ''' flag mail and save. When they match it changes nothing and returns True, so ToSharePoint
    ''' still sends the update token. The stored link always contains "/Lists/", so it is never
    ''' empty, and the embed step either swaps it in the body or adds a banner when it is absent.
    ''' </summary>
    Private Function UpdateResponseFlagToOutlookItem(ByRef objCaseItem As Object, ByVal strID As String) As Boolean
        Dim strExistingListName As String
        Dim strExistingSiteURL As String
        Dim strExistingListURL As String
        Dim strExistingID As String
        Dim strCaseURL As String
        Dim strFlagMessage As String
        On Error GoTo Err_UpdateResponseFlagToOutlookItem
        UpdateResponseFlagToOutlookItem = True

        strFlagMessage = "Published Time: " & Format(Now, objGlobalSettings.strDateTimeFormat)
10:     strCaseURL = fncClearEndSlash(objGlobalSettings.FolderSetting.ListSiteURL) & "/Lists/" & objGlobalSettings.FolderSetting.ListName & "/DispForm.aspx?ID=" & strID

30:     strExistingSiteURL = GetFieldValueFromItem(objCaseItem, PUBLISHED_SITE, VariantType.String)

40:     strExistingListName = GetFieldValueFromItem(objCaseItem, PUBLISHED_LIST, VariantType.String)

50:     strExistingID = GetFieldValueFromItem(objCaseItem, PUBLISHED_ID, VariantType.String)

70:     strExistingListURL = fncClearEndSlash(strExistingSiteURL) & "/Lists/" & strExistingListName & "/DispForm.aspx?ID=" & strExistingID

80:     If strExistingListURL <> strCaseURL Then
90:         EmbedSharePointURLToOutlookItem(strID, objCaseItem, strExistingListURL)

100:        subSetUserDefinedFieldValue(objCaseItem, PUBLISHED_SITE, objGlobalSettings.FolderSetting.ListSiteURL, VariantType.String, True, True)
110:        subSetUserDefinedFieldValue(objCaseItem, PUBLISHED_LIST, objGlobalSettings.FolderSetting.ListName, VariantType.String, True, True)
120:        subSetUserDefinedFieldValue(objCaseItem, PUBLISHED_ID, strID, VariantType.String, True, True)
130:        If TypeOf objCaseItem Is Outlook.MailItem Then
140:            objCaseItem.FlagRequest = strFlagMessage
150:            objCaseItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
160:
            End If
170:        On Error Resume Next
180:        objCaseItem.Save()
190:        If Err.Number <> 0 Then
200:            UpdateResponseFlagToOutlookItem = False
210:
            End If
220:        Err.Clear()
        End If

83:     Exit Function
Err_UpdateResponseFlagToOutlookItem:
84:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "UpdateResponseFlagToOutlookItem")
    End Function
    ''' <summary>
    ''' Puts a link to SharePoint item CaseID in the current list into the item body, and can also
    ''' open that link in the browser. Nothing happens when the list site or list name setting is
    ''' empty. HTML message classes get the old link swapped in place when strExistingItemSiteURL is
    ''' found in the body, or else a right-aligned banner added at the top. Other classes get a
    ''' "SharePoint URL:" line added before the plain body. The item is not saved here.
    ''' </summary>
    Public Sub EmbedSharePointURLToOutlookItem(ByVal CaseID As String, ByRef objOutlookItem As Object, Optional ByVal strExistingItemSiteURL As String = "")
        Dim strOutput As String
        Dim strMD As String
        ' True means a banner must be added: either no old link was given, or it is not in the
        ' body.
        Dim flgAlreadyExists As Boolean
        Dim strCasURL As String
        ' The target list comes from objGlobalSettings.FolderSetting, not from the item, so
        ' callers set that first; PublishWholeFolder does this before its loop.
        Dim strListSiteURL As String
        Dim strListName As String
        On Error GoTo Err_EmbedSharePointURLToOutlookItem
        flgAlreadyExists = False
40:     strListSiteURL = objGlobalSettings.FolderSetting.ListSiteURL
50:     strListName = objGlobalSettings.FolderSetting.ListName

70:     strCasURL = fncClearEndSlash(strListSiteURL) & "/Lists/" & strListName & "/DispForm.aspx?ID=" & CaseID

71:     If strListSiteURL <> "" And strListName <> "" Then

72:         If objGlobalSettings.OpenPublishedItemInWebBrowser Then
73:
74:
75:             On Error Resume Next

76:             System.Diagnostics.Process.Start(strCasURL)

77:             Err.Clear()
            End If

            ' Browser errors above are ignored; the handler is restored before the body is
            ' changed.
            On Error GoTo Err_EmbedSharePointURLToOutlookItem

30:         If objGlobalSettings.EmbedSharePointURLToOutlook Then
20:             Select Case UCase(objOutlookItem.MessageClass)

                    ' MessageClass is upper-cased and compared with upper-case constants, so class
                    ' names match whatever their case.
                    Case "IPM.NOTE", "IPM.POST", UCase("IPM.Note.Rules.OofTemplate.Microsoft")

82:                     strMD = GetSafeBodyFromOutlookItem(objOutlookItem, False)
83:                     If strExistingItemSiteURL <> "" Then
84:                         If InStr(strMD, strExistingItemSiteURL) > 0 Then
85:                             strMD = VB.Replace(strMD, strExistingItemSiteURL, strCasURL)
86:                             objOutlookItem.htmlbody = strMD
87:
                            Else
88:                             flgAlreadyExists = True
89:
                            End If
90:
                        Else
91:                         flgAlreadyExists = True
92:
                        End If
93:
94:                     If flgAlreadyExists = True Then
80:                         strOutput = "&nbsp;&nbsp;&nbsp;<a href=" & chr(34) & strCasURL & chr(34) & "><b><font size=" & chr(34) & "1" & chr(34) & " face=" & chr(34) & "Tahoma" & chr(34) & ">SharePoint URL #" & CaseID & "</font></b></a>"
                            If strOutput = "" Then Exit Sub

                            Dim objItem As Object

120:                        objItem = objOutlookItem

121:                        If strExistingItemSiteURL <> "" Then
122:                            strMD = VB.Replace(strMD, strExistingItemSiteURL & vbCrLf & vbCrLf, "")
123:                            strMD = VB.Replace(strMD, strExistingItemSiteURL & vbCrLf, "")
124:                            strMD = VB.Replace(strMD, strExistingItemSiteURL, "")
125:
                            End If

130:                        objItem.HTMLBody = "<div align=" & chr(34) & "right" & chr(34) & "><table border=" & chr(34) & "0" & chr(34) & " width=" & chr(34) & "100%" & chr(34) & " cellspacing=" & chr(34) & "1" & chr(34) & " cellpadding=" & chr(34) & "0" & chr(34) & "><tr><td align=" & chr(34) & "right" & chr(34) & ">" & strOutput & "</td></tr></table></div>" & vbCrLf & strMD
140:
150:                        objItem = Nothing

                        End If

                    ' Any other class, such as appointments, tasks or contacts, is treated as
                    ' plain text. The three Replace passes run from longest to shortest, so "U" &
                    ' CRLF & CRLF & "Text" becomes "Text" and no blank lines are left behind.
                    Case Else
151:                    strMD = GetSafeBodyFromOutlookItem(objOutlookItem, True)

152:                    If strExistingItemSiteURL <> "" Then
153:                        strMD = VB.Replace(strMD, strExistingItemSiteURL & vbCrLf & vbCrLf, "")
154:                        strMD = VB.Replace(strMD, strExistingItemSiteURL & vbCrLf, "")
155:                        strMD = VB.Replace(strMD, strExistingItemSiteURL, "")
156:
                        End If

157:                    objOutlookItem.Body = "SharePoint URL:" & strCasURL & vbCrLf & vbCrLf & strMD
158:
160:
                End Select

            End If
        End If

        Exit Sub
Err_EmbedSharePointURLToOutlookItem:
2220:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailManager.GetCaseOutlookEmbedURL")
    End Sub
    ''' <summary>
    ''' Rebuilds the exact banner markup that EmbedSharePointURLToOutlookItem adds and deletes it
    ''' from the body. Any change to that banner there must be copied here, or old banners stay in
    ''' published items. Nothing is done unless all three published fields are non-empty. The item
    ''' is not saved here; the caller saves it.
    ''' </summary>
    Public Sub EmptySharePointURLFromOutlookItem(ByRef objOutlookItem As Object)
        Dim strOutput As String
        Dim strMD As String
        Dim strCaseID As String
        Dim strCasURL As String
        Dim strListSiteURL As String
        Dim strListName As String
        Dim strDivAttachments As String
        On Error GoTo Err_EmptySharePointURLFromOutlookItem
40:     strListSiteURL = GetFieldValueFromItem(objOutlookItem, PUBLISHED_SITE, VariantType.String)
41:     strListName = GetFieldValueFromItem(objOutlookItem, PUBLISHED_LIST, VariantType.String)
42:     strCaseID = GetFieldValueFromItem(objOutlookItem, PUBLISHED_ID, VariantType.String)

70:     strCasURL = fncClearEndSlash(strListSiteURL) & "/Lists/" & strListName & "/DispForm.aspx?ID=" & strCaseID

71:     If strListSiteURL <> "" And strListName <> "" And strCaseID <> "" Then

20:         Select Case UCase(objOutlookItem.MessageClass)

                ' The anchor and banner are rebuilt with the same text as in
                ' EmbedSharePointURLToOutlookItem. They are then removed in three passes, whole
                ' banner, bare anchor and bare link, so leftovers of a partly changed banner go as
                ' well.
                Case "IPM.NOTE", "IPM.POST", UCase("IPM.Note.Rules.OofTemplate.Microsoft")

73:                 strOutput = "&nbsp;&nbsp;&nbsp;<a href=" & chr(34) & strCasURL & chr(34) & "><b><font size=" & chr(34) & "1" & chr(34) & " face=" & chr(34) & "Tahoma" & chr(34) & ">SharePoint URL #" & strCaseID & "</font></b></a>"
74:                 strDivAttachments = "<div align=" & chr(34) & "right" & chr(34) & "><table border=" & chr(34) & "0" & chr(34) & " width=" & chr(34) & "100%" & chr(34) & " cellspacing=" & chr(34) & "1" & chr(34) & " cellpadding=" & chr(34) & "0" & chr(34) & "><tr><td align=" & chr(34) & "right" & chr(34) & ">" & strOutput & "</td></tr></table></div>"
75:                 strMD = GetSafeBodyFromOutlookItem(objOutlookItem, False)
76:
77:                 strMD = VB.Replace(strMD, strDivAttachments, "")
78:                 strMD = VB.Replace(strMD, strOutput, "")
79:                 strMD = VB.Replace(strMD, strCasURL, "")
80:                 objOutlookItem.HTMLBody = strMD
                ' Plain-text classes. After the label pass, the link is removed with two trailing
                ' CRLFs, then one, then none, longest first, so the blank lines written after it
                ' go too.
                Case Else
91:                 strMD = GetSafeBodyFromOutlookItem(objOutlookItem, True)
                    ' The label EmbedSharePointURLToOutlookItem puts before the link goes with it.
                    strMD = VB.Replace(strMD, "SharePoint URL:" & strCasURL, strCasURL)

92:                 strMD = VB.Replace(strMD, strCasURL & vbCrLf & vbCrLf, "")
93:                 strMD = VB.Replace(strMD, strCasURL & vbCrLf, "")
94:                 strMD = VB.Replace(strMD, strCasURL, "")

95:                 objOutlookItem.Body = strMD

            End Select

        End If

        Exit Sub
Err_EmptySharePointURLFromOutlookItem:
2220:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailManager.EmptySharePointURLFromOutlookItem")
    End Sub
    ''' <summary>
    ''' Mail and post folders share the mail list set. Any other default item type returns Nothing,
    ''' so callers need to check for it.
    ''' </summary>
    Public Function GetCommonSharePointListsFolderType(ByVal oufFolder As Outlook.MAPIFolder) As cConfiguredLists
        On Error GoTo Err_GetCommonSharePointListsFolderType

        Dim oulItemType As cConfiguredLists = Nothing
        Select Case oufFolder.DefaultItemType
            Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
                oulItemType = objGlobalSettings.objConfiguredListsMail
            Case Outlook.OlItemType.olAppointmentItem
                oulItemType = objGlobalSettings.objConfiguredListsAppointment
            Case Outlook.OlItemType.olTaskItem
                oulItemType = objGlobalSettings.objConfiguredListsTask
            Case Outlook.OlItemType.olJournalItem
                oulItemType = objGlobalSettings.objConfiguredListsJournal
            Case Outlook.OlItemType.olContactItem
                oulItemType = objGlobalSettings.objConfiguredListsContact
        End Select
        GetCommonSharePointListsFolderType = oulItemType
        Exit Function
Err_GetCommonSharePointListsFolderType:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.GetCommonSharePointListsFolderType")
    End Function
    ''' <summary>
    ''' GetFolderFromID takes the entry ID first and the store ID second. A failed lookup is
    ''' swallowed and the function returns Nothing.
    ''' </summary>
    Public Function GetOutlookFolderFromStoreIDEntryID(ByVal StoreID As String, ByVal EntryID As String) As Object
        Dim oufCurrent As Outlook.MAPIFolder
1:      On Error GoTo Err_GetOutlookItemFromStoreIDEntryID
2:
15:     If ounCurrNameSpace Is Nothing Then
16:         subGetRootCurrent(Outlook.OlDefaultFolders.olFolderCalendar)
17:
        End If
18:     If Not ounCurrNameSpace Is Nothing Then
19:         On Error Resume Next
20:         oufCurrent = ounCurrNameSpace.GetFolderFromID(EntryID, StoreID)
21:         Err.Clear()
30:         If Not oufCurrent Is Nothing Then
                GetOutlookFolderFromStoreIDEntryID = oufCurrent
            End If
79:
        End If
81:     oufCurrent = Nothing
83:     Exit Function
Err_GetOutlookItemFromStoreIDEntryID:
84:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "GetOutlookItemFromStoreIDEntryID")
    End Function
    ''' <summary>
    ''' Gives a display label for a folder's item type. Types other than the five listed leave the
    ''' result Nothing.
    ''' </summary>
    Public Function GetDefaultFolderTypeName(ByVal oufFolder As Outlook.MAPIFolder) As String
        Select Case oufFolder.DefaultItemType
            Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
                GetDefaultFolderTypeName = "Mail or Post Items"
            Case Outlook.OlItemType.olAppointmentItem
                GetDefaultFolderTypeName = "Appointment Items"
            Case Outlook.OlItemType.olTaskItem
                GetDefaultFolderTypeName = "Task Items"
            Case Outlook.OlItemType.olJournalItem
                GetDefaultFolderTypeName = "Journal Items"
            Case Outlook.OlItemType.olContactItem
                GetDefaultFolderTypeName = "Contact Items"
        End Select

    End Function

End Module
