' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' the mail store, kept in one plain XML file. The file is named by the environment variable
' OUTLOOK_STANDIN_STORE (default $HOME/.outlook-standin/store.xml) and is copied from
' OutlookStore.sample.xml beside this DLL when missing. Every Save or Delete rewrites it at once.
' <OutlookStore currentFolder="\\Mailbox\Inbox" currentUser="Name"> holds <Folder name entryID
' storeID(top level) itemType defaultFolder> elements; a folder holds folders and items
' (<MailItem entryID>, <AppointmentItem>, ...), an item holds one element per built-in property,
' <UserProperty name type>value</UserProperty> and <Attachment fileName contentID>base64</Attachment>.
Imports System.IO
Imports System.Globalization
Imports System.Reflection

Namespace Microsoft.Office.Interop.Outlook

    Friend Class OutlookStore
        Friend strPath As String
        Friend strCurrentFolder As String
        Friend strCurrentUser As String
        Friend colRoots As New List(Of MAPIFolder)

        Friend Sub New()
            strPath = Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE")
            If String.IsNullOrEmpty(strPath) Then strPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".outlook-standin", "store.xml")
            If Not File.Exists(strPath) Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strPath)))
                File.Copy(Path.Combine(Path.GetDirectoryName(GetType(OutlookStore).Assembly.Location), "OutlookStore.sample.xml"), strPath)
            End If
            Dim doc As New XmlDocument
            doc.Load(strPath)
            strCurrentFolder = doc.DocumentElement.GetAttribute("currentFolder")
            strCurrentUser = doc.DocumentElement.GetAttribute("currentUser")
            For Each el As XmlElement In doc.DocumentElement.SelectNodes("Folder")
                colRoots.Add(ReadFolder(el, Nothing, el.GetAttribute("storeID")))
            Next
        End Sub

        Private Function ReadFolder(ByVal el As XmlElement, ByVal objParent As MAPIFolder, ByVal strStoreID As String) As MAPIFolder
            Dim intDefault As Integer = 0
            If el.GetAttribute("defaultFolder") <> "" Then intDefault = [Enum].Parse(GetType(OlDefaultFolders), el.GetAttribute("defaultFolder"), True)
            Dim objFolder As New MAPIFolder(objParent, el.GetAttribute("name"), IdOrNew(el), strStoreID, [Enum].Parse(GetType(OlItemType), el.GetAttribute("itemType"), True), intDefault)
            For Each child As XmlNode In el.ChildNodes
                If TypeOf child Is XmlElement Then
                    If child.Name = "Folder" Then
                        objFolder.colFolders.Add(ReadFolder(child, objFolder, strStoreID))
                    Else
                        objFolder.colItems.Add(ReadItem(child, objFolder))
                    End If
                End If
            Next
            Return objFolder
        End Function

        Private Function ReadItem(ByVal el As XmlElement, ByVal objFolder As MAPIFolder) As OutlookItem
            Dim intKind As OlItemType
            If Not [Enum].TryParse("ol" & el.Name, intKind) Then Throw New InvalidDataException("Unknown item kind <" & el.Name & "> in " & strPath)
            Dim objItem As OutlookItem = NewItem(intKind, objFolder)
            objItem.strEntryID = IdOrNew(el)
            For Each child As XmlNode In el.ChildNodes
                If TypeOf child Is XmlElement Then
                    Select Case child.Name
                        Case "UserProperty"
                            Dim objProp As New UserProperty(child.Attributes("name").Value, [Enum].Parse(GetType(OlUserPropertyType), child.Attributes("type").Value, True))
                            objProp.objValue = FromText(child.InnerText, NetType(objProp.Type))
                            objItem.colUserProps.Add(objProp)
                        Case "Attachment"
                            Dim strFile As String = child.Attributes("fileName").Value
                            Dim strCID As String = If(child.Attributes("contentID") Is Nothing, "", child.Attributes("contentID").Value)
                            objItem.colAttachments.Add(New Attachment(objItem, strFile, strCID, Convert.FromBase64String(child.InnerText)))
                        Case Else
                            Dim p As PropertyInfo = objItem.StoredProperty(child.Name)
                            If p Is Nothing Then Throw New InvalidDataException("Unknown property <" & child.Name & "> on " & el.Name & " in " & strPath)
                            p.SetValue(objItem, FromText(child.InnerText, p.PropertyType), Nothing)
                    End Select
                End If
            Next
            Return objItem
        End Function

        Friend Sub Save()
            Dim doc As New XmlDocument
            Dim root As XmlElement = doc.AppendChild(doc.CreateElement("OutlookStore"))
            root.SetAttribute("currentFolder", strCurrentFolder)
            root.SetAttribute("currentUser", strCurrentUser)
            For Each objFolder As MAPIFolder In colRoots
                root.AppendChild(WriteFolder(doc, objFolder))
            Next
            Dim settings As New XmlWriterSettings With {.Indent = True, .NewLineHandling = NewLineHandling.Entitize}
            Using w As XmlWriter = XmlWriter.Create(strPath, settings)
                doc.Save(w)
            End Using
        End Sub

        Private Function WriteFolder(ByVal doc As XmlDocument, ByVal objFolder As MAPIFolder) As XmlElement
            Dim el As XmlElement = doc.CreateElement("Folder")
            el.SetAttribute("name", objFolder.Name)
            el.SetAttribute("entryID", objFolder.EntryID)
            If objFolder.mParent Is Nothing Then el.SetAttribute("storeID", objFolder.StoreID)
            el.SetAttribute("itemType", objFolder.DefaultItemType.ToString())
            If objFolder.intDefaultFolder <> 0 Then el.SetAttribute("defaultFolder", CType(objFolder.intDefaultFolder, OlDefaultFolders).ToString())
            For Each objSub As MAPIFolder In objFolder.colFolders
                el.AppendChild(WriteFolder(doc, objSub))
            Next
            For Each objItem As OutlookItem In objFolder.colItems
                el.AppendChild(WriteItem(doc, objItem))
            Next
            Return el
        End Function

        ' Built-in properties are written only where they differ from a new item of the kind.
        Friend Shared Function WriteItem(ByVal doc As XmlDocument, ByVal objItem As OutlookItem) As XmlElement
            Dim el As XmlElement = doc.CreateElement(objItem.GetType().Name)
            el.SetAttribute("entryID", objItem.EntryID)
            Dim objBlank As OutlookItem = Activator.CreateInstance(objItem.GetType())
            For Each strEntry As String In objItem.PropertyTable()
                Dim p As PropertyInfo = objItem.StoredProperty(strEntry.Split(":"c)(0))
                If p IsNot Nothing Then
                    Dim strText As String = ToText(p.GetValue(objItem, Nothing))
                    If strText <> ToText(p.GetValue(objBlank, Nothing)) Then el.AppendChild(doc.CreateElement(p.Name)).InnerText = strText
                End If
            Next
            For Each objProp As UserProperty In objItem.colUserProps
                Dim elProp As XmlElement = el.AppendChild(doc.CreateElement("UserProperty"))
                elProp.SetAttribute("name", objProp.Name)
                elProp.SetAttribute("type", objProp.Type.ToString())
                elProp.InnerText = ToText(objProp.Value)
            Next
            For Each objAtt As Attachment In objItem.colAttachments
                Dim elAtt As XmlElement = el.AppendChild(doc.CreateElement("Attachment"))
                elAtt.SetAttribute("fileName", objAtt.FileName)
                If objAtt.ContentID <> "" Then elAtt.SetAttribute("contentID", objAtt.ContentID)
                elAtt.InnerText = Convert.ToBase64String(objAtt.bytData)
            Next
            Return el
        End Function

        Private Shared Function IdOrNew(ByVal el As XmlElement) As String
            If el.GetAttribute("entryID") <> "" Then Return el.GetAttribute("entryID")
            Return NewID()
        End Function

        Friend Shared Function NewID() As String
            Return "00000000" & Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function

        ' An unsaved item of the kind; Save puts it in objFolder, or the kind's default folder when Nothing.
        Friend Function NewItem(ByVal intKind As OlItemType, ByVal objFolder As MAPIFolder) As OutlookItem
            Dim objItem As OutlookItem
            Select Case intKind
                Case OlItemType.olMailItem : objItem = New MailItem
                Case OlItemType.olPostItem : objItem = New PostItem
                Case OlItemType.olAppointmentItem : objItem = New AppointmentItem
                Case OlItemType.olTaskItem : objItem = New TaskItem
                Case OlItemType.olContactItem : objItem = New ContactItem
                Case OlItemType.olJournalItem : objItem = New JournalItem
                ' Any other kind throws ArgumentException in this stub, including note and
                ' distribution-list items, which Outlook's CreateItem does create.
                Case Else : Throw New ArgumentException("The stand-in holds no items of kind " & intKind.ToString() & ".")
            End Select
            objItem.mStore = Me
            objItem.mFolder = objFolder
            Return objItem
        End Function

        Friend Function AllFolders() As List(Of MAPIFolder)
            Dim colAll As New List(Of MAPIFolder)
            For Each objFolder As MAPIFolder In colRoots
                AddTree(objFolder, colAll)
            Next
            Return colAll
        End Function

        Private Shared Sub AddTree(ByVal objFolder As MAPIFolder, ByVal colAll As List(Of MAPIFolder))
            colAll.Add(objFolder)
            For Each objSub As MAPIFolder In objFolder.colFolders
                AddTree(objSub, colAll)
            Next
        End Sub

        Friend Function DefaultFolder(ByVal intType As OlDefaultFolders) As MAPIFolder
            For Each objFolder As MAPIFolder In AllFolders()
                If objFolder.intDefaultFolder = intType Then Return objFolder
            Next
            Throw New System.Runtime.InteropServices.COMException("The store holds no default folder " & intType.ToString() & ".")
        End Function

        Friend Shared Function NotFound() As Exception
            Return New System.Runtime.InteropServices.COMException("The operation failed. An object could not be found.", &H8004010F)
        End Function

        ' A user property type's value type.
        Friend Shared Function NetType(ByVal intType As OlUserPropertyType) As Type
            Select Case intType
                Case OlUserPropertyType.olNumber, OlUserPropertyType.olPercent, OlUserPropertyType.olCurrency : Return GetType(Double)
                Case OlUserPropertyType.olInteger, OlUserPropertyType.olDuration : Return GetType(Integer)
                Case OlUserPropertyType.olDateTime : Return GetType(Date)
                Case OlUserPropertyType.olYesNo : Return GetType(Boolean)
                Case Else : Return GetType(String)
            End Select
        End Function

        ' A value set by the program, converted the VB way.
        Friend Shared Function ConvertTo(ByVal varValue As Object, ByVal t As Type) As Object
            If varValue Is Nothing OrElse TypeOf varValue Is DBNull Then
                If t Is GetType(String) Then Return ""
                Return Activator.CreateInstance(t)
            End If
            Select Case Type.GetTypeCode(t)
                Case TypeCode.String : Return CStr(varValue)
                Case TypeCode.DateTime : Return CDate(varValue)
                Case TypeCode.Boolean : Return CBool(varValue)
                Case TypeCode.Int32 : Return CInt(varValue)
                Case TypeCode.Double : Return CDbl(varValue)
            End Select
            Return Convert.ChangeType(varValue, t)
        End Function

        ' Text in the store file, culture-independent.
        Friend Shared Function ToText(ByVal varValue As Object) As String
            If varValue Is Nothing Then Return ""
            If TypeOf varValue Is Date Then Return CDate(varValue).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
            Return Convert.ToString(varValue, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function FromText(ByVal strText As String, ByVal t As Type) As Object
            If t Is GetType(String) Then Return strText
            If t.IsEnum Then Return [Enum].Parse(t, strText, True)
            If t Is GetType(Date) Then Return Date.Parse(strText, CultureInfo.InvariantCulture)
            Return Convert.ChangeType(strText, t, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
