''' <summary>
''' Lets the user pick an Outlook item type (Mail, Appointment, Task, Journal or Contact), lists the
''' SharePoint lists already configured for that type, and choose either one of them or a new
''' mapping. On load the type combo is filled and preselected from the current folder type, which
''' fills lvLists through cbTypes_SelectedIndexChanged from the matching objGlobalSettings
''' collection. OK or a double-click sets the shared values SelectedRegistryKey,
''' CommonConfiguredLists and DefaultFolderMode and hides the form, while Cancel leaves
''' SelectedRegistryKey empty. Delete removes the mapping's registry key, its dictionary entry and
''' stored setting, then its row. Every Select Case relies on the same combo order, 0 Mail through 4
''' Contact.
''' </summary>
Public Class fChooseCommonLists

    Private Sub fChooseCommonLists_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting SelectedIndex raises SelectedIndexChanged, which fills lvLists before the count
        ' check, so the option buttons follow the list. If the folder type matches none of the
        ' five, the index stays -1, the list is not filled, and only the new-mapping option is
        ' left usable.
        On Error GoTo ErrorHandler


1:      cbTypes.Items.Add("Mail")
2:      cbTypes.Items.Add("Appointment")
3:      cbTypes.Items.Add("Task")
4:      cbTypes.Items.Add("Journal")
5:      cbTypes.Items.Add("Contact")

6:      Dim mFolderType As enDefaultFolderMode

7:      mFolderType = GetOutlookFolderType()
8:      ' if your are on Mail Folder and calling the mapping...
9:      If mFolderType = enDefaultFolderMode.MailFolder Then
10:         cbTypes.SelectedIndex = 0
11:
        ElseIf mFolderType = enDefaultFolderMode.AppointmentFolder Then
12:
13:         cbTypes.SelectedIndex = 1
14:
        ElseIf mFolderType = enDefaultFolderMode.TaskFolder Then
15:         cbTypes.SelectedIndex = 2
16:
        ElseIf mFolderType = enDefaultFolderMode.JournalFolder Then
17:         cbTypes.SelectedIndex = 3
18:
        ElseIf mFolderType = enDefaultFolderMode.ContactFolder Then
19:         cbTypes.SelectedIndex = 4
20:
        End If
21:
22:
24:     If lvLists.Items.Count > 0 Then
25:         optExisting.Checked = True
26:         cmdDelete.Enabled = True
27:
        Else
29:         cmdDelete.Enabled = False
30:         optNew.Checked = True
31:         optExisting.Enabled = False
        End If

33:     Exit Sub
ErrorHandler:
        ' Errors go to the shared handler with their description, number, the most recent numeric
        ' label reached and this location name. The method then ends without rethrowing.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists_Load")

    End Sub

    Private Sub cbTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTypes.SelectedIndexChanged
        On Error GoTo ErrorHandler

        ' The index follows the order the items were added in Load: for example, 2 is Task and
        ' loads objConfiguredListsTask. An index of -1 matches no case and leaves the list as it
        ' is.
        Select Case cbTypes.SelectedIndex
            Case 0
                objGlobalSettings.objConfiguredListsMail.ToListView(lvLists)
            Case 1
                objGlobalSettings.objConfiguredListsAppointment.ToListView(lvLists)
            Case 2
                objGlobalSettings.objConfiguredListsTask.ToListView(lvLists)
            Case 3
                objGlobalSettings.objConfiguredListsJournal.ToListView(lvLists)
            Case 4
                objGlobalSettings.objConfiguredListsContact.ToListView(lvLists)
        End Select

        ' Uses the combo's text, so choosing Task gives "...configured for 'Task' type".
        optExisting.Text = "Existing SharePoint Lists that are already mapped and configured for '" & cbTypes.Text & "' type"

        Exit Sub
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists.cbTypes_SelectedIndexChanged")

    End Sub

    Private Sub optExisting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optExisting.CheckedChanged
        ' The warning label is shown but emptied here, so that OpenSelectedMapping can write its
        ' selection prompt into it.
        lvLists.Enabled = True
        lblWarning.Text = ""
        lblWarning.Visible = True
    End Sub

    Private Sub optNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNew.CheckedChanged
        ' With a new mapping chosen the list is disabled, so the warning is hidden as well.
        lvLists.Enabled = False
        lblWarning.Visible = False
    End Sub

    Private Sub OpenSelectedMapping()
        On Error GoTo ErrorHandler


3:      If optNew.Checked = True Then
4:          SelectedRegistryKey = "NEW"
            ' The collection and folder mode come from the current combo index even for a new
            ' mapping, so the caller knows which type it is for.
            CommonConfiguredLists = getSelectedCommonMapping()
            DefaultFolderMode = getDefaultFolderType()


8:          Me.Hide()
5:          Exit Sub
        ElseIf optExisting.Checked = True Then
1:          If Not lvLists.SelectedItems Is Nothing Then
2:              If lvLists.SelectedItems.Count > 0 Then
6:                  SelectedRegistryKey = lvLists.SelectedItems(0).Tag
                    ' The selected row's Tag holds the registry key of that mapping, as set when
                    ' the list view was filled.
                    CommonConfiguredLists = getSelectedCommonMapping()
                    DefaultFolderMode = getDefaultFolderType()
                    ' The form is hidden rather than closed. With no row selected it stays open
                    ' and shows the warning.
                    Me.Hide()
9:
                Else
10:                 lblWarning.Text = "Please select a configured list from the list box to continue with Mapping Fields!"
11:
                End If
12:
            Else
13:             lblWarning.Text = "Please select a configured list from the list box to continue with Mapping Fields!"
14:
            End If
7:
        End If
        Exit Sub
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists.OpenSelectedMapping")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        OpenSelectedMapping()


    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' An empty key tells the caller nothing was chosen, unlike "NEW" or a real key.
        SelectedRegistryKey = ""
        Me.Hide()
    End Sub

    Private Sub DeleteCommonMapping(ByVal strKey As String)
        On Error GoTo ErrorHandler

        ' The whole collection for the type is rewritten through ToStringValues after the removal,
        ' so the stored value no longer holds the key. This relies on cbTypes not having changed
        ' since the row was shown.
        Select Case cbTypes.SelectedIndex
            Case 0
1:              objGlobalSettings.objConfiguredListsMail.DicList.Remove(strKey)
2:              WriteSettingToRegistry("", "ConfiguredListsMail", objGlobalSettings.objConfiguredListsMail.ToStringValues)
            Case 1
5:              objGlobalSettings.objConfiguredListsAppointment.DicList.Remove(strKey)
6:              WriteSettingToRegistry("", "ConfiguredListsAppointment", objGlobalSettings.objConfiguredListsAppointment.ToStringValues)
            Case 2
8:              objGlobalSettings.objConfiguredListsTask.DicList.Remove(strKey)
9:              WriteSettingToRegistry("", "ConfiguredListsTask", objGlobalSettings.objConfiguredListsTask.ToStringValues)
            Case 3
12:             objGlobalSettings.objConfiguredListsJournal.DicList.Remove(strKey)
13:             WriteSettingToRegistry("", "ConfiguredListsJournal", objGlobalSettings.objConfiguredListsJournal.ToStringValues)
            Case 4
15:             objGlobalSettings.objConfiguredListsContact.DicList.Remove(strKey)
16:             WriteSettingToRegistry("", "ConfiguredListsContact", objGlobalSettings.objConfiguredListsContact.ToStringValues)
        End Select

        Exit Sub
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists.DeleteCommonMapping")

    End Sub

    Private Function getDefaultFolderType() As enDefaultFolderMode
        On Error GoTo ErrorHandler

        ' An index outside 0 to 4 matches no case and reaches Exit Function, so the enum's zero
        ' value is returned.
        Select Case cbTypes.SelectedIndex
            Case 0
                Return enDefaultFolderMode.MailFolder
            Case 1
                Return enDefaultFolderMode.AppointmentFolder
            Case 2
                Return enDefaultFolderMode.TaskFolder
            Case 3
                Return enDefaultFolderMode.JournalFolder
            Case 4
                Return enDefaultFolderMode.ContactFolder
        End Select
        Exit Function
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists.getDefaultFolderType")
    End Function

    Private Function getSelectedCommonMapping() As cConfiguredLists
        On Error GoTo ErrorHandler

        ' An index outside 0 to 4 returns Nothing, which OpenSelectedMapping stores as
        ' CommonConfiguredLists.
        Select Case cbTypes.SelectedIndex
            Case 0
                Return objGlobalSettings.objConfiguredListsMail
            Case 1
                Return objGlobalSettings.objConfiguredListsAppointment
            Case 2
                Return objGlobalSettings.objConfiguredListsTask
            Case 3
                Return objGlobalSettings.objConfiguredListsJournal
            Case 4
                Return objGlobalSettings.objConfiguredListsContact
        End Select
        Exit Function
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists.getSelectedCommonMapping")
    End Function

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' The registry key is deleted first. Only if that reports success are the in-memory entry
        ' and the stored setting updated and the row removed. From the Resume Next onwards, errors
        ' in the row removal and the message call are ignored, not passed to the handler.
        On Error GoTo ErrorHandler


1:      If Not lvLists.SelectedItems Is Nothing Then
2:          If lvLists.SelectedItems.Count > 0 Then
3:              Dim strKey As String = lvLists.SelectedItems(0).Tag
4:              Dim res As MsgBoxResult = MsgBox("Are you sure you want to remove the Mapping settings '" & lvLists.SelectedItems(0).SubItems(0).Text & "'?", MsgBoxStyle.Question + MsgBoxStyle.YesNo)
5:              If res = MsgBoxResult.Yes Then
6:                  If DeleteCommonRegistryKey(strKey) Then
7:                      DeleteCommonMapping(strKey)
8:                      On Error Resume Next
9:                      lvLists.SelectedItems(0).Remove()
10:                     Err.Clear()
11:                     cmdDelete.Enabled = False
12:
13:                     subSendMessage(0)
14:
                    End If
15:
                End If
16:
            End If
17:
        End If
        Exit Sub
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fChooseCommonLists.cmdDelete_Click")
    End Sub

    Private Sub lvLists_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvLists.DoubleClick
        OpenSelectedMapping()
    End Sub

    Private Sub lvLists_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvLists.ItemSelectionChanged
        ' This also fires when a row is deselected. So cmdDelete_Click rechecks that a row is
        ' selected, and after a delete the button stays off until the next selection change.
        cmdDelete.Enabled = True
    End Sub
End Class
