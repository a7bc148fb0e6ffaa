''' <summary>
''' Lets the user keep a set of monitored Outlook folders, each tied to a SharePoint site and list
''' plus field mappings, in MonitoredFoldersSettingsList, a dictionary keyed by folder path that is
''' read on load and kept apart from objGlobalSettings until Save. Picking a folder or selecting a
''' row loads MonitoredFolderSetting into the edit fields. cmdFields fills that setting through the
''' mapping dialog, whose result comes back in objSelectedFolderSetting, and cmdAddFolder stores it
''' in the dictionary. Save compares the dictionary with the global list to find new and changed
''' folders, replaces and writes the global list, stores per-folder field and configured-list
''' settings, and offers to process items for the new and changed folders.
''' </summary>
Public Class fAutomation

    ''' <summary>
    ''' Keyed by strFolderPath; the list view shows that path as each row's text, so row text and
    ''' key must stay equal for selection and removal to find the entry.
    ''' </summary>
    Private MonitoredFoldersSettingsList As cFolderSettings
    ''' <summary>
    ''' The folder being edited; Nothing means none, which makes cmdAddFolder do nothing and
    ''' cmdFields start a new setting.
    ''' </summary>
    Private MonitoredFolderSetting As cFolderSetting

    ''' <summary>
    ''' Rebuilds every row from the dictionary, with the columns folder path, list name and site
    ''' URL.
    ''' </summary>
    Public Sub subPopulateFoldersListView()
10:     On Error GoTo ErrorHandler


30:     lvFolders.Items.Clear()

40:     If MonitoredFoldersSettingsList.dicList.Count > 0 Then

50:         Dim objListItem As ListViewItem
            ' Each row's text is the folder path, which lvFolders_ItemSelectionChanged and
            ' cmdRemoveFolder use as the dictionary key.
            Dim objFolderSetting As cFolderSetting

            For Each objFolderSetting In MonitoredFoldersSettingsList.dicList.Values

80:             With objFolderSetting
90:                 objListItem = lvFolders.Items.Add(.strFolderPath)
                    objListItem.SubItems.Add(.ListName)
                    objListItem.SubItems.Add(.ListSiteURL)
                End With

110:
            Next

130:        objFolderSetting = Nothing
140:        objListItem = Nothing

150:
        End If

170:    Exit Sub
' Erl passes the last line label reached, so a failure while adding a row reports 90.
ErrorHandler:
180:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "subPopulateFoldersListView")
    End Sub

    Private Sub fAutomation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


10:     On Error GoTo ErrorHandler

        ' A fresh list is filled from stored settings; edits stay here until Save copies it into
        ' objGlobalSettings.
        MonitoredFoldersSettingsList = New cFolderSettings


        MonitoredFoldersSettingsList.ReadMonitoredFolders()



20:     subPopulateFoldersListView()


30:     frameNew.Visible = False

40:     subResize()

50:     Exit Sub
' The reported name "frmAuto.Form_Load" differs from the method name.
ErrorHandler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.Form_Load")
    End Sub

    ''' <summary>
    ''' Places the folders frame below either FrameNewFolder (False) or the edit frame frameNew
    ''' (True), then sizes the form to fit. Example: FrameNewFolder at Top 10 and Height 40 puts
    ''' frameFolders at 58, cmdRemoveFolder at 64, and with a frame Height of 200 the form Height
    ''' becomes 290.
    ''' </summary>
    Public Sub subResize(Optional ByVal blnShowSettings As Boolean = False)

        ' Layout errors are ignored here, and Err.Clear at the end leaves no error behind for the
        ' caller.
        On Error Resume Next


10:     If blnShowSettings = False Then

            With frameFolders
20:             .Left = FrameNewFolder.Left
                .Top = FrameNewFolder.Top + FrameNewFolder.Height + 8

30:             frameNew.Visible = False

                cmdRemoveFolder.Top = .Top + 6
            End With

40:
        Else

50:         frameNew.Visible = True

60:         With frameFolders
                .Left = frameNew.Left
                .Top = frameNew.Top + frameNew.Height + 8
                cmdRemoveFolder.Top = .Top + 6
            End With

70:
        End If


80:     Me.Height = frameFolders.Top + frameFolders.Height + 32


        Err.Clear()

    End Sub


    ''' <summary>
    ''' Picks an Outlook folder; an already monitored path only shows a message, while a new one
    ''' clears the fields and opens the edit frame in "Confirm" mode.
    ''' </summary>
    Private Sub cmdPickFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPickFolder.Click

