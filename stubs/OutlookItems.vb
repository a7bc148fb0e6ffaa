' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' the item kinds (MailItem with _MailItem, PostItem, AppointmentItem, TaskItem, ContactItem,
' JournalItem) and what they share.
Imports System.Reflection

Namespace Microsoft.Office.Interop.Outlook

    Public MustInherit Class OutlookItem
        Friend mStore As OutlookStore
        Friend mFolder As MAPIFolder
        Friend strEntryID As String = ""
        Friend ReadOnly colUserProps As New List(Of UserProperty)
        Friend ReadOnly colAttachments As New List(Of Attachment)
        Private ReadOnly strProps As String
        Private ReadOnly intSaveFolder As OlDefaultFolders
        Private frmInspector As Form

        ' strKindProps: the kind's own built-in properties as "Name:OlUserPropertyType", space-separated.
        Protected Sub New(ByVal strMessageClass As String, ByVal intDefaultFolder As OlDefaultFolders, ByVal strKindProps As String)
            MessageClass = strMessageClass
            intSaveFolder = intDefaultFolder
            strProps = "EntryID:0 MessageClass:1 Subject:1 Body:1 Categories:1 CreationTime:5 LastModificationTime:5 Importance:3 Sensitivity:3 Attachments:0 UserProperties:0 " & strKindProps
        End Sub

        Public ReadOnly Property EntryID As String
            Get
                Return strEntryID
            End Get
        End Property

        Public Property MessageClass As String
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property Categories As String = ""
        ' Both are set by Save.
        Public Property CreationTime As Date
        ''' <summary>
        ''' Outlook makes this and CreationTime read-only; here both can be set.
        ''' </summary>
        Public Property LastModificationTime As Date
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property Sensitivity As OlSensitivity = OlSensitivity.olNormal

        Public ReadOnly Property Attachments As Attachments
            Get
                Return New Attachments(Me)
            End Get
        End Property

        Public ReadOnly Property UserProperties As UserProperties
            Get
                Return New UserProperties(Me)
            End Get
        End Property

        ' Each built-in property of the kind, then the user properties.
        Public ReadOnly Property ItemProperties As ItemProperties
            Get
                Dim colList As New List(Of ItemProperty)
                For Each strEntry As String In PropertyTable()
                    colList.Add(New ItemProperty(Me, strEntry.Split(":"c)(0), CInt(strEntry.Split(":"c)(1)), Nothing))
                Next
                For Each objProp As UserProperty In colUserProps
                    colList.Add(New ItemProperty(Me, objProp.Name, objProp.Type, objProp))
                Next
                Return New ItemProperties(colList)
            End Get
        End Property

        Friend Function PropertyTable() As String()
            Return strProps.Split(" "c)
        End Function

        ' The built-in property of that name (any case) that the store file keeps; Nothing otherwise.
        Friend Function StoredProperty(ByVal strName As String) As PropertyInfo
            For Each strEntry As String In PropertyTable()
                Dim strProp As String = strEntry.Split(":"c)(0)
                If String.Equals(strProp, strName, StringComparison.OrdinalIgnoreCase) AndAlso strProp <> "EntryID" AndAlso strProp <> "Attachments" AndAlso strProp <> "UserProperties" Then Return Me.GetType().GetProperty(strProp)
            Next
            Return Nothing
        End Function

        ' Puts a new item in its folder (the kind's default folder when none) and writes the store.
        Public Sub Save()
            LastModificationTime = Now
            If CreationTime = Date.MinValue Then CreationTime = LastModificationTime
            If mFolder Is Nothing Then mFolder = mStore.DefaultFolder(intSaveFolder)
            If Not mFolder.colItems.Contains(Me) Then
                If strEntryID = "" Then strEntryID = OutlookStore.NewID()
                mFolder.colItems.Add(Me)
            End If
            mStore.Save()
        End Sub

        ' Removes a saved item from its folder and writes the store; an unsaved item is left alone.
        Public Sub Delete()
            ' Here the item simply leaves the store; Outlook's Delete moves it to the Deleted
            ' Items folder instead.
            If mFolder IsNot Nothing AndAlso mFolder.colItems.Remove(Me) Then
                mFolder = Nothing
                mStore.Save()
            End If
        End Sub

        ' olMSG: the item as the store file holds it.
        Public Sub SaveAs(ByVal Path As String, Optional ByVal Type As OlSaveAsType = OlSaveAsType.olMSG)
            ' The Type argument is ignored and the file is the store's XML, where Outlook writes a
            ' file in the requested format, such as a .msg for olMSG.
            Dim doc As New XmlDocument
            doc.AppendChild(OutlookStore.WriteItem(doc, Me))
            doc.Save(Path)
        End Sub

        ' Shows the subject and body in a plain window.
        Public Sub Display()
            frmInspector = New Form With {.Text = Subject, .ClientSize = New Size(600, 400)}
            frmInspector.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = Body})
            frmInspector.Show()
        End Sub

        Public Sub Close(ByVal SaveMode As OlInspectorClose)
            ' SaveMode is ignored and nothing is saved; in Outlook, olSave would save the item and
            ' olPromptForSave would ask first.
            If frmInspector IsNot Nothing Then frmInspector.Close()
            frmInspector = Nothing
        End Sub
    End Class

    ' The item kinds with an HTML body (mail and post). Like Outlook, an item without an HTML
    ' body gives its plain body as HTML.
    Public MustInherit Class HtmlBodyItem
        Inherits OutlookItem

        Private strHTMLBody As String = ""

        Protected Sub New(ByVal strMessageClass As String, ByVal intDefaultFolder As OlDefaultFolders, ByVal strKindProps As String)
            MyBase.New(strMessageClass, intDefaultFolder, strKindProps)
        End Sub

        Public Property HTMLBody As String
            Get
                If strHTMLBody <> "" Or Body = "" Then Return strHTMLBody
                Return "<html><body>" & System.Net.WebUtility.HtmlEncode(Body).Replace(vbCrLf, "<br>") & "</body></html>"
            End Get
            Set(ByVal value As String)
                ' Body is left unchanged here; in Outlook, setting HTMLBody also rewrites Body as
                ' the matching plain text.
                strHTMLBody = value
            End Set
        End Property
    End Class

    Public Interface _MailItem
        Sub Close(ByVal SaveMode As OlInspectorClose)
    End Interface

    Public Class MailItem
        Inherits HtmlBodyItem
        Implements _MailItem

        Public Sub New()
            MyBase.New("IPM.Note", OlDefaultFolders.olFolderDrafts, "HTMLBody:1 To:1 CC:1 BCC:1 SenderName:1 SenderEmailAddress:1 ReceivedTime:5 SentOn:5 FlagStatus:3 FlagRequest:1 UnRead:6")
        End Sub

        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BCC As String = ""
        ''' <summary>
        ''' Outlook makes SenderName, SenderEmailAddress, ReceivedTime and SentOn read-only; this
        ''' stub lets them be set.
        ''' </summary>
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property ReceivedTime As Date
        Public Property SentOn As Date
        Public Property FlagStatus As OlFlagStatus
        Public Property FlagRequest As String = ""
        Public Property UnRead As Boolean

        Private Sub CloseMail(ByVal SaveMode As OlInspectorClose) Implements _MailItem.Close
            Close(SaveMode)
        End Sub
    End Class

    Public Class PostItem
        Inherits HtmlBodyItem

        Public Sub New()
            MyBase.New("IPM.Post", OlDefaultFolders.olFolderDrafts, "HTMLBody:1 SenderName:1 ReceivedTime:5 FlagStatus:3 FlagRequest:1")
        End Sub

        Public Property SenderName As String = ""
        Public Property ReceivedTime As Date
        Public Property FlagStatus As OlFlagStatus
        Public Property FlagRequest As String = ""
    End Class

    Public Class AppointmentItem
        Inherits OutlookItem

        Public Sub New()
            MyBase.New("IPM.Appointment", OlDefaultFolders.olFolderCalendar, "Location:1 Start:5 End:5 AllDayEvent:6 Duration:3 BusyStatus:3 Organizer:1 RequiredAttendees:1 OptionalAttendees:1")
        End Sub

        Public Property Location As String = ""
        Public Property Start As Date
        Public Property [End] As Date
        Public Property AllDayEvent As Boolean
        ''' <summary>
        ''' Kept apart from Start and End here; in Outlook, Duration is in minutes and changing it
        ''' moves End.
        ''' </summary>
        Public Property Duration As Integer
        Public Property BusyStatus As OlBusyStatus = OlBusyStatus.olBusy
        Public Property Organizer As String = ""
        Public Property RequiredAttendees As String = ""
        Public Property OptionalAttendees As String = ""
    End Class

    Public Class TaskItem
        Inherits OutlookItem

        Public Sub New()
            MyBase.New("IPM.Task", OlDefaultFolders.olFolderTasks, "StartDate:5 DueDate:5 DateCompleted:5 Status:3 PercentComplete:3 Owner:1 Complete:6")
        End Sub

        Public Property StartDate As Date
        Public Property DueDate As Date
        Public Property DateCompleted As Date
        Public Property Status As OlTaskStatus
        Public Property PercentComplete As Integer
        Public Property Owner As String = ""
        ''' <summary>
        ''' Independent of Status and PercentComplete here; in Outlook, setting Complete to True
        ''' also marks the task complete at 100 percent.
        ''' </summary>
        Public Property Complete As Boolean
    End Class

    Public Class ContactItem
        Inherits OutlookItem

        Public Sub New()
            MyBase.New("IPM.Contact", OlDefaultFolders.olFolderContacts, "FullName:1 FirstName:1 LastName:1 CompanyName:1 JobTitle:1 Email1Address:1 BusinessTelephoneNumber:1 MobileTelephoneNumber:1 BusinessAddress:1 Birthday:0 Anniversary:0")
        End Sub

        Public Property FullName As String = ""
        Public Property FirstName As String = ""
        Public Property LastName As String = ""
        Public Property CompanyName As String = ""
        Public Property JobTitle As String = ""
        Public Property Email1Address As String = ""
        Public Property BusinessTelephoneNumber As String = ""
        Public Property MobileTelephoneNumber As String = ""
        Public Property BusinessAddress As String = ""
        Public Property Birthday As Date
        Public Property Anniversary As Date
    End Class

    Public Class JournalItem
        Inherits OutlookItem

        Public Sub New()
            MyBase.New("IPM.Activity", OlDefaultFolders.olFolderJournal, "Type:1 Start:5 End:5 Duration:3 ContactNames:1 CompanyName:1")
        End Sub

        Public Property [Type] As String = ""
        Public Property Start As Date
        Public Property [End] As Date
        Public Property Duration As Integer
        Public Property ContactNames As String = ""
        Public Property CompanyName As String = ""
    End Class

End Namespace
