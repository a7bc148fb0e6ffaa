''' <summary>
''' Lets the user choose what to do with lists of new and modified folders, then publishes each
''' chosen folder. The caller assigns both folder lists, calls PromptToProcess to fill the list
''' boxes, and then shows the form. Proceed hides the form, runs PublishWholeFolder on every folder
''' of each checked option (new folders first), and then closes the form. Cancel closes the form
''' without processing anything.
''' </summary>
Public Class fProcessAllItems

    ''' <summary>
    ''' Both lists must be assigned before PromptToProcess or Proceed runs, because their dicList is
    ''' read directly.
    ''' </summary>
    Public objNewFoldersList As cFolderSettings
    Public objModifiedFoldersList As cFolderSettings


    Private Sub fProcessAllItems_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Sub PromptToProcess()
        On Error GoTo Block_Err

        Dim objFolderSetting As cFolderSetting

        ' When a list has no folders, that section's labels, list box and option buttons are
        ' disabled, so it offers no choice.
        If objNewFoldersList.dicList.Count > 0 Then
            For Each objFolderSetting In objNewFoldersList.dicList.Values
                Me.lstNew.Items.Add(objFolderSetting.strFolderPath)
            Next
        Else
            Me.lblNew.Enabled = False
            Me.lblNew2.Enabled = False
            Me.lstNew.Enabled = False
            Me.optNewPublish.Enabled = False
            Me.optNewNothing.Enabled = False
        End If

        If objModifiedFoldersList.dicList.Count > 0 Then
            For Each objFolderSetting In objModifiedFoldersList.dicList.Values
                Me.lstModified.Items.Add(objFolderSetting.strFolderPath)
            Next

        Else
            Me.lblModified.Enabled = False
            Me.lblModified2.Enabled = False
            Me.lstModified.Enabled = False
            Me.optModifiedUpdate.Enabled = False
            Me.optModifiedNothing.Enabled = False
        End If

        Exit Sub
Block_Err:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fProcessAllItems.PromptToProcess")

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdProceed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProceed.Click
        On Error GoTo Block_Err

        Dim objFolderSetting As cFolderSetting

10:     blnSkipBatchProcessing = False
20:     Me.Hide()

30:     If optNewPublish.Checked Then
40:         If objNewFoldersList.dicList.Count > 0 Then
50:             For Each objFolderSetting In objNewFoldersList.dicList.Values
60:                 System.Windows.Forms.Application.DoEvents()
                    ' The flag is cleared before the loops start. DoEvents lets other events run
                    ' between folders, and any event that sets the flag True stops the loop before
                    ' the next folder.
                    If blnSkipBatchProcessing = True Then Exit For
                    strRootFolderPath = objFolderSetting.strFolderPath
70:                 PublishWholeFolder(objFolderSetting)
80:             Next
90:         End If
100:    End If


120:    If optModifiedUpdate.Checked Then
130:        If objModifiedFoldersList.dicList.Count > 0 Then
140:            For Each objFolderSetting In objModifiedFoldersList.dicList.Values
150:                System.Windows.Forms.Application.DoEvents()
                    ' The flag is not cleared between the two passes, so a skip during the
                    ' new-folder pass also ends this pass at once.
                    If blnSkipBatchProcessing = True Then Exit For
                    strRootFolderPath = objFolderSetting.strFolderPath
160:                PublishWholeFolder(objFolderSetting)
170:            Next
180:        End If
190:    End If
        ' The flag is reset here so that a skip does not carry over into a later batch.
        blnSkipBatchProcessing = False
200:    Me.Close()
        Exit Sub
Block_Err:
210:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fProcessAllItems.cmdProceed_Click")

    End Sub

End Class