10:     On Error GoTo ErrorHandler

        Dim fldSelectedFolder As Microsoft.Office.Interop.Outlook.MAPIFolder

        ' TopMost is lowered so the folder picker can appear above this form, then restored.
        TopMost = False
20:     fldSelectedFolder = funcPickOutlookFolder(Me)
        TopMost = True

30:     If fldSelectedFolder Is Nothing Then

40:         ResetFields()
50:         txtSelectedFolder.Text = ""
60:         txtSelectedFolder.Tag = ""
            ' A cancelled pick clears the site/list text as well, since ResetFields leaves
            ' tbSiteList alone.
            tbSiteList.Text = ""
70:         subResize()

80:
        Else

90:         If MonitoredFoldersSettingsList.dicList.ContainsKey(fldSelectedFolder.FolderPath) Then

100:            MsgBox("This folder '" & fldSelectedFolder.Name & "' is already been monitored for automatic publishing!" & vbNewLine _
                            & "To make changes, just click it from the Monitored list box below.", MsgBoxStyle.Information, "Publisher Process")

110:
            Else

170:            ResetFields()
                ' The text box gets the full path from funcGetFullFolderPath, and cmdFields later
                ' uses that text as the new setting's strFolderPath.
                tbSiteList.Text = ""
180:            txtSelectedFolder.Text = funcGetFullFolderPath(fldSelectedFolder, ounCurrNameSpace)
190:            txtSelectedFolder.Tag = "publicfolder"

210:            subResize(True)
220:            lblConfirm.Text = "Click 'Confirm' to add this folder/mailbox to the monitored list"
230:            cmdAddFolder.Text = "Confirm && Add Folder >>"

240:
            End If

        End If

250:    fldSelectedFolder = Nothing

