' Keeps the monitored folders, keyed by folder path, and stores the whole list as one registry
' value. Each entry is a folder path and a list location separated by a semicolon, and entries are
' joined by pipes, e.g. "Inbox;Site/Customers/TestDocLib|Archive;Site/Team/Docs".
' ReadMonitoredFolders parses that text and loads each folder's own settings.
' WriteMonitoredFoldersList rebuilds the text from the dictionary.
Imports PublisherProcessSP.PublisherAdmin
Public Class cFolderSettings
    ''' <summary>
    ''' Only ReadMonitoredFolders adds to this dictionary, and it never clears it. A repeated folder
    ''' path keeps its first setting.
    ''' </summary>
    Public dicList As New Dictionary(Of String, cFolderSetting)

    Public Sub ReadMonitoredFolders()
        Dim objFolder As cFolderSetting
        Dim strFolderPath As String
        On Error GoTo L0
        Dim strMonitoredFoldersList As String
        Dim strMonitoredFolder As String
        Dim strListConfig As String
        Dim aryFolders
        Dim aryFolder


1:      strMonitoredFoldersList = ReadSettingFromRegistry("", "MonitoredFoldersList", "")
        If strMonitoredFoldersList = "" Then Exit Sub

2:      aryFolders = Split(strMonitoredFoldersList, "|")
3:
4:      If UBound(aryFolders) = -1 Then Exit Sub


5:      For Each strMonitoredFolder In aryFolders

6:          aryFolder = Split(strMonitoredFolder, ";")
            ' An entry with no semicolon stops the whole loop, so no entries after it are loaded.
            If UBound(aryFolder) = 0 Then Exit For

7:          strFolderPath = aryFolder(0)
8:          strListConfig = aryFolder(1)
9:          If strFolderPath <> "" Then

10:             objFolder = New cFolderSetting
11:             objFolder.strFolderPath = strFolderPath

18:             objFolder.ReadFieldsSettings(strListConfig)

19:             If dicList.ContainsKey(strFolderPath) = False Then
110:                dicList.Add(strFolderPath, objFolder)
111:            End If

112:        End If

113:    Next
1120:   Exit Sub
L0:
1130:   Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ReadMonitoredFolders")

    End Sub

    ''' <summary>
    ''' The list location is rebuilt as ListSiteURL and ListName joined by a slash. On the next
    ''' read, that value is passed to ReadFieldsSettings as the registry sub-path. An empty
    ''' dictionary writes an empty string.
    ''' </summary>
    Public Sub WriteMonitoredFoldersList()

        On Error GoTo L0
1:      Dim strFolderList As String = ""
2:      Dim strList As String = ""
3:      Dim objFolder As cFolderSetting

4:      For Each objFolder In dicList.Values
80:         With objFolder
90:             strList = .strFolderPath & ";"
110:            strList = strList & .ListSiteURL & "/" & .ListName
120:        End With
130:        If strFolderList <> "" Then
140:            strFolderList = strFolderList & "|" & strList
150:        Else
160:            strFolderList = strList
170:        End If
10:     Next
11:     WriteSettingToRegistry("", "MonitoredFoldersList", strFolderList)
        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "WriteMonitoredFoldersList")

    End Sub

End Class
