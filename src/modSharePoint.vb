''' <summary>
''' SharePoint calls made for the folder setting being published.
''' </summary>
Public Module modSharePoint

    ''' <summary>
    ''' Points the connection at the site and list of objGlobalSettings.FolderSetting.
    ''' </summary>
    Public Sub AssignSharePointPathAndName(ByRef objConnection As cSharePointConnection)
1:      On Error GoTo L0
2:      With objGlobalSettings.FolderSetting
3:          objConnection.ServerPath = .ListSiteURL
4:          objConnection.ListName = .ListName
5:          objConnection.ListGUID = .ListGUID
6:      End With
7:      Exit Sub
' Errors land here and are reported under this routine's name, with Erl giving the line label;
' fields assigned before the error stay set on the connection.
L0:
8:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "modSharePoint.AssignSharePointPathAndName")
    End Sub

    ''' <summary>
    ''' Deletes the list item strID; True when SharePoint reports no error.
    ''' </summary>
    Public Function DeleteItemFromSharePoint(ByVal strID As String) As Boolean
        ' Kept at function scope so the handler's message can include the batch; it is still empty
        ' when the failure comes before the batch is built.
        Dim strBatch As String = ""
        ' Success means the first child's first child has text exactly 0x00000000; a missing node
        ' or any other code leaves the result False.
        Dim objResults As System.Xml.XmlNode
1:      On Error GoTo L0
2:      DeleteItemFromSharePoint = False
3:      If objSharePoint Is Nothing Then objSharePoint = New cSharePointConnection
4:      Call AssignSharePointPathAndName(objSharePoint)
5:      If objSharePoint.ConnectLists(False) = False Then Exit Function

6:      strBatch = "<Method ID='1' Cmd='Delete'><Field Name='ID'>" & System.Security.SecurityElement.Escape(strID) & "</Field></Method>"
7:      objResults = objSharePoint.UpdateListItems(strBatch)
8:      If Not objResults Is Nothing Then
9:          If objResults.HasChildNodes Then
10:             If objResults.FirstChild.HasChildNodes Then
11:                 DeleteItemFromSharePoint = (objResults.FirstChild.ChildNodes(0).InnerText = "0x00000000")
12:             End If
13:         End If
14:     End If
15:     objResults = Nothing
16:     Exit Function
' Errors are reported rather than raised, so the caller sees False, just as after a failed
' ConnectLists.
L0:
17:     Call subGlobalErrorHandler(Err.Description & vbCrLf & vbCrLf & strBatch, Err.Number, Erl, "modSharePoint.DeleteItemFromSharePoint")
    End Function

End Module
