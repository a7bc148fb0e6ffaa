' A plain stand-in for a SharePoint server's web services: the SOAP 1.1 operations of
' <web>/_vti_bin/Webs.asmx and <web>/_vti_bin/Lists.asmx that the program calls, served on
' 127.0.0.1 from one plain XML data file (see SharePointData.sample.xml).
'
' Usage: mono SharePointServer.exe <port> <datafile>
' The data file is created from SharePointData.sample.xml beside the exe when it is missing and
' is rewritten after every change.
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text

Module mServer

    Private Const cNS As String = "http://schemas.microsoft.com/sharepoint/soap/"
    Private Const cOK As String = "0x00000000"

    Private docData As XmlDocument
    Private strDataFile As String
    ' "http://127.0.0.1:<port>" of the request being served; absolute URLs start with it
    Private strHost As String

    ''' <summary>
    ''' A SOAP fault with SharePoint's error code.
    ''' </summary>
    Private Class cFault
        Inherits Exception
        Public Code As String
        Public Sub New(ByVal strCode As String, ByVal strMessage As String)
            MyBase.New(strMessage)
            Code = strCode
        End Sub
    End Class

    Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: mono SharePointServer.exe <port> <datafile>")
            Environment.Exit(2)
        End If

        strDataFile = Path.GetFullPath(args(1))
        If Not File.Exists(strDataFile) Then
            Directory.CreateDirectory(Path.GetDirectoryName(strDataFile))
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SharePointData.sample.xml"), strDataFile)
        End If
        docData = New XmlDocument
        docData.Load(strDataFile)

        Dim objListener As New HttpListener
        objListener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        objListener.Start()
        Console.WriteLine("SharePoint stand-in on http://127.0.0.1:" & args(0) & "/ data " & strDataFile)

        Do
            subServe(objListener.GetContext())
        Loop
    End Sub

    ''' <summary>
    ''' The URL path up to /_vti_bin/ picks the web (longest matching web URL), the service file
    ''' and the first element of the SOAP body pick the operation.
    ''' </summary>
    Private Sub subServe(ByVal ctx As HttpListenerContext)
        Dim intStatus As Integer = 200
        Dim strBody As String
        Dim strPath As String, strService As String, strOp As String, strResult As String
        Dim iPos As Integer
        Dim nodWeb As XmlElement = Nothing
        Dim docRequest As XmlDocument
        Dim nodOp As XmlElement

        Try
            strHost = ctx.Request.Url.GetLeftPart(UriPartial.Authority)
            strPath = Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath)
            iPos = strPath.IndexOf("/_vti_bin/", StringComparison.OrdinalIgnoreCase)
            If iPos >= 0 Then nodWeb = fncFindWeb(strPath.Substring(0, iPos))

            ' Any method other than POST gets a plain-text 404 here, so a GET for a service
            ' description fails, whereas SharePoint's .asmx services answer it.
            If nodWeb Is Nothing Or ctx.Request.HttpMethod <> "POST" Then
                intStatus = 404
                strBody = "404 Not Found"
            Else
                strService = LCase(strPath.Substring(iPos + 10))
                docRequest = New XmlDocument
                docRequest.Load(ctx.Request.InputStream)
                nodOp = docRequest.SelectSingleNode("/*[local-name()='Envelope']/*[local-name()='Body']/*")
                strOp = nodOp.LocalName

                strResult = fncOperation(strService, strOp, nodOp, nodWeb)
                If strResult Is Nothing Then
                    strBody = fncEnvelope("<" & strOp & "Response xmlns=""" & cNS & """ />")
                Else
                    strBody = fncEnvelope("<" & strOp & "Response xmlns=""" & cNS & """><" & strOp & "Result>" & strResult & "</" & strOp & "Result></" & strOp & "Response>")
                End If
            End If

        Catch ex As cFault
            intStatus = 500
            strBody = fncFaultEnvelope(ex.Code, ex.Message)
        Catch ex As Exception
            intStatus = 500
            strBody = fncFaultEnvelope("0x80004005", ex.Message)
        End Try

        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & intStatus)

        Dim bytBody() As Byte = Encoding.UTF8.GetBytes(strBody)
        ctx.Response.StatusCode = intStatus
        ctx.Response.ContentType = If(intStatus = 404, "text/plain", "text/xml; charset=utf-8")
        ctx.Response.ContentLength64 = bytBody.Length
        ctx.Response.OutputStream.Write(bytBody, 0, bytBody.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>
    ''' The inner XML of the operation's Result element, or Nothing for an operation without one.
    ''' </summary>
    Private Function fncOperation(ByVal strService As String, ByVal strOp As String, ByVal nodOp As XmlElement, ByVal nodWeb As XmlElement) As String
        Select Case strService & "/" & strOp
            Case "webs.asmx/GetWeb"
                Return fncGetWeb(nodWeb, fncParam(nodOp, "webUrl"))
            Case "webs.asmx/GetAllSubWebCollection"
                Return fncGetAllSubWebCollection(nodWeb)
            Case "lists.asmx/GetListCollection"
                Return fncGetListCollection(nodWeb)
            Case "lists.asmx/GetList"
                Return fncListXml(fncFindList(nodWeb, fncParam(nodOp, "listName")), True)
            Case "lists.asmx/UpdateListItems"
                Return fncUpdateListItems(fncFindList(nodWeb, fncParam(nodOp, "listName")), fncParamNode(nodOp, "updates"))
            Case "lists.asmx/UpdateList"
                ' listProperties and deleteFields, which SharePoint's UpdateList also takes, are
                ' never read here, so list property changes and field deletions in a request are
                ' dropped without an error.
                Return fncUpdateList(fncFindList(nodWeb, fncParam(nodOp, "listName")), fncParamNode(nodOp, "newFields"), fncParamNode(nodOp, "updateFields"), fncParam(nodOp, "listVersion"))
            Case "lists.asmx/GetAttachmentCollection"
                Return fncGetAttachmentCollection(fncFindList(nodWeb, fncParam(nodOp, "listName")), fncParam(nodOp, "listItemID"))
            Case "lists.asmx/AddAttachment"
                Return fncAddAttachment(fncFindList(nodWeb, fncParam(nodOp, "listName")), fncParam(nodOp, "listItemID"), fncParam(nodOp, "fileName"), fncParam(nodOp, "attachment"))
            Case "lists.asmx/DeleteAttachment"
                subDeleteAttachment(fncFindList(nodWeb, fncParam(nodOp, "listName")), fncParam(nodOp, "listItemID"), fncParam(nodOp, "url"))
                Return Nothing
        End Select
        Throw New cFault("0x80004005", "Unknown operation " & strOp & " on " & strService)
    End Function

    ' ---------------------------------------------------------------- Webs.asmx

    Private Function fncGetWeb(ByVal nodWeb As XmlElement, ByVal strWebURL As String) As String
        Dim strPath As String = strWebURL
        If strPath <> "" And strPath <> "." Then
            If strPath.Contains("://") Then strPath = Uri.UnescapeDataString(New Uri(strPath).AbsolutePath)
            nodWeb = fncFindWeb(strPath)
            If nodWeb Is Nothing OrElse Not String.Equals(nodWeb.GetAttribute("Url").TrimEnd("/"c), strPath.TrimEnd("/"c), StringComparison.OrdinalIgnoreCase) Then
                Throw New cFault("0x82000001", "There is no Web named """ & strPath & """.")
            End If
        End If
        Return "<Web xmlns=""" & cNS & """" & fncWebAttributes(nodWeb) & " />"
    End Function

    ''' <summary>
    ''' Every web of the site holding this web, parents before children.
    ''' </summary>
    Private Function fncGetAllSubWebCollection(ByVal nodWeb As XmlElement) As String
        Dim sbOut As New StringBuilder("<Webs xmlns=""" & cNS & """>")
        Dim lstWebs As New List(Of XmlElement)
        For Each nodOther As XmlElement In nodWeb.ParentNode.SelectNodes("Web")
            lstWebs.Add(nodOther)
        Next
        lstWebs.Sort(Function(a As XmlElement, b As XmlElement) String.Compare(a.GetAttribute("Url"), b.GetAttribute("Url"), StringComparison.OrdinalIgnoreCase))
        For Each nodOther As XmlElement In lstWebs
            sbOut.Append("<Web" & fncWebAttributes(nodOther) & " />")
        Next
        Return sbOut.Append("</Webs>").ToString()
    End Function

    Private Function fncWebAttributes(ByVal nodWeb As XmlElement) As String
        Return fncAttr("Title", nodWeb.GetAttribute("Title")) & fncAttr("Url", strHost & nodWeb.GetAttribute("Url"))
    End Function

    ''' <summary>
    ''' The web whose URL is the longest prefix (by whole path segments) of a server-relative path.
    ''' </summary>
    Private Function fncFindWeb(ByVal strPath As String) As XmlElement
        Dim nodBest As XmlElement = Nothing
        Dim strURL As String, intBest As Integer = -1
        strPath = strPath.TrimEnd("/"c) & "/"
        For Each nodWeb As XmlElement In docData.SelectNodes("/SharePointData/Site/Web")
            strURL = nodWeb.GetAttribute("Url").TrimEnd("/"c) & "/"
            If strPath.StartsWith(strURL, StringComparison.OrdinalIgnoreCase) And strURL.Length > intBest Then
                nodBest = nodWeb
                intBest = strURL.Length
            End If
        Next
        Return nodBest
    End Function

    ' ---------------------------------------------------------------- Lists.asmx: lists

    Private Function fncGetListCollection(ByVal nodWeb As XmlElement) As String
        Dim sbOut As New StringBuilder("<Lists xmlns=""" & cNS & """>")
        For Each nodList As XmlElement In nodWeb.SelectNodes("List")
            sbOut.Append(fncListXml(nodList, False))
        Next
        Return sbOut.Append("</Lists>").ToString()
    End Function

    ''' <summary>
    ''' A List element with the list's attributes, and its Fields when blnFields.
    ''' </summary>
    Private Function fncListXml(ByVal nodList As XmlElement, ByVal blnFields As Boolean) As String
        Dim sbOut As New StringBuilder("<List")
        If blnFields Then sbOut.Append(" xmlns=""" & cNS & """")
        For Each atrList As XmlAttribute In nodList.Attributes
            If atrList.Name <> "LastItemID" Then sbOut.Append(fncAttr(atrList.Name, atrList.Value))
        Next
        If Not blnFields Then Return sbOut.Append(" />").ToString()

        ' Only Fields follows the list's attributes in this stub, whereas SharePoint's GetList
        ' also returns RegionalSettings and ServerSettings.
        sbOut.Append("><Fields>")
        For Each nodField As XmlNode In nodList.SelectNodes("Fields/Field")
            sbOut.Append(nodField.OuterXml)
        Next
        Return sbOut.Append("</Fields></List>").ToString()
    End Function

    ''' <summary>
    ''' A list of the web by ID (braces optional) or title; a SOAP fault when there is none.
    ''' </summary>
    Private Function fncFindList(ByVal nodWeb As XmlElement, ByVal strList As String) As XmlElement
        Dim strKey As String = strList.Trim().Trim("{"c, "}"c)
        For Each nodList As XmlElement In nodWeb.SelectNodes("List")
            If String.Equals(nodList.GetAttribute("ID").Trim("{"c, "}"c), strKey, StringComparison.OrdinalIgnoreCase) Or String.Equals(nodList.GetAttribute("Title"), strList, StringComparison.OrdinalIgnoreCase) Then
                Return nodList
            End If
        Next
        Throw New cFault("0x82000006", "List does not exist. The page you selected contains a list that does not exist. It may have been deleted by another user.")
    End Function

    ''' <summary>
    ''' The list's folder, e.g. /sites/demo/Lists/Tasks, from its default view URL.
    ''' </summary>
    Private Function fncListFolder(ByVal nodList As XmlElement) As String
        Dim strURL As String = nodList.GetAttribute("DefaultViewUrl")
        strURL = strURL.Substring(0, strURL.LastIndexOf("/"c))
        If strURL.EndsWith("/Forms", StringComparison.OrdinalIgnoreCase) Then strURL = strURL.Substring(0, strURL.Length - 6)
        Return strURL
    End Function

    Private Function fncFindField(ByVal nodList As XmlElement, ByVal strName As String) As XmlElement
        For Each nodField As XmlElement In nodList.SelectNodes("Fields/Field")
            If nodField.GetAttribute("Name") = strName Then Return nodField
        Next
        Return Nothing
    End Function

    ' ---------------------------------------------------------------- Lists.asmx: items

    ''' <summary>
    ''' Runs each Method (Cmd New, Update or Delete) of the Batch; one Result per Method with its
    ''' ErrorCode and the item as a z:row (ows_ attributes).
    ''' </summary>
    Private Function fncUpdateListItems(ByVal nodList As XmlElement, ByVal nodUpdates As XmlElement) As String
        Dim sbOut As New StringBuilder("<Results xmlns=""" & cNS & """>")
        Dim nodBatch As XmlElement = nodUpdates
        Dim nodItem As XmlElement, nodItems As XmlElement
        Dim strCmd As String, strID As String, strError As String
        Dim blnChanged As Boolean

        If nodBatch IsNot Nothing AndAlso nodBatch.LocalName <> "Batch" Then nodBatch = nodBatch.SelectSingleNode("*[local-name()='Batch']")

        ' The Batch's OnError attribute is ignored and every Method runs even after one fails,
        ' whereas SharePoint stops at the first failed Method when OnError is Return.
        For Each nodMethod As XmlElement In nodBatch.SelectNodes("*[local-name()='Method']")
            strCmd = nodMethod.GetAttribute("Cmd")
            strID = ""
            For Each nodValue As XmlElement In nodMethod.SelectNodes("*[local-name()='Field']")
                If nodValue.GetAttribute("Name") = "ID" Then strID = nodValue.InnerText.Trim()
            Next
            nodItem = Nothing
            If strID <> "" Then nodItem = nodList.SelectSingleNode("Items/Item[@ID='" & strID.Replace("'", "") & "']")

            strError = fncCheckMethod(nodList, nodMethod, strCmd, nodItem)
            sbOut.Append("<Result ID=""" & SecurityElement.Escape(nodMethod.GetAttribute("ID") & "," & strCmd) & """>")

            If strError <> "" Then
                sbOut.Append(strError & "</Result>")
                Continue For
            End If

            Select Case strCmd
                Case "New"
                    nodItems = nodList.SelectSingleNode("Items")
                    If nodItems Is Nothing Then nodItems = nodList.AppendChild(docData.CreateElement("Items"))
                    nodItem = docData.CreateElement("Item")
                    nodItem.SetAttribute("ID", fncNextItemID(nodList))
                    nodItems.AppendChild(nodItem)
                    subSetValues(nodList, nodItem, nodMethod)
                    subStamp(nodList, nodItem, "Created")
                    subStamp(nodList, nodItem, "Modified")
                Case "Update"
                    subSetValues(nodList, nodItem, nodMethod)
                    subStamp(nodList, nodItem, "Modified")
                Case "Delete"
                    nodItem.ParentNode.RemoveChild(nodItem)
            End Select
            blnChanged = True

            sbOut.Append("<ErrorCode>" & cOK & "</ErrorCode>" & fncRow(nodItem) & "</Result>")
        Next

        If blnChanged Then subSave()
        Return sbOut.Append("</Results>").ToString()
    End Function

    ''' <summary>
    ''' "" when the Method can run, else its ErrorCode and ErrorText elements.
    ''' </summary>
    Private Function fncCheckMethod(ByVal nodList As XmlElement, ByVal nodMethod As XmlElement, ByVal strCmd As String, ByVal nodItem As XmlElement) As String
        Select Case strCmd
            Case "Update", "Delete"
                If nodItem Is Nothing Then Return fncError("0x81020016", "Item does not exist. It may have been deleted by another user.")
        End Select
        If strCmd <> "Delete" Then
            For Each nodValue As XmlElement In nodMethod.SelectNodes("*[local-name()='Field']")
                If fncFindField(nodList, nodValue.GetAttribute("Name")) Is Nothing Then
                    Return fncError("0x81020014", "One or more field types are not installed properly. Go to the list settings page to delete these fields. (" & nodValue.GetAttribute("Name") & ")")
                End If
            Next
        End If
        Return ""
    End Function

    Private Function fncError(ByVal strCode As String, ByVal strText As String) As String
        Return "<ErrorCode>" & strCode & "</ErrorCode><ErrorText>" & SecurityElement.Escape(strText) & "</ErrorText>"
    End Function

    ''' <summary>
    ''' Stores each Field of the Method on the item as an attribute named by the field's internal
    ''' name; dates as yyyy-MM-dd HH:mm:ss, yes/no as 1/0; an empty value clears the field.
    ''' </summary>
    Private Sub subSetValues(ByVal nodList As XmlElement, ByVal nodItem As XmlElement, ByVal nodMethod As XmlElement)
        Dim strName As String, strValue As String, strType As String
        Dim datValue As DateTime
        For Each nodValue As XmlElement In nodMethod.SelectNodes("*[local-name()='Field']")
            strName = nodValue.GetAttribute("Name")
            If strName = "ID" Then Continue For
            strValue = nodValue.InnerText
            strType = fncFindField(nodList, strName).GetAttribute("Type")
            ' Only DateTime and Boolean values are converted, and any other value is stored as
            ' sent, whereas SharePoint rejects a value its field type does not accept, such as
            ' text for a Number field.
            If strType = "DateTime" AndAlso DateTime.TryParse(strValue, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind, datValue) Then
                strValue = datValue.ToString("yyyy-MM-dd HH:mm:ss")
            ElseIf strType = "Boolean" And strValue <> "" Then
                strValue = If(Array.IndexOf(New String() {"1", "-1", "TRUE", "YES"}, strValue.Trim().ToUpperInvariant()) >= 0, "1", "0")
            End If
            If strValue = "" Then
                nodItem.RemoveAttribute(strName)
            Else
                nodItem.SetAttribute(strName, strValue)
            End If
        Next
    End Sub

    Private Sub subStamp(ByVal nodList As XmlElement, ByVal nodItem As XmlElement, ByVal strField As String)
        If fncFindField(nodList, strField) IsNot Nothing Then nodItem.SetAttribute(strField, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    ''' <summary>
    ''' Item IDs are never reused: LastItemID on the list remembers the highest one given out.
    ''' </summary>
    Private Function fncNextItemID(ByVal nodList As XmlElement) As String
        Dim intLast As Integer = 0
        Integer.TryParse(nodList.GetAttribute("LastItemID"), intLast)
        For Each nodItem As XmlElement In nodList.SelectNodes("Items/Item")
            intLast = Math.Max(intLast, CInt(nodItem.GetAttribute("ID")))
        Next
        nodList.SetAttribute("LastItemID", (intLast + 1).ToString())
        Return (intLast + 1).ToString()
    End Function

    Private Function fncRow(ByVal nodItem As XmlElement) As String
        Dim sbOut As New StringBuilder("<z:row xmlns:z=""#RowsetSchema""")
        For Each atrValue As XmlAttribute In nodItem.Attributes
            sbOut.Append(fncAttr("ows_" & atrValue.Name, atrValue.Value))
        Next
        Return sbOut.Append(" />").ToString()
    End Function

    Private Function fncFindItem(ByVal nodList As XmlElement, ByVal strID As String) As XmlElement
        Dim nodItem As XmlElement = nodList.SelectSingleNode("Items/Item[@ID='" & strID.Trim().Replace("'", "") & "']")
        If nodItem Is Nothing Then Throw New cFault("0x81020016", "Item does not exist. It may have been deleted by another user.")
        Return nodItem
    End Function

    ' ---------------------------------------------------------------- Lists.asmx: schema

    ''' <summary>
    ''' Adds the fields of newFields and changes the fields of updateFields (attributes given
    ''' replace the old ones, child elements given such as CHOICES replace the old ones).
    ''' </summary>
    Private Function fncUpdateList(ByVal nodList As XmlElement, ByVal nodNew As XmlElement, ByVal nodUpdate As XmlElement, ByVal strVersion As String) As String
        Dim sbOut As New StringBuilder("<Results xmlns=""" & cNS & """><NewFields>")
        Dim nodField As XmlElement
        Dim blnChanged As Boolean

        If strVersion <> "" And strVersion <> nodList.GetAttribute("Version") Then
            Throw New cFault("0x81020015", "Save Conflict. Your changes conflict with those made concurrently by another user. (list version " & nodList.GetAttribute("Version") & ")")
        End If

        If nodNew IsNot Nothing Then
            For Each nodMethod As XmlElement In nodNew.SelectNodes(".//*[local-name()='Method']")
                sbOut.Append("<Method ID=""" & SecurityElement.Escape(nodMethod.GetAttribute("ID")) & """>")
                nodField = nodMethod.SelectSingleNode("*[local-name()='Field']")
                If fncFieldByDisplayName(nodList, nodField.GetAttribute("DisplayName")) IsNot Nothing Then
                    sbOut.Append(fncError("0x81020050", "A duplicate field name """ & nodField.GetAttribute("DisplayName") & """ was found."))
                Else
                    sbOut.Append("<ErrorCode>" & cOK & "</ErrorCode>" & fncAddField(nodList, nodField).OuterXml)
                    blnChanged = True
                End If
                sbOut.Append("</Method>")
            Next
        End If
        sbOut.Append("</NewFields><UpdateFields>")

        If nodUpdate IsNot Nothing Then
            For Each nodMethod As XmlElement In nodUpdate.SelectNodes(".//*[local-name()='Method']")
                sbOut.Append("<Method ID=""" & SecurityElement.Escape(nodMethod.GetAttribute("ID")) & """>")
                nodField = nodMethod.SelectSingleNode("*[local-name()='Field']")
                Dim nodOld As XmlElement = fncFindField(nodList, nodField.GetAttribute("Name"))
                If nodOld Is Nothing Then
                    sbOut.Append(fncError("0x80070057", "Field """ & nodField.GetAttribute("Name") & """ does not exist."))
                Else
                    subMergeField(nodOld, nodField)
                    sbOut.Append("<ErrorCode>" & cOK & "</ErrorCode>" & nodOld.OuterXml)
                    blnChanged = True
                End If
                sbOut.Append("</Method>")
            Next
        End If
        sbOut.Append("</UpdateFields>")

        If blnChanged Then
            nodList.SetAttribute("Version", (CInt("0" & nodList.GetAttribute("Version")) + 1).ToString())
            subSave()
        End If
        Return sbOut.Append("</Results>").ToString()
    End Function

    Private Function fncFieldByDisplayName(ByVal nodList As XmlElement, ByVal strDisplayName As String) As XmlElement
        For Each nodField As XmlElement In nodList.SelectNodes("Fields/Field")
            If String.Equals(nodField.GetAttribute("DisplayName"), strDisplayName, StringComparison.OrdinalIgnoreCase) Then Return nodField
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A new field from the given schema; its internal name is the display name encoded as an
    ''' XML name (a space becomes _x0020_), at most 32 characters, made unique with a number.
    ''' </summary>
    Private Function fncAddField(ByVal nodList As XmlElement, ByVal nodGiven As XmlElement) As XmlElement
        Dim nodField As XmlElement = docData.CreateElement("Field")
        Dim strBase As String, strName As String
        Dim intNumber As Integer = 0

        strBase = XmlConvert.EncodeLocalName(nodGiven.GetAttribute("DisplayName"))
        If strBase.Length > 32 Then strBase = strBase.Substring(0, 32)
        strName = strBase
        Do While fncFindField(nodList, strName) IsNot Nothing
            strName = strBase & intNumber
            intNumber += 1
        Loop

        nodField.SetAttribute("ID", "{" & Guid.NewGuid().ToString() & "}")
        subMergeField(nodField, nodGiven)
        nodField.SetAttribute("Name", strName)
        nodField.SetAttribute("StaticName", strName)
        nodList.SelectSingleNode("Fields").AppendChild(nodField)
        Return nodField
    End Function

    Private Sub subMergeField(ByVal nodField As XmlElement, ByVal nodGiven As XmlElement)
        For Each atrGiven As XmlAttribute In nodGiven.Attributes
            If atrGiven.Name <> "ID" And atrGiven.Name <> "xmlns" Then nodField.SetAttribute(atrGiven.LocalName, atrGiven.Value)
        Next
        For Each nodChild As XmlNode In nodGiven.ChildNodes
            If nodChild.NodeType = XmlNodeType.Element Then
                For Each nodOld As XmlNode In nodField.SelectNodes(nodChild.LocalName)
                    nodField.RemoveChild(nodOld)
                Next
                nodField.AppendChild(fncPlainCopy(nodChild))
            End If
        Next
    End Sub

    ''' <summary>
    ''' A copy of a request element without its SOAP namespace, for the data file.
    ''' </summary>
    Private Function fncPlainCopy(ByVal nodGiven As XmlNode) As XmlNode
        If nodGiven.NodeType <> XmlNodeType.Element Then Return docData.CreateTextNode(nodGiven.InnerText)
        Dim nodCopy As XmlElement = docData.CreateElement(nodGiven.LocalName)
        For Each atrGiven As XmlAttribute In nodGiven.Attributes
            If atrGiven.Name <> "xmlns" And atrGiven.Prefix <> "xmlns" Then nodCopy.SetAttribute(atrGiven.LocalName, atrGiven.Value)
        Next
        For Each nodChild As XmlNode In nodGiven.ChildNodes
            nodCopy.AppendChild(fncPlainCopy(nodChild))
        Next
        Return nodCopy
    End Function

    ' ---------------------------------------------------------------- Lists.asmx: attachments

    Private Function fncAttachmentURL(ByVal nodList As XmlElement, ByVal nodItem As XmlElement, ByVal strFileName As String) As String
        Return strHost & fncListFolder(nodList) & "/Attachments/" & nodItem.GetAttribute("ID") & "/" & strFileName
    End Function

    Private Function fncGetAttachmentCollection(ByVal nodList As XmlElement, ByVal strID As String) As String
        Dim nodItem As XmlElement = fncFindItem(nodList, strID)
        Dim sbOut As New StringBuilder("<Attachments xmlns=""" & cNS & """>")
        For Each nodAttachment As XmlElement In nodItem.SelectNodes("Attachment")
            sbOut.Append("<Attachment>" & SecurityElement.Escape(fncAttachmentURL(nodList, nodItem, nodAttachment.GetAttribute("FileName"))) & "</Attachment>")
        Next
        Return sbOut.Append("</Attachments>").ToString()
    End Function

    ''' <summary>
    ''' Stores the base64 content as an Attachment of the item; the name must be new.
    ''' </summary>
    Private Function fncAddAttachment(ByVal nodList As XmlElement, ByVal strID As String, ByVal strFileName As String, ByVal strBase64 As String) As String
        Dim nodItem As XmlElement = fncFindItem(nodList, strID)
        Dim nodAttachment As XmlElement
        If nodItem.SelectSingleNode("Attachment[@FileName=" & fncXPathString(strFileName) & "]") IsNot Nothing Then
            Throw New cFault("0x81020073", "The specified name is already in use.")
        End If
        Convert.FromBase64String(strBase64)
        nodAttachment = docData.CreateElement("Attachment")
        nodAttachment.SetAttribute("FileName", strFileName)
        nodAttachment.InnerText = strBase64.Trim()
        nodItem.AppendChild(nodAttachment)
        subSave()
        Return SecurityElement.Escape(fncAttachmentURL(nodList, nodItem, strFileName))
    End Function

    Private Sub subDeleteAttachment(ByVal nodList As XmlElement, ByVal strID As String, ByVal strURL As String)
        Dim nodItem As XmlElement = fncFindItem(nodList, strID)
        Dim strFileName As String = Uri.UnescapeDataString(strURL.Substring(strURL.LastIndexOf("/"c) + 1))
        Dim nodAttachment As XmlNode = nodItem.SelectSingleNode("Attachment[@FileName=" & fncXPathString(strFileName) & "]")
        If nodAttachment Is Nothing Then Throw New cFault("0x81070201", "The attachment " & strFileName & " does not exist.")
        nodItem.RemoveChild(nodAttachment)
        subSave()
    End Sub

    Private Function fncXPathString(ByVal strText As String) As String
        If Not strText.Contains("'") Then Return "'" & strText & "'"
        Return "concat('" & strText.Replace("'", "', ""'"", '") & "')"
    End Function

    ' ---------------------------------------------------------------- SOAP and file plumbing

    Private Function fncParamNode(ByVal nodOp As XmlElement, ByVal strName As String) As XmlElement
        For Each nodParam As XmlNode In nodOp.ChildNodes
            If nodParam.LocalName = strName And nodParam.NodeType = XmlNodeType.Element Then Return nodParam
        Next
        Return Nothing
    End Function

    Private Function fncParam(ByVal nodOp As XmlElement, ByVal strName As String) As String
        Dim nodParam As XmlElement = fncParamNode(nodOp, strName)
        If nodParam Is Nothing Then Return ""
        Return nodParam.InnerText
    End Function

    Private Function fncAttr(ByVal strName As String, ByVal strValue As String) As String
        Return " " & strName & "=""" & SecurityElement.Escape(strValue) & """"
    End Function

    Private Function fncEnvelope(ByVal strBody As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><soap:Body>" & strBody & "</soap:Body></soap:Envelope>"
    End Function

    Private Function fncFaultEnvelope(ByVal strCode As String, ByVal strMessage As String) As String
        Return fncEnvelope("<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & SecurityElement.Escape(strMessage) & "</faultstring><detail><errorstring xmlns=""" & cNS & """>" & SecurityElement.Escape(strMessage) & "</errorstring><errorcode xmlns=""" & cNS & """>" & strCode & "</errorcode></detail></soap:Fault>")
    End Function

    Private Sub subSave()
        Dim objSettings As New XmlWriterSettings
        objSettings.Indent = True
        objSettings.Encoding = New UTF8Encoding(False)
        Using objWriter As XmlWriter = XmlWriter.Create(strDataFile, objSettings)
            docData.Save(objWriter)
        End Using
    End Sub

End Module
