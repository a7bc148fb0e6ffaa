Imports Outlook = Microsoft.Office.Interop.Outlook
''' <summary>
''' The mapped values of one Outlook item and their publication as an item of the list in
''' objGlobalSettings.FolderSetting.
''' </summary>
Public Class cData

    Private objItem As Object
    ''' <summary>
    ''' FieldName is the SharePoint internal name, FieldValue the text sent to SharePoint.
    ''' </summary>
    Private colValues As New List(Of cNameValuePair)
    ''' <summary>
    ''' The SharePoint field that holds HTMLBody; "" when HTMLBody is not mapped.
    ''' </summary>
    Private strHTMLField As String = ""

    ''' <summary>
    ''' Gathers the mapped values of the item and returns its SharePoint ID when it was published
    ''' to this same site and list, else "".
    ''' </summary>
    Public Function FromItem(ByVal objOutlookItem As Object) As String
        Dim objMapping As cMapping
        Dim objPair As cNameValuePair
        Dim strValue As String
        Dim strSite As String
        Dim strList As String
1:      On Error GoTo L0
2:      FromItem = ""
3:      objItem = objOutlookItem
4:      colValues = New List(Of cNameValuePair)
5:      strHTMLField = ""

6:      With objGlobalSettings.FolderSetting
7:          strSite = GetFieldValueFromItem(objItem, PUBLISHED_SITE, VariantType.String)
8:          strList = GetFieldValueFromItem(objItem, PUBLISHED_LIST, VariantType.String)
9:          If LCase(fncClearEndSlash(strSite)) = LCase(fncClearEndSlash(.ListSiteURL)) And LCase(strList) = LCase(.ListName) Then
10:             FromItem = GetFieldValueFromItem(objItem, PUBLISHED_ID, VariantType.String)
            End If

11:         For Each objMapping In .Mappings.dicList.Values
12:             If Trim(objMapping.SharePointField) <> "" Then
13:                 strValue = GetValue(objMapping.OutlookField)
14:                 If LCase(objMapping.OutlookField) = "htmlbody" Then strHTMLField = objMapping.SharePointField
15:                 objPair = FindValue(objMapping.SharePointField)
16:                 If objPair Is Nothing Then
17:                     objPair = New cNameValuePair
18:                     objPair.FieldName = objMapping.SharePointField
19:                     objPair.FieldValue = strValue
20:                     colValues.Add(objPair)
21:                 ElseIf strValue <> "" Then
                        ' Several Outlook fields mapped to one (Note) field go together, one a line.
22:                     If objPair.FieldValue <> "" Then objPair.FieldValue = objPair.FieldValue & vbCrLf
23:                     objPair.FieldValue = objPair.FieldValue & strValue
                    End If
                End If
24:         Next
        End With
25:     Exit Function
L0:
26:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.FromItem")
    End Function

    ''' <summary>
    ''' The gathered value of a SharePoint field; Nothing when there is none.
    ''' </summary>
    Private Function FindValue(ByVal strSPField As String) As cNameValuePair
        Dim objPair As cNameValuePair
        FindValue = Nothing
        For Each objPair In colValues
            If objPair.FieldName = strSPField Then
                FindValue = objPair
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' The item's value of an Outlook field as SharePoint takes it: dates as
    ''' yyyy-MM-ddTHH:mm:ssZ, yes/no as 1/0, a choice field's number as its text.
    ''' </summary>
    Private Function GetValue(ByVal strField As String) As String
        Dim lngType As Long
        Dim varValue As Object
        Dim arrChoices As Object
1:      On Error GoTo L0
2:      GetValue = ""
3:      lngType = GetPropertyType(strField)
4:      If lngType = Outlook.OlUserPropertyType.olDateTime Or IsDateFieldOutlookInternal(strField) Then
5:          varValue = GetFieldValueFromItem(objItem, strField, VariantType.Date)
            ' Outlook keeps 1/1/4501 for "None".
6:          If Not varValue Is Nothing Then
7:              If Year(varValue) > 1 And Year(varValue) < 4500 Then
8:                  GetValue = CDate(varValue).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
9:      ElseIf lngType = Outlook.OlUserPropertyType.olYesNo Then
10:         varValue = GetFieldValueFromItem(objItem, strField, VariantType.Boolean)
11:         If Not varValue Is Nothing Then GetValue = IIf(CBool(varValue), "1", "0")
12:     ElseIf lngType = Outlook.OlUserPropertyType.olNumber Or lngType = Outlook.OlUserPropertyType.olInteger Or _
               lngType = Outlook.OlUserPropertyType.olCurrency Or lngType = Outlook.OlUserPropertyType.olPercent Or _
               lngType = Outlook.OlUserPropertyType.olDuration Then
13:         varValue = GetFieldValueFromItem(objItem, strField, VariantType.Double)
14:         If Not varValue Is Nothing Then
15:             arrChoices = GetChoiceList(strField)
16:             If CDbl(varValue) >= 0 And CDbl(varValue) <= UBound(arrChoices) Then
17:                 GetValue = arrChoices(CInt(varValue))
                Else
18:                 GetValue = CDbl(varValue).ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
        Else
19:         GetValue = CStr(GetFieldValueFromItem(objItem, strField, VariantType.String))
        End If
20:     Exit Function
L0:
21:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.GetValue")
    End Function

    ''' <summary>
    ''' The ItemProperty type of the field; olText when the item does not have it.
    ''' </summary>
    Private Function GetPropertyType(ByVal strField As String) As Long
        On Error Resume Next
        GetPropertyType = Outlook.OlUserPropertyType.olText
        GetPropertyType = objItem.ItemProperties.Item(strField).Type
        Err.Clear()
    End Function

    ''' <summary>
    ''' Writes the gathered values as list item strID (strCmd "Update") or as a new item
    ''' (strCmd "New"), then uploads attachments, inline images and the item as .msg as the
    ''' global settings ask. Returns the list item's ID, "" on failure. An Update of an item that
    ''' SharePoint no longer has makes a new item, so the returned ID differs from strID.
    ''' </summary>
    Public Function ToSharePoint(ByVal strCmd As String, ByVal strID As String, ByVal bolNewItem As Boolean) As String
        Dim strNewID As String
        Dim strErrorCode As String = ""
