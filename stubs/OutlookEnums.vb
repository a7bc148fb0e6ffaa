' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' the Ol* enumerations the program uses, with the host's numeric values.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderTasks = 13
        olFolderDrafts = 16
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olPostItem = 6
    End Enum

    Public Enum OlUserPropertyType
        olOutlookInternal = 0
        olText = 1
        olNumber = 3
        olDateTime = 5
        olYesNo = 6
        olDuration = 7
        olPercent = 12
        olCurrency = 14
        olInteger = 20
    End Enum

    ''' <summary>
    ''' Outlook also defines olFlagMarked = 2, which this stub leaves out.
    ''' </summary>
    Public Enum OlFlagStatus
        olNoFlag = 0
        olFlagComplete = 1
    End Enum

    ''' <summary>
    ''' Outlook's olSave (0) and olPromptForSave (2) are left out here.
    ''' </summary>
    Public Enum OlInspectorClose
        olDiscard = 1
    End Enum

    Public Enum OlSaveAsType
        olMSG = 3
    End Enum

    Public Enum OlImportance
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlSensitivity
        olNormal = 0
    End Enum

    Public Enum OlBusyStatus
        olBusy = 2
        olOutOfOffice = 3
    End Enum

    Public Enum OlTaskStatus
        olTaskInProgress = 1
        olTaskComplete = 2
    End Enum

End Namespace
