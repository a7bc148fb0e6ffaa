' Gathers the global settings from the registry into public fields. ReadGeneralSettings is the
' entry point: it loads the configured lists for each item type and for the root folder, the
' monitored folders, and the culture's date and time patterns, then the integer option flags. The
' constructor only ties FolderSetting to the root folder path. Nothing is read until
' ReadGeneralSettings runs.
Imports PublisherProcessSP.PublisherAdmin
Public Class cGlobalSettings

    Public AllowEmbeddedImages As Integer
    Public UploadAttachments As Integer
    Public AllowFillInChoice As Integer
    Public RemoveAttachmentsFromOutlook As Integer
    Public UploadOutlookItemAsMSG As Integer
    Public EmbedSharePointURLToOutlook As Integer
    Public DeleteSharePointItemWhenOutlookItemIsDeleted As Integer
    Public DeleteOutlookItem As Integer
    Public OpenPublishedItemInWebBrowser As Integer
    Public HideProgressBar As Integer

    Public strDateFormat As String
    Public strTimeFormat As String
    Public strDateTimeFormat As String


    ''' <summary>
    ''' FolderSetting is given the root folder path in New. MonitoredFoldersSettingsList keeps its
    ''' entries across repeated calls to ReadGeneralSettings.
    ''' </summary>
    Public FolderSetting As New cFolderSetting
    Public MonitoredFoldersSettingsList As New cFolderSettings

    Public DefaultRegistryKey As String


#Region "New, Read and Write Default Folder"

    ''' <summary>
    ''' strRootFolderPath is copied when the object is built, so a later change to it does not reach
    ''' FolderSetting.
    ''' </summary>
    Public Sub New()
        FolderSetting.strFolderPath = strRootFolderPath
    End Sub

#End Region

#Region "Get Date and Time Formats"
    ''' <summary>
    ''' Falls back to fixed patterns when the culture gives an empty one. The combined pattern is
    ''' the date, a space, then the time, e.g. "M/d/yyyy h:mm:ss tt" when both fallbacks apply.
    ''' </summary>
    Public Sub GetDateTimeFormat()
1:      On Error GoTo L0
2:      strDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
3:      If strDateFormat = "" Then strDateFormat = "M/d/yyyy"
4:      strTimeFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
5:      If strTimeFormat = "" Then strTimeFormat = "h:mm:ss tt"
6:      strDateTimeFormat = strDateFormat & " " & strTimeFormat
7:      Exit Sub
L0:
8:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Global.GetDateTimeFormat")
    End Sub
#End Region


    ''' <summary>
    ''' Set only when strRootFolderPath is non-empty. Otherwise it keeps its previous value, which
    ''' is Nothing until a first read succeeds.
    ''' </summary>
    Public objConfiguredLists As cConfiguredLists

#Region "Read General Settings"

    Public objConfiguredListsMail As cConfiguredLists
    Public objConfiguredListsAppointment As cConfiguredLists
    Public objConfiguredListsTask As cConfiguredLists
    Public objConfiguredListsJournal As cConfiguredLists
    Public objConfiguredListsContact As cConfiguredLists


    ''' <summary>
    ''' Each list for an item type is replaced by a new, empty object before parsing, so a missing
    ''' registry value gives an empty list rather than the old one. No error handler covers this
    ''' part, so a failure here reaches the caller.
    ''' </summary>
    Public Sub ReadGeneralSettings()
1:      objConfiguredListsMail = New cConfiguredLists
        Dim strConfiguredListsMail As String
2:      strConfiguredListsMail = ReadSettingFromRegistry("", "ConfiguredListsMail", "")
3:      If strConfiguredListsMail <> "" Then
4:          objConfiguredListsMail.FromString(strConfiguredListsMail)
5:      End If
6:
7:
8:      objConfiguredListsAppointment = New cConfiguredLists
        Dim strConfiguredListsAppointment As String
9:      strConfiguredListsAppointment = ReadSettingFromRegistry("", "ConfiguredListsAppointment", "")
10:     If strConfiguredListsAppointment <> "" Then
11:         objConfiguredListsAppointment.FromString(strConfiguredListsAppointment)
12:     End If
13:
14:
15:     objConfiguredListsTask = New cConfiguredLists
        Dim strConfiguredListsTask As String
16:     strConfiguredListsTask = ReadSettingFromRegistry("", "ConfiguredListsTask", "")
17:     If strConfiguredListsTask <> "" Then
18:         objConfiguredListsTask.FromString(strConfiguredListsTask)
19:     End If
20:
21:
22:     objConfiguredListsJournal = New cConfiguredLists
        Dim strConfiguredListsJournal As String
23:     strConfiguredListsJournal = ReadSettingFromRegistry("", "ConfiguredListsJournal", "")
24:     If strConfiguredListsJournal <> "" Then
25:         objConfiguredListsJournal.FromString(strConfiguredListsJournal)
26:     End If
27:
28:
29:     objConfiguredListsContact = New cConfiguredLists
        Dim strConfiguredListsContact As String
30:     strConfiguredListsContact = ReadSettingFromRegistry("", "ConfiguredListsContact", "")
31:     If strConfiguredListsContact <> "" Then
32:         objConfiguredListsContact.FromString(strConfiguredListsContact)
33:     End If
34:
35:
36:     If strRootFolderPath <> "" Then
37:         'Get data from global settings
38:         'Get the folder configured lists
            ' The root folder's lists come from its encoded subkey, not from the top-level key
            ' used for the lists above.
            Dim strConfiguredLists As String
39:         strConfiguredLists = ReadSettingFromRegistry(EncodeFolderPath(strRootFolderPath), "ConfiguredLists", "")
40:         objConfiguredLists = New cConfiguredLists
41:         If strConfiguredLists <> "" Then
42:             objConfiguredLists.FromString(strConfiguredLists)
43:         End If
44:     End If

45:     MonitoredFoldersSettingsList.ReadMonitoredFolders()


        ' After the date formats, errors are skipped line by line. A value that CInt cannot
        ' convert leaves that field at its previous value without stopping the rest, and a missing
        ' value reads as 0.
        GetDateTimeFormat()
410:    On Error Resume Next
420:
430:    UploadAttachments = CInt(ReadSettingFromRegistry("", "intRetainAttachmentsInSharePoint", "0"))
440:    RemoveAttachmentsFromOutlook = CInt(ReadSettingFromRegistry("", "intRemoveAttachmentsFromOutlook", "0"))
450:    UploadOutlookItemAsMSG = CInt(ReadSettingFromRegistry("", "intUploadOutlookItemAsMSG", "0"))
460:    AllowEmbeddedImages = CInt(ReadSettingFromRegistry("", "intRetainImagesInSharePoint", "0"))
470:
480:
490:    EmbedSharePointURLToOutlook = CInt(ReadSettingFromRegistry("", "intEmbedSharePointURLToOutlook", "0"))
500:    DeleteSharePointItemWhenOutlookItemIsDeleted = CInt(ReadSettingFromRegistry("", "intDeleteSharePointItemWhenOutlookItemIsDeleted", "0"))
510:    HideProgressBar = CInt(ReadSettingFromRegistry("", "intHideProgressBar", "0"))
520:
530:    DeleteOutlookItem = CInt(ReadSettingFromRegistry("", "intDeleteOutlookItem", "0"))
540:    OpenPublishedItemInWebBrowser = CInt(ReadSettingFromRegistry("", "OpenPublishedItemInWebBrowser", "0"))
120:    Exit Sub

    End Sub

#End Region

End Class