1:      On Error GoTo L0
2:      ToSharePoint = ""
3:      If objSharePoint Is Nothing Then objSharePoint = New cSharePointConnection
4:      Call AssignSharePointPathAndName(objSharePoint)
5:      If objSharePoint.ConnectLists(False) = False Then Exit Function

6:      strNewID = SendValues(strCmd, strID, colValues, strErrorCode)
        ' 0x81020016: the item does not exist (any more).
7:      If strNewID = "" And strCmd = "Update" And strErrorCode = "0x81020016" Then
8:          strNewID = SendValues("New", "", colValues, strErrorCode)
        End If
9:      If strNewID = "" Then Exit Function
10:     ToSharePoint = strNewID

11:     If objGlobalSettings.UploadAttachments <> 0 Then
12:         Call UploadAttachments(strNewID)
        End If
13:     If objGlobalSettings.AllowEmbeddedImages <> 0 And strHTMLField <> "" Then
14:         Call UploadInlineImages(strNewID)
        End If
15:     If objGlobalSettings.UploadOutlookItemAsMSG <> 0 And bolNewItem Then
16:         Call UploadAsMSG(strNewID)
        End If
17:     Exit Function
L0:
18:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.ToSharePoint")
    End Function

    ''' <summary>
    ''' One UpdateListItems call; returns the item's ID when SharePoint reports no error, else ""
    ''' with SharePoint's ErrorCode in strErrorCode.
    ''' </summary>
    Private Function SendValues(ByVal strCmd As String, ByVal strID As String, ByVal colPairs As List(Of cNameValuePair), ByRef strErrorCode As String) As String
        Dim strBatch As String = ""
        Dim objPair As cNameValuePair
        Dim objResults As System.Xml.XmlNode
        Dim objResult As System.Xml.XmlNode
        Dim objNode As System.Xml.XmlNode
1:      On Error GoTo L0
2:      SendValues = ""
        strErrorCode = ""
3:      strBatch = "<Method ID='1' Cmd='" & strCmd & "'>"
4:      If strCmd = "New" Then
5:          strBatch = strBatch & "<Field Name='ID'>New</Field>"
        Else
6:          strBatch = strBatch & "<Field Name='ID'>" & System.Security.SecurityElement.Escape(strID) & "</Field>"
        End If
7:      For Each objPair In colPairs
8:          strBatch = strBatch & "<Field Name='" & System.Security.SecurityElement.Escape(objPair.FieldName) & "'>" & System.Security.SecurityElement.Escape(objPair.FieldValue) & "</Field>"
9:      Next
10:     strBatch = strBatch & "</Method>"

11:     objResults = objSharePoint.UpdateListItems(strBatch)
12:     If objResults Is Nothing Then Exit Function
13:     objResult = objResults.FirstChild
14:     If objResult Is Nothing Then Exit Function
15:     If Not objResult.HasChildNodes Then Exit Function
16:     strErrorCode = objResult.ChildNodes(0).InnerText
        If strErrorCode <> "0x00000000" Then Exit Function
17:     For Each objNode In objResult.ChildNodes
18:         If Not objNode.Attributes Is Nothing Then
19:             If Not objNode.Attributes("ows_ID") Is Nothing Then
20:                 SendValues = objNode.Attributes("ows_ID").Value
21:                 Exit For
                End If
            End If
