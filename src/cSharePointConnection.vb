Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

''' <summary>
''' Talks to a SharePoint site through its SOAP web services (_vti_bin/Webs.asmx and
''' _vti_bin/Lists.asmx) with the user's default credentials. ServerPath is the web's URL; the list
''' is addressed by ListGUID when it is set, otherwise by ListName.
''' </summary>
Public Class cSharePointConnection

    ''' <summary>
    ''' ServerPath is passed through fncClearEndSlash before "/_vti_bin/..." is appended, and it is
    ''' also the webUrl given to GetWeb.
    ''' </summary>
    Public ServerPath As String = ""
    Public ListName As String = ""
    ''' <summary>
    ''' When set, ListGUID wins over ListName in fncListID. That value becomes the listName argument
    ''' of every Lists.asmx call made for the current list.
    ''' </summary>
    Public ListGUID As String = ""

    ''' <summary>
    ''' Set by ConnectWebs and reset to Nothing when that call fails, so GetAllSites connects again
    ''' instead of reusing a failed client.
    ''' </summary>
    Private objWebs As cWebsService
    ''' <summary>
    ''' Set by ConnectLists and reset to Nothing on failure. GetListFields, UpdateListItems,
    ''' AddAttachment and fncUpdateList connect only while it is Nothing, so a changed ServerPath is
    ''' used only after the next ConnectLists call.
    ''' </summary>
    Private objLists As cListsService

    ''' <summary>
    ''' True when the web at ServerPath answers; False when nothing answers or it gives an error.
    ''' </summary>
    Public Function ConnectWebs(ByVal blnShowError As Boolean) As Boolean
        ' An unreachable server, a refused login or a SOAP fault all jump to L0, and the function
        ' then returns its default, False.
        On Error GoTo L0

        ' A new client is built on every call, so the current ServerPath is always the one tried.
        objWebs = New cWebsService(fncClearEndSlash(ServerPath) & "/_vti_bin/Webs.asmx")

        'ask the web about itself
        objWebs.GetWeb(fncClearEndSlash(ServerPath))

        ' Reached only when GetWeb returned without raising; its answer itself is not kept.
        ConnectWebs = True
        Exit Function

L0:
        ' Clearing the field keeps the other methods from reusing a client whose first call
        ' failed.
        objWebs = Nothing
        ' With blnShowError False the failure is silent, and only the False result reports it.
        If blnShowError Then Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.ConnectWebs")

    End Function

    ''' <summary>
    ''' True when the lists service of the web at ServerPath answers.
    ''' </summary>
    Public Function ConnectLists(ByVal blnShowError As Boolean) As Boolean
        ' As in ConnectWebs, any error leaves the result False.
        On Error GoTo L0

        objLists = New cListsService(fncClearEndSlash(ServerPath) & "/_vti_bin/Lists.asmx")

        'ask the web for its lists
        objLists.GetListCollection()

        ' GetListCollection is only a probe here; its list nodes are not used.
        ConnectLists = True
        Exit Function

L0:
        ' Nothing here makes the next list operation call ConnectLists(True) again.
        objLists = Nothing
        If blnShowError Then Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.ConnectLists")

    End Function

    ''' <summary>
    ''' Every web of the site collection keyed by URL, parents before children (a parent's URL is a
    ''' prefix of its children's, so sorting by URL puts it first).
    ''' </summary>
    Public Function GetAllSites() As Dictionary(Of String, cField)
        ' On any error, and also when ConnectWebs fails, the function returns Nothing rather than
        ' an empty dictionary, so callers must test for Nothing.
        On Error GoTo L0

        Dim objWeb As XmlNode
        Dim aField As cField
        Dim lstWebs As New List(Of cField)
        Dim dicWebs As New Dictionary(Of String, cField)

        ' Connects only on first use; later calls reuse objWebs even if ServerPath changed.
        If objWebs Is Nothing Then
            If Not ConnectWebs(True) Then Exit Function
        End If

        ' Each child Web node must carry Title and Url. A missing attribute raises at the .Value
        ' access, and the whole call then ends at L0 with Nothing.
        For Each objWeb In objWebs.GetAllSubWebCollection().ChildNodes
            aField = New cField
            aField.sName = objWeb.Attributes("Title").Value
            ' Stripping the end slash keeps the sort key and the dictionary key in one form.
            aField.sURL = fncClearEndSlash(objWeb.Attributes("Url").Value)
            lstWebs.Add(aField)
        Next

        lstWebs.Sort(Function(a As cField, b As cField) String.Compare(a.sURL, b.sURL, StringComparison.OrdinalIgnoreCase))

        For Each aField In lstWebs
            ' The dictionary is case-sensitive. When two webs share a URL, the later one
            ' overwrites the earlier one.
            dicWebs(aField.sURL) = aField
        Next

        GetAllSites = dicWebs
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.GetAllSites")

    End Function

    ''' <summary>
    ''' The visible lists of one web keyed by GUID: title, absolute URL of the list's folder
    ''' (taken from its default view) and the braced GUID.
    ''' </summary>
    Public Function GetAllLists(ByVal strWebURL As String) As Dictionary(Of String, cField)
        ' Any error, including a bad strWebURL, returns Nothing.
        On Error GoTo L0

        Dim objService As cListsService
        Dim objList As XmlNode
        Dim aField As cField
        Dim strHost As String, strURL As String
        Dim dicLists As New Dictionary(Of String, cField)

        ' A separate client is used and is not stored in objLists, so reading another web's lists
        ' leaves the ServerPath connection untouched.
        objService = New cListsService(fncClearEndSlash(strWebURL) & "/_vti_bin/Lists.asmx")
        strHost = New Uri(strWebURL).GetLeftPart(UriPartial.Authority)

        For Each objList In objService.GetListCollection().ChildNodes
            ' Any casing of "true" hides the list; a missing Hidden attribute counts as visible.
            If LCase(fncAttribute(objList, "Hidden")) <> "true" Then
                'e.g. /sites/demo/Lists/Tasks/AllItems.aspx or /sites/demo/Shared Documents/Forms/AllItems.aspx
                strURL = fncAttribute(objList, "DefaultViewUrl")
                ' Drops the view page, e.g. "/sites/demo/Lists/Tasks/AllItems.aspx" becomes
                ' "/sites/demo/Lists/Tasks". A URL without "/" makes the length -1, which raises
                ' and ends the whole call at L0.
                strURL = Strings.Left(strURL, InStrRev(strURL, "/") - 1)
                ' Library views sit under Forms, so "/sites/demo/Shared Documents/Forms" becomes
                ' "/sites/demo/Shared Documents".
                If LCase(Strings.Right(strURL, 6)) = "/forms" Then strURL = Strings.Left(strURL, Len(strURL) - 6)

                aField = New cField
                aField.sName = fncAttribute(objList, "Title")
                ' DefaultViewUrl is server-relative, so the scheme and host from strWebURL are put
                ' in front.
                aField.sURL = strHost & strURL
                ' The ID attribute is used as returned, braces included, both as the stored GUID
                ' and as the key.
                aField.GUID = fncAttribute(objList, "ID")
                dicLists(aField.GUID) = aField
            End If
        Next

        GetAllLists = dicLists
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.GetAllLists")

    End Function

    ''' <summary>
    ''' The list's Field schema nodes keyed by internal Name (first one wins); hidden fields only
    ''' when blnIncludeHidden. Empty when the list can't be read.
    ''' </summary>
    Public Function GetListFields(ByVal strList As String, ByVal blnIncludeHidden As Boolean) As Dictionary(Of String, XmlNode)
        ' The empty dictionary set at 582 stays the result after an error or a failed connect. A
        ' partly filled dicFields is never returned.
        On Error GoTo L0

        Dim objChild As XmlNode, objField As XmlNode
        Dim strName As String
        Dim dicFields As New Dictionary(Of String, XmlNode)

        GetListFields = New Dictionary(Of String, XmlNode)

        If objLists Is Nothing Then
            If Not ConnectLists(True) Then Exit Function
        End If

        ' strList is sent as given, so it may be a title or a GUID; fncListID is not used here.
        For Each objChild In objLists.GetList(strList).ChildNodes
            ' LocalName ignores any namespace prefix on the Fields element.
            If objChild.LocalName = "Fields" Then
                For Each objField In objChild.ChildNodes
                    strName = fncAttribute(objField, "Name")
                    ' Upper-casing makes "True" and "TRUE" both count as hidden.
                    If blnIncludeHidden Or UCase(fncAttribute(objField, "Hidden")) <> "TRUE" Then
                        ' Duplicate names keep the first node. A Field with no Name attribute is
                        ' keyed "" (only the first such one is kept).
                        If Not dicFields.ContainsKey(strName) Then dicFields.Add(strName, objField)
                    End If
                Next
            End If
        Next

        GetListFields = dicFields
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.GetListFields")

    End Function

    ''' <summary>
    ''' Runs the Method elements in strBatch against the list and returns the Results node
    ''' (Result / ErrorCode, z:row with ows_ID).
    ''' </summary>
    Public Function UpdateListItems(ByVal strBatch As String) As XmlNode
        ' Returns Nothing on a failed connect or any error.
        On Error GoTo L0

        Dim objDoc As New XmlDocument
        Dim objBatch As XmlElement

        If objLists Is Nothing Then
            If Not ConnectLists(True) Then Exit Function
        End If

        objBatch = objDoc.CreateElement("Batch")
        ' With OnError Continue the server still runs later Methods after one fails, and each
        ' Result carries its own ErrorCode.
        objBatch.SetAttribute("OnError", "Continue")
        ' InnerXml parses strBatch, so malformed markup raises an XmlException here and the result
        ' is Nothing.
        objBatch.InnerXml = strBatch

        ' Sent to the list chosen by fncListID, so ListGUID wins over ListName.
        UpdateListItems = objLists.UpdateListItems(fncListID(), objBatch)
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.UpdateListItems")

    End Function

    ''' <summary>
    ''' Updates a field's schema; a Note field becomes rich text holding full HTML.
    ''' </summary>
    Public Function UpdateSharePointCaseFieldSchema(ByVal strField As String, ByVal strDisplayName As String, ByVal strDataType As String) As Boolean
        ' Errors raised by fncUpdateList land here, and the function returns False.
        On Error GoTo L0

        Dim strFields As String

        ' fncEscape encodes quotes and angle brackets, so names and type text cannot break out of
        ' the attributes.
        strFields = "<Field Type=""" & fncEscape(strDataType) & """ Name=""" & fncEscape(strField) & """ DisplayName=""" & fncEscape(strDisplayName) & """"
        ' The match is exact and case-sensitive; "note" gets no rich-text attributes.
        If strDataType = "Note" Then
            strFields = strFields & " RichText=""TRUE"" RichTextMode=""FullHtml"""
        End If
        strFields = strFields & " />"

        ' Goes into updateFields, so strField must be the internal Name of an existing field.
        UpdateSharePointCaseFieldSchema = fncUpdateList("", strFields)
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.UpdateSharePointCaseFieldSchema")

    End Function

    ''' <summary>
    ''' Replaces the choices of a Choice field with the non-empty strings of varList.
    ''' </summary>
    Public Function PopulateListValuesToChoiceField(ByVal strField As String, ByVal strDisplayName As String, ByVal varList As Object) As Boolean
        On Error GoTo L0

        Dim strFields As String
        Dim varItem As Object

        ' A non-array returns False without calling the server.
        If Not IsArray(varList) Then Exit Function

        strFields = "<Field Type=""Choice"" Name=""" & fncEscape(strField) & """ DisplayName=""" & fncEscape(strDisplayName) & """><CHOICES>"
        For Each varItem In varList
            ' Concatenating "" turns Nothing into "", so null and empty entries are both skipped.
            If CStr(varItem & "") <> "" Then
                strFields = strFields & "<CHOICE>" & fncEscape(CStr(varItem)) & "</CHOICE>"
            End If
        Next
        strFields = strFields & "</CHOICES></Field>"

        ' The CHOICES element sent becomes the full set; choices not in varList are not kept.
        PopulateListValuesToChoiceField = fncUpdateList("", strFields)
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.PopulateListValuesToChoiceField")

    End Function

    ''' <summary>
    ''' Adds a field of SharePoint type strDataType (Text, Note, DateTime, Number, Boolean, Choice);
    ''' the server derives the internal name from the display name.
    ''' </summary>
    Public Function AddSingleField(ByVal strFieldName As String, ByVal strDataType As String) As Boolean
        On Error GoTo L0

        ' Only DisplayName is sent, through newFields; the internal name is left to the server.
        AddSingleField = fncUpdateList("<Field Type=""" & fncEscape(strDataType) & """ DisplayName=""" & fncEscape(strFieldName) & """ />", "")
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.AddSingleField")

    End Function

    ''' <summary>
    ''' Attaches the content to the item, replacing an attachment with the same file name, and
    ''' returns the attachment's URL.
    ''' </summary>
    Public Function AddAttachment(ByVal strItemID As String, ByVal strFileName As String, ByVal bytContent() As Byte) As String
        ' Returns "" on a failed connect or any error.
        On Error GoTo L0

        Dim objAttachment As XmlNode
        Dim strURL As String

        AddAttachment = ""

        If objLists Is Nothing Then
            If Not ConnectLists(True) Then Exit Function
        End If

        ' The lookup is by item ID within the list from fncListID. Each node's text is an
        ' attachment URL.
        For Each objAttachment In objLists.GetAttachmentCollection(fncListID(), strItemID).ChildNodes
            strURL = objAttachment.InnerText
            ' Compares the last URL segment without regard to case, e.g.
            ' ".../Attachments/5/Report.PDF" matches "report.pdf".
            If LCase(Mid(strURL, InStrRev(strURL, "/") + 1)) = LCase(strFileName) Then
                ' Deleting first lets the new content take the same name instead of being rejected
                ' as a duplicate.
                objLists.DeleteAttachment(fncListID(), strItemID, strURL)
            End If
        Next

        ' The server's answer, the new attachment's URL, is returned unchanged.
        AddAttachment = objLists.AddAttachment(fncListID(), strItemID, strFileName, bytContent)
        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cSharePointConnection.AddAttachment")

    End Function

    ''' <summary>
    ''' One UpdateList call with one Field in newFields or updateFields; raises the first
    ''' non-zero ErrorCode the server answers.
    ''' </summary>
    Private Function fncUpdateList(ByVal strNewField As String, ByVal strUpdateField As String) As Boolean
        ' There is no error handler here, so server errors and the Err.Raise below pass to the
        ' calling method's handler.
        Dim objDoc As New XmlDocument
        Dim objNew As XmlElement = Nothing, objUpdate As XmlElement = Nothing
        Dim objResult As XmlNode, objCode As XmlNode, objText As XmlNode
        Dim strVersion As String

        ' A failed connect returns False without raising.
        If objLists Is Nothing Then
            If Not ConnectLists(True) Then Exit Function
        End If

        'the list version guards against concurrent schema changes
        strVersion = fncAttribute(objLists.GetList(fncListID()), "Version")

        ' An empty string leaves objNew as Nothing, so no newFields part is sent.
        If strNewField <> "" Then
            objNew = objDoc.CreateElement("Fields")
            objNew.InnerXml = "<Method ID=""1"">" & strNewField & "</Method>"
        End If
        ' Likewise, an empty strUpdateField leaves updateFields as Nothing.
        If strUpdateField <> "" Then
            objUpdate = objDoc.CreateElement("Fields")
            objUpdate.InnerXml = "<Method ID=""1"">" & strUpdateField & "</Method>"
        End If

        ' listProperties and deleteFields are always Nothing, so each call only adds or updates
        ' fields.
        objResult = objLists.UpdateList(fncListID(), Nothing, objNew, objUpdate, Nothing, strVersion)

        ' local-name() matches ErrorCode in any namespace and at any depth of the answer.
        For Each objCode In objResult.SelectNodes(".//*[local-name()='ErrorCode']")
            If objCode.InnerText <> "0x00000000" Then
                ' The message is taken from the ErrorText sibling of the failing ErrorCode.
                objText = objCode.ParentNode.SelectSingleNode("*[local-name()='ErrorText']")
                If objText Is Nothing Then Err.Raise(vbObjectError + 1, "cSharePointConnection", objCode.InnerText)
                Err.Raise(vbObjectError + 1, "cSharePointConnection", objText.InnerText & " (" & objCode.InnerText & ")")
            End If
        Next

        ' True only when every ErrorCode is "0x00000000", or when there is none.
        fncUpdateList = True

    End Function

    Private Function fncListID() As String
        ' "" means no GUID is set.
        If ListGUID <> "" Then
            fncListID = ListGUID
        Else
            fncListID = ListName
        End If
    End Function

    ''' <summary>
    ''' Shared, so GetAllLists and others can call it without a connection. A missing attribute
    ''' gives "", but a node with no attribute collection raises.
    ''' </summary>
    Friend Shared Function fncAttribute(ByVal objNode As XmlNode, ByVal strName As String) As String
        fncAttribute = ""
        If Not objNode.Attributes(strName) Is Nothing Then fncAttribute = objNode.Attributes(strName).Value
    End Function

    Private Function fncEscape(ByVal strText As String) As String
        ' SecurityElement.Escape replaces <, >, ", ' and & with XML entities.
        fncEscape = System.Security.SecurityElement.Escape(strText)
    End Function

End Class

''' <summary>
''' SOAP client of a web's _vti_bin/Webs.asmx.
''' </summary>
<WebServiceBinding(Name:="WebsSoap", Namespace:=cWebsService.cNS)>
Friend Class cWebsService
    Inherits SoapHttpClientProtocol

    ''' <summary>
    ''' Used both as the SOAPAction prefix and as the request and response namespace.
    ''' </summary>
    Public Const cNS As String = "http://schemas.microsoft.com/sharepoint/soap/"

    Public Sub New(ByVal strURL As String)
        ' Each call goes to this URL; the caller chooses which web it targets.
        Me.Url = strURL
        ' Authenticates as the current Windows user; no credentials are stored.
        Me.UseDefaultCredentials = True
    End Sub

    <SoapDocumentMethod(cNS & "GetWeb", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function GetWeb(ByVal webUrl As String) As XmlNode
        ' Invoke returns the out values as an array, and index 0 is the method's return value.
        Return CType(Me.Invoke("GetWeb", New Object() {webUrl})(0), XmlNode)
    End Function

    <SoapDocumentMethod(cNS & "GetAllSubWebCollection", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function GetAllSubWebCollection() As XmlNode
        ' Lists every web in the site collection, not only the direct children.
        Return CType(Me.Invoke("GetAllSubWebCollection", New Object() {})(0), XmlNode)
    End Function

End Class

''' <summary>
''' SOAP client of a web's _vti_bin/Lists.asmx.
''' </summary>
<WebServiceBinding(Name:="ListsSoap", Namespace:=cListsService.cNS)>
Friend Class cListsService
    Inherits SoapHttpClientProtocol

    Public Const cNS As String = "http://schemas.microsoft.com/sharepoint/soap/"

    Public Sub New(ByVal strURL As String)
        Me.Url = strURL
        Me.UseDefaultCredentials = True
    End Sub

    <SoapDocumentMethod(cNS & "GetListCollection", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function GetListCollection() As XmlNode
        ' Returns the Lists element with one List child per list.
        Return CType(Me.Invoke("GetListCollection", New Object() {})(0), XmlNode)
    End Function

    <SoapDocumentMethod(cNS & "GetList", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function GetList(ByVal listName As String) As XmlNode
        ' The answer is one List element whose children include the Fields schema.
        Return CType(Me.Invoke("GetList", New Object() {listName})(0), XmlNode)
    End Function

    <SoapDocumentMethod(cNS & "UpdateListItems", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function UpdateListItems(ByVal listName As String, ByVal updates As XmlNode) As XmlNode
        ' updates must be a Batch element holding Method elements.
        Return CType(Me.Invoke("UpdateListItems", New Object() {listName, updates})(0), XmlNode)
    End Function

    <SoapDocumentMethod(cNS & "UpdateList", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function UpdateList(ByVal listName As String, ByVal listProperties As XmlNode, ByVal newFields As XmlNode, ByVal updateFields As XmlNode, ByVal deleteFields As XmlNode, ByVal listVersion As String) As XmlNode
        ' Nothing arguments are left out of the request.
        Return CType(Me.Invoke("UpdateList", New Object() {listName, listProperties, newFields, updateFields, deleteFields, listVersion})(0), XmlNode)
    End Function

    <SoapDocumentMethod(cNS & "GetAttachmentCollection", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function GetAttachmentCollection(ByVal listName As String, ByVal listItemID As String) As XmlNode
        ' Answers an Attachments element whose children hold the attachment URLs.
        Return CType(Me.Invoke("GetAttachmentCollection", New Object() {listName, listItemID})(0), XmlNode)
    End Function

    <SoapDocumentMethod(cNS & "AddAttachment", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Function AddAttachment(ByVal listName As String, ByVal listItemID As String, ByVal fileName As String, ByVal attachment() As Byte) As String
        ' The server's answer is the new attachment's URL.
        Return CStr(Me.Invoke("AddAttachment", New Object() {listName, listItemID, fileName, attachment})(0))
    End Function

    <SoapDocumentMethod(cNS & "DeleteAttachment", RequestNamespace:=cNS, ResponseNamespace:=cNS, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
    Public Sub DeleteAttachment(ByVal listName As String, ByVal listItemID As String, ByVal url As String)
        ' The answer holds no data, so nothing is returned.
        Me.Invoke("DeleteAttachment", New Object() {listName, listItemID, url})
    End Sub

End Class
