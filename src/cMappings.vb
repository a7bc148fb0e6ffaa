' Holds field mappings keyed by Outlook field name and converts them to and from one text value.
' The text is Outlook;SharePoint pairs joined by colons, e.g. "Subject;Title:From;Author".
' ToStringText writes it and FromString reads it back, so a name containing ':' or ';' would split
' differently when read. Lookups from an Outlook name go by key, and lookups from a SharePoint
' name scan the values.
Imports PublisherProcessSP.PublisherAdmin
Public Class cMappings

    Public dicList As New Dictionary(Of String, cMapping)

    ''' <summary>
    ''' Returns Nothing when the Outlook field has no mapping.
    ''' </summary>
    Public Function GetSharePointField(ByVal strOutlookField As String) As String
1:      Dim objMapping As cMapping
2:      On Error GoTo L0
3:      If dicList.ContainsKey(strOutlookField) = True Then
4:          objMapping = dicList(strOutlookField)
5:          GetSharePointField = objMapping.SharePointField
6:      End If
7:      Exit Function
L0:
8:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cMappings.GetSharePointField")
    End Function

    ''' <summary>
    ''' Scans the values in order and returns the first mapping whose SharePoint field matches. "ID"
    ''' and "Created" return themselves unless an earlier entry already matches, but only when the
    ''' dictionary has an entry. With an empty dictionary or no match, the result is Nothing.
    ''' </summary>
    Public Function GetOutlookField(ByVal strSharePointField As String) As String
        'The code is used to display saved fields
1:      Dim objMapping As cMapping
2:      On Error GoTo L0
3:      For Each objMapping In dicList.Values
4:          If objMapping.SharePointField = strSharePointField Then
5:              GetOutlookField = objMapping.OutlookField
6:              Exit For
7:          ElseIf strSharePointField = "ID" Then
8:              GetOutlookField = "ID"
9:              Exit For
10:         ElseIf strSharePointField = "Created" Then
11:             GetOutlookField = "Created"
12:             Exit For
13:         End If
14:     Next
15:     Exit Function
L0:
16:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cMappings.GetOutlookField")
    End Function

    ''' <summary>
    ''' Entries that are Nothing are skipped, and an empty dictionary gives an empty string.
    ''' </summary>
    Public Function ToStringText() As String
1:      Dim objMapping As cMapping
2:
3:      Dim strMapping As String = ""
4:      Dim strMappingList As String = ""
5:      On Error GoTo L0
6:      If dicList.Count > 0 Then
7:          For Each objMapping In dicList.Values
8:              If Not objMapping Is Nothing Then
9:                  With objMapping
10:                     strMapping = .OutlookField & ";"
11:                     strMapping = strMapping & .SharePointField
12:                 End With
13:                 If strMappingList <> "" Then
14:                     strMappingList = strMappingList & ":" & strMapping
15:                 Else
16:                     strMappingList = strMapping
17:                 End If
18:             End If
19:         Next
20:     End If
21:     ToStringText = strMappingList
22:     objMapping = Nothing
23:     Exit Function
L0:
24:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cMappings.ToStringText")
    End Function

    ''' <summary>
    ''' The dictionary is replaced first, so blank input clears all mappings. An entry without a
    ''' semicolon fails on the second index and goes to the handler, keeping only the pairs added
    ''' before it. A repeated Outlook name keeps its first pair.
    ''' </summary>
    Public Sub FromString(ByVal strFieldMappings As String)
1:      Dim objMapping As cMapping
2:      Dim strMapping
3:      Dim strMappings
4:      Dim lngCountMappings As Long
5:      On Error GoTo L0

6:      dicList = New Dictionary(Of String, cMapping)

7:      If Trim(strFieldMappings) = "" Then
8:          Exit Sub
9:      End If

10:     lngCountMappings = 0
11:     For Each strMapping In Split(strFieldMappings, ":")
12:         lngCountMappings = lngCountMappings + 1
13:         strMappings = Split(strMapping, ";")
14:         objMapping = New cMapping
15:         With objMapping
16:             .OutlookField = strMappings(0)
17:             .SharePointField = strMappings(1)
18:         End With

19:         If dicList.ContainsKey(objMapping.OutlookField) = False Then
20:             dicList.Add(objMapping.OutlookField, objMapping)
21:         End If
22:     Next

23:     objMapping = Nothing
24:     Exit Sub
L0:
25:     Call subGlobalErrorHandler(Err.Description & vbCrLf & "Count=" & strFieldMappings, Err.Number, Erl, "cMappings.FromString")

    End Sub

End Class