22:     Next
23:     Exit Function
L0:
24:     Call subGlobalErrorHandler(Err.Description & vbCrLf & vbCrLf & strBatch, Err.Number, Erl, "cData.SendValues")
    End Function

    ''' <summary>
    ''' The content ID of a (safe) attachment; "" when it has none.
    ''' </summary>
    Private Function GetContentID(ByVal objAttachment As Object) As String
        On Error Resume Next
        GetContentID = ""
        GetContentID = Trim(objAttachment.Fields(&H3712001E)) 'PR_ATTACH_CONTENT_ID
        Err.Clear()
    End Function

    ''' <summary>
    ''' The item's attachments: through Redemption when it can, else Outlook's own.
    ''' </summary>
    Private Function GetAttachments() As Object
        Dim objSafe As Object
1:      On Error GoTo L0
2:      objSafe = GetSafeObject(objItem)
3:      If objSafe Is Nothing Then
4:          GetAttachments = objItem.Attachments
        Else
5:          GetAttachments = objSafe.Attachments
        End If
6:      Exit Function
L0:
7:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.GetAttachments")
    End Function

    ''' <summary>
    ''' Adds one attachment to list item strItemID and returns its URL.
    ''' </summary>
    Private Function UploadAttachment(ByVal strItemID As String, ByVal objAttachment As Object) As String
        Dim strTemp As String
        Dim bytContent() As Byte
1:      On Error GoTo L0
2:      UploadAttachment = ""
3:      strTemp = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
4:      objAttachment.SaveAsFile(strTemp)
5:      bytContent = System.IO.File.ReadAllBytes(strTemp)
6:      System.IO.File.Delete(strTemp)
7:      UploadAttachment = objSharePoint.AddAttachment(strItemID, objAttachment.FileName, bytContent)
8:      Exit Function
L0:
9:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.UploadAttachment")
    End Function

    ''' <summary>
    ''' Uploads the attachments that carry no content ID (inline images do).
    ''' </summary>
    Private Sub UploadAttachments(ByVal strItemID As String)
        Dim objAttachment As Object
1:      On Error GoTo L0
2:      For Each objAttachment In GetAttachments()
3:          If GetContentID(objAttachment) = "" Then
4:              Call UploadAttachment(strItemID, objAttachment)
            End If
5:      Next
6:      Exit Sub
L0:
7:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.UploadAttachments")
    End Sub

    ''' <summary>
    ''' Uploads the attachments that carry a content ID and points the HTML field's "cid:"
    ''' references at them, then updates that field.
    ''' </summary>
    Private Sub UploadInlineImages(ByVal strItemID As String)
        Dim objAttachment As Object
        Dim objImage As cNameValuePair
        Dim colImages As New List(Of cNameValuePair)
        Dim objPair As cNameValuePair
        Dim strHTML As String
1:      On Error GoTo L0
2:      For Each objAttachment In GetAttachments()
3:          objImage = New cNameValuePair
4:          objImage.CID = GetContentID(objAttachment)
5:          If objImage.CID <> "" Then
6:              objImage.FieldName = objAttachment.FileName
7:              objImage.FieldValue = UploadAttachment(strItemID, objAttachment)
8:              If objImage.FieldValue <> "" Then colImages.Add(objImage)
            End If
9:      Next
10:     If colImages.Count = 0 Then Exit Sub

11:     objPair = FindValue(strHTMLField)
12:     strHTML = objPair.FieldValue
13:     For Each objImage In colImages
14:         strHTML = Replace(strHTML, "cid:" & objImage.CID, objImage.FieldValue)
15:     Next
16:     If strHTML <> objPair.FieldValue Then
17:         objPair.FieldValue = strHTML
18:         Call SendValues("Update", strItemID, New List(Of cNameValuePair) From {objPair}, "")
        End If
19:     Exit Sub
L0:
20:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.UploadInlineImages")
    End Sub

    ''' <summary>
    ''' Adds the item itself, saved as .msg, as the attachment "&lt;subject&gt;.msg".
    ''' </summary>
    Private Sub UploadAsMSG(ByVal strItemID As String)
        Dim strTemp As String
        Dim strName As String
        Dim strChar As String
        Dim bytContent() As Byte
1:      On Error GoTo L0
2:      strTemp = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName() & ".msg")
3:      objItem.SaveAs(strTemp, Outlook.OlSaveAsType.olMSG)
4:      bytContent = System.IO.File.ReadAllBytes(strTemp)
5:      System.IO.File.Delete(strTemp)

        ' Characters a SharePoint file name cannot hold.
6:      strName = CStr(objItem.Subject)
7:      For Each strChar In New String() {"\", "/", ":", "*", "?", """", "<", ">", "|", "#", "%"}
8:          strName = Replace(strName, strChar, "_")
9:      Next
10:     strName = Trim(strName)
11:     If strName = "" Then strName = "Untitled"

12:     Call objSharePoint.AddAttachment(strItemID, strName & ".msg", bytContent)
13:     Exit Sub
L0:
14:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cData.UploadAsMSG")
    End Sub

End Class
