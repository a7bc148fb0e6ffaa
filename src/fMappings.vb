Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Maps the fields of one Outlook folder (the folder being configured) to a SharePoint list. Sub
''' Main opens it for the folder given on the command line; fAutomation opens it with
''' blnFromAutomation = True for a monitored folder and keeps the result itself.
''' </summary>
Public Class fMappings

    ''' <summary>
    ''' True when fAutomation opened the dialog: Save then writes nothing and only hands the setting
    ''' back through objSelectedFolderSetting.
    ''' </summary>
    Public blnFromAutomation As Boolean

    Private oufMappedFolder As Outlook.MAPIFolder

    ''' <summary>
    ''' The base reads a newly chosen list's settings under strRootFolderPath, which is "" in
    ''' automation mode, so the monitored folder's path is put there first.
    ''' </summary>
    Public Shadows Sub LoadForm()
        On Error GoTo LocalErr

10:     If blnFromAutomation Then
20:         strRootFolderPath = FolderSetting.strFolderPath
        End If

30:     MyBase.LoadForm()

        Exit Sub
LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMappings.LoadForm")
    End Sub

    ''' <summary>
    ''' The folder itself: first by the root store and entry IDs from the command line, then by the
    ''' setting's folder path. Nothing when neither finds it.
    ''' </summary>
    Protected Overrides Function GetDefaultOutlookFolder() As Outlook.MAPIFolder
        On Error GoTo LocalErr

10:     oufMappedFolder = Nothing
20:     If blnFromAutomation = False And RootFolderEntryID <> "" Then
30:         oufMappedFolder = GetOutlookFolderFromStoreIDEntryID(RootFolderStoreID, RootFolderEntryID)
        End If
40:     If oufMappedFolder Is Nothing And FolderSetting.strFolderPath <> "" Then
50:         oufMappedFolder = funcFolderFromPath(FolderSetting.strFolderPath, False)
        End If

60:     GetDefaultOutlookFolder = oufMappedFolder

        Exit Function
LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMappings.GetDefaultOutlookFolder")
    End Function

    Protected Overrides Function GetFolderTypeName() As String
        GetFolderTypeName = GetDefaultFolderTypeName(oufMappedFolder)
    End Function

    ''' <summary>
    ''' Keeps the folder path. From Sub Main the folder's settings for the list are written and the
    ''' list is added to the folder's ConfiguredLists; from fAutomation nothing is written, and
    ''' strFields carries the new mapping text so fAutomation sees the change.
    ''' </summary>
    Protected Overrides Sub SaveMappingSetting()

        With FolderSetting

            .ListSiteURL = tCaseListSiteURL
            .ListName = tCaseListName
            .ListGUID = tCaseListGUID
            .Mappings = objMappings
            .strFields = objMappings.ToStringText()

            If blnFromAutomation = False Then

                SelectedRegistryKey = .ListSiteURL & "/" & .ListName
                .SaveFieldsSettings(SelectedRegistryKey)
                fAutomation.AddMonitoredListMappingToConfiguredListsKey(FolderSetting)

            End If

        End With

    End Sub

End Class
