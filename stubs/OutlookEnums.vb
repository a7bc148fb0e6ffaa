' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' the Ol* enumerations the program uses, with the host's numeric values.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderNotes = 12
        olFolderTasks = 13
        olFolderDrafts = 16
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olNoteItem = 5
        olPostItem = 6
    End Enum

    Public Enum OlUserPropertyType
        olOutlookInternal = 0
        olText = 1
        olNumber = 3
        olDateTime = 5
        olYesNo = 6
        olDuration = 7
        olKeywords = 11
        olPercent = 12
        olCurrency = 14
        olInteger = 20
    End Enum

    Public Enum OlFlagStatus
        olNoFlag = 0
        olFlagComplete = 1
        olFlagMarked = 2
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
        olPromptForSave = 2
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olRTF = 1
        olMSG = 3
        olHTML = 5
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlSensitivity
        olNormal = 0
        olPersonal = 1
        olPrivate = 2
        olConfidential = 3
    End Enum

    Public Enum OlBusyStatus
        olFree = 0
        olTentative = 1
        olBusy = 2
        olOutOfOffice = 3
    End Enum

    Public Enum OlTaskStatus
        olTaskNotStarted = 0
        olTaskInProgress = 1
        olTaskComplete = 2
        olTaskWaiting = 3
        olTaskDeferred = 4
    End Enum

End Namespace