260:    Exit Sub
ErrorHandler:
270:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ucFolderMonitoring.cmdPickFolder.Click")
    End Sub


    ''' <summary>
    ''' Clears the current setting and the edit fields but not tbSiteList or the list view.
    ''' </summary>
    Private Sub ResetFields()

        On Error Resume Next

        MonitoredFolderSetting = Nothing

50:     txtSelectedFolder.Text = ""
70:     txtSelectedFolder.Tag = ""

90:     lblFieldsCount.Text = "No fields mapped!"

        Err.Clear()
    End Sub

    ''' <summary>
    ''' Finds new folders (not in the global list) and modified ones, replaces and writes the global
    ''' list, saves each folder's field and configured-list settings, then hides the form and offers
    ''' to process the new and modified folders.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click


10:     On Error GoTo ErrorHandler

30:     Dim objNewFoldersList As New cFolderSettings
        Dim objModifiedFoldersList As cFolderSettings


        Dim objFolderSetting As cFolderSetting

40:     For Each objFolderSetting In MonitoredFoldersSettingsList.dicList.Values
            With objFolderSetting
50:             If objGlobalSettings.MonitoredFoldersSettingsList.dicList.ContainsKey(.strFolderPath) = False Then
60:                 objNewFoldersList.dicList.Add(.strFolderPath, objFolderSetting)
70:
                End If
            End With
80:
        Next

100:    objModifiedFoldersList = New cFolderSettings

120:    Dim objExistingFolderSetting As cFolderSetting

130:    For Each objFolderSetting In MonitoredFoldersSettingsList.dicList.Values

140:        If objGlobalSettings.MonitoredFoldersSettingsList.dicList.ContainsKey(objFolderSetting.strFolderPath) Then

150:            objExistingFolderSetting = objGlobalSettings.MonitoredFoldersSettingsList.dicList(objFolderSetting.strFolderPath)

160:            If (objFolderSetting.Mappings.dicList.Count <> objExistingFolderSetting.Mappings.dicList.Count) _
                    Or (objFolderSetting.strFields <> objExistingFolderSetting.strFields) Then


170:                objModifiedFoldersList.dicList.Add(objFolderSetting.strFolderPath, objFolderSetting)

180:
                End If

190:
            End If
200:
        Next


220:    objGlobalSettings.MonitoredFoldersSettingsList = MonitoredFoldersSettingsList
230:    objGlobalSettings.MonitoredFoldersSettingsList.WriteMonitoredFoldersList()


250:    Dim strListName As String

260:    For Each objFolderSetting In objGlobalSettings.MonitoredFoldersSettingsList.dicList.Values

270:        strListName = objFolderSetting.ListSiteURL & "/" & objFolderSetting.ListName
280:        objFolderSetting.SaveFieldsSettings(strListName)

            ' Runs for every folder, new or not; it only adds to the registry when the site/list
            ' pair is not yet recorded.
            Call AddMonitoredListMappingToConfiguredListsKey(objFolderSetting)

290:
        Next

300:    objFolderSetting = Nothing

320:    Me.Hide()



340:    If objNewFoldersList.dicList.Count > 0 _
            Or objModifiedFoldersList.dicList.Count > 0 Then

350:        Dim fProcessAllItems As New fProcessAllItems

360:        fProcessAllItems.objNewFoldersList = objNewFoldersList
370:        fProcessAllItems.objModifiedFoldersList = objModifiedFoldersList

380:        fProcessAllItems.PromptToProcess()
390:        fProcessAllItems.ShowDialog()

400:
        End If

420:    subSendMessage(1)

440:    Exit Sub
ErrorHandler:
450:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.cmdSave.Click")
    End Sub

    ' Add key for list mapping to the configured lists
    Friend Shared Sub AddMonitoredListMappingToConfiguredListsKey(ByVal objMonitoredFolderSetting As cFolderSetting)

        ' The path is used, encoded, as the registry location of this folder's ConfiguredLists
        ' value; an empty path exits without writing.
        Dim strFolderPath As String = objMonitoredFolderSetting.strFolderPath

        On Error GoTo ErrorHandler

1:      If strFolderPath = "" Then Exit Sub


2:      Dim strSiteURLAndListName As String = objMonitoredFolderSetting.ListSiteURL & "/" & objMonitoredFolderSetting.ListName


4:      Dim strConfiguredLists As String = ReadSettingFromRegistry(EncodeFolderPath(strFolderPath), "ConfiguredLists", "")
        ' Parsed from the stored string with FromString and written back with ToStringValues,
        ' keyed by "site/list", e.g. SiteA and Docs give "SiteA/Docs".
        Dim objConfiguredLists As cConfiguredLists
        ' A new entry gets DefaultList = 1 only when the collection was empty, so the first list
        ' recorded for a folder is its default.
        Dim objConfiguredList As cConfiguredList

5:      objConfiguredLists = New cConfiguredLists

6:      If strConfiguredLists <> "" Then
7:          objConfiguredLists.FromString(strConfiguredLists)
8:
        End If

9:      If objConfiguredLists.DicList.ContainsKey(strSiteURLAndListName) = False Then
10:         objConfiguredList = New cConfiguredList

11:         With objConfiguredList
12:             .Site = objMonitoredFolderSetting.ListSiteURL
13:             .List = objMonitoredFolderSetting.ListName
14:             If objConfiguredLists.DicList.Count = 0 Then
15:                 .DefaultList = 1
16:
                End If
17:             .RegisteryKey = strSiteURLAndListName
18:
            End With

19:         objConfiguredLists.DicList.Add(strSiteURLAndListName, objConfiguredList)
20:         WriteSettingToRegistry(EncodeFolderPath(strFolderPath), "ConfiguredLists", objConfiguredLists.ToStringValues())

21:
        End If

22:
440:    Exit Sub
ErrorHandler:
450:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.AddMonitoredListMappingToConfiguredListsKey")
    End Sub

    ''' <summary>
    ''' Drops this form's edits; objGlobalSettings keeps its list because only Save assigns it.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        MonitoredFoldersSettingsList = Nothing
        Me.Hide()
    End Sub


    ''' <summary>
    ''' Hides this form, runs the mapping dialog (or only list selection when no site/list is set
    ''' yet), and takes the result from objSelectedFolderSetting when it is set.
    ''' </summary>
    Private Sub cmdFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFields.Click


10:     On Error GoTo ErrorHandler

        Dim fMappings As New fMappings
        Dim intMappedFieldCount As Integer

20:     fMappings.Text = "Map fields for automatic publishing to SharePoint"
30:     fMappings.cmdSave.Text = "Save"
40:     fMappings.blnFromAutomation = True

50:     If MonitoredFolderSetting Is Nothing Then
60:         MonitoredFolderSetting = New cFolderSetting
70:         MonitoredFolderSetting.strFolderPath = txtSelectedFolder.Text
80:
        End If

90:     fMappings.FolderSetting = MonitoredFolderSetting

110:    Me.Hide()

112:    fProgressDialog = New frmProgressDialog
114:    fProgressDialog.Show()

120:    fMappings.LoadForm()


122:    If tbSiteList.Text = "" Then
123:        If fMappings.SelectSiteList() = False Then
124:            fMappings.Visible = False
125:            fMappings = Nothing
126:
            End If
        Else
130:        fMappings.ShowDialog()
        End If

140:    EndProgressDialog()

150:    If objSelectedFolderSetting Is Nothing = False Then

160:        MonitoredFolderSetting = objSelectedFolderSetting

170:        intMappedFieldCount = MonitoredFolderSetting.Mappings.dicList.Count
180:        lblFieldsCount.Text = intMappedFieldCount & " fields mapped for SharePoint Publishing"

190:        Dim strListName As String = ""

200:        With MonitoredFolderSetting
210:            If .ListSiteURL <> "" And .ListName <> "" Then
212:                strListName = .ListName & " ( in " & .ListSiteURL & " )"
214:
                End If
            End With

216:        tbSiteList.Text = strListName

218:        objSelectedFolderSetting = Nothing

        End If

        ' A dialog ended by Hide (the list chooser, the mapping's Cancel) leaves the forms it disabled
        ' disabled under Mono, so this form is enabled again before it is shown.
        Me.Enabled = True
220:    Me.Visible = True

230:    On Error Resume Next

        ' fMappings may already be Nothing after a failed list selection; errors from closing it
        ' are ignored under Resume Next.
        fMappings.Close()
250:    fMappings = Nothing


260:    Err.Clear()


270:    Exit Sub
' The form was hidden before the dialog, so the handler also ends the progress dialog and shows
' the form again.
ErrorHandler:
280:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.cmdFields.Click")
        EndProgressDialog()
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Fires on both selection and deselection, loading the affected row's setting into the edit
    ''' frame in "Update" mode.
    ''' </summary>
    Private Sub lvFolders_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvFolders.ItemSelectionChanged

        ' The row text is the dictionary key, so this fetches the stored object itself and edits
        ' change it in place.
        MonitoredFolderSetting = MonitoredFoldersSettingsList.dicList(e.Item.Text)

        If MonitoredFolderSetting Is Nothing = False Then

            lblConfirm.Text = "Click 'Update' to save the settings for this folder/mailbox"
            cmdAddFolder.Text = "Update the changes >>"

            Dim strListName As String = ""

            With MonitoredFolderSetting
                txtSelectedFolder.Text = .strFolderPath
                txtSelectedFolder.Tag = "publicfolder"

                strListName = ""
                ' Text appears only when both site and list are set, e.g. "Docs ( in SiteA )".
                If .ListSiteURL <> "" And .ListName <> "" Then
                    strListName = .ListName & " ( in " & .ListSiteURL & " )"
                End If
            End With

            tbSiteList.Text = strListName

            lblFieldsCount.Text = MonitoredFolderSetting.Mappings.dicList.Count & " fields mapped for SharePoint Publishing"
            subResize(True)

        End If

    End Sub

    ''' <summary>
    ''' Commits MonitoredFolderSetting into the dictionary; an existing key is removed first because
    ''' Dictionary.Add fails on a duplicate key.
    ''' </summary>
    Private Sub cmdAddFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click


10:     On Error GoTo ErrorHandler

20:     If txtSelectedFolder.Text = "" Then
30:         Exit Sub
        End If

50:     If MonitoredFolderSetting Is Nothing Then
60:         Exit Sub
        End If

300:    If MonitoredFoldersSettingsList.dicList.ContainsKey(MonitoredFolderSetting.strFolderPath) Then
310:        MonitoredFoldersSettingsList.dicList.Remove(MonitoredFolderSetting.strFolderPath)
320:
        End If

330:    MonitoredFoldersSettingsList.dicList.Add(MonitoredFolderSetting.strFolderPath, MonitoredFolderSetting)


340:    subPopulateFoldersListView()
350:    subResize()

360:    Exit Sub
ErrorHandler:
370:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.cmdAddFolder.Click")
    End Sub

    ''' <summary>
    ''' Removes the selected row and its entry by the row text; the fields are reset and the frame
    ''' collapsed even when no row is selected.
    ''' </summary>
    Private Sub cmdRemoveFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveFolder.Click

10:     On Error GoTo ErrorHandler

20:     If lvFolders.Items.Count > 0 Then
30:         If lvFolders.SelectedItems.Count > 0 Then
40:             Dim strFolderName As String = lvFolders.SelectedItems(0).Text
50:             lvFolders.Items.Remove(lvFolders.SelectedItems(0))
60:             MonitoredFoldersSettingsList.dicList.Remove(strFolderName)
70:
            End If

80:         ResetFields()
90:         subResize()

100:
        End If

110:    Exit Sub
ErrorHandler:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ucFolderMonitoring.cmdRemoveFolder.Click")
    End Sub

    Private Sub lvFolders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvFolders.SelectedIndexChanged

    End Sub
End Class
