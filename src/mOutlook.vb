Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The program's link to the Outlook host: the application and MAPI namespace, folders, item
''' fields and the Redemption safe objects.
''' </summary>
Public Module mOutlook

    Public oua As Outlook.Application
    Public ounCurrNameSpace As Outlook.NameSpace
    ''' <summary>
    ''' The mailbox owner's name, set by Main before items are published.
    ''' </summary>
    Public strUserName As String

    ''' <summary>
    ''' Starts Outlook once per run; later calls keep the same application.
    ''' </summary>
    Public Sub subGetOutlook(ByVal olFolderType As Outlook.OlDefaultFolders)
        On Error GoTo Err_subGetOutlook
10:     If oua Is Nothing Then
20:         oua = CreateObject("Outlook.Application")
        End If
        Exit Sub
Err_subGetOutlook:
30:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.subGetOutlook")
    End Sub

    Public Sub subGetRootCurrent(ByVal olFolderType As Outlook.OlDefaultFolders)
        On Error GoTo Err_subGetRootCurrent
10:     subGetOutlook(olFolderType)
20:     If Not oua Is Nothing Then
30:         ounCurrNameSpace = oua.GetNamespace("MAPI")
        End If
        Exit Sub
Err_subGetRootCurrent:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.subGetRootCurrent")
    End Sub

    ''' <summary>
    ''' The error handler calls this, so it never raises and never starts Outlook: "" until Outlook
    ''' has been started.
    ''' </summary>
    Public Function OutlookVersion() As String
        On Error Resume Next
        OutlookVersion = ""
        If Not oua Is Nothing Then OutlookVersion = oua.Version
        Err.Clear()
    End Function

    ''' <summary>
    ''' The kind of the folder Outlook shows. A folder of another kind, such as notes, gives -1,
    ''' which matches none of the five modes.
    ''' </summary>
    Public Function GetOutlookFolderType() As enDefaultFolderMode
        On Error GoTo Err_GetOutlookFolderType
        GetOutlookFolderType = -1
10:     If oua Is Nothing Then subGetOutlook(Outlook.OlDefaultFolders.olFolderInbox)
20:     Select Case oua.ActiveExplorer.CurrentFolder.DefaultItemType
            Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
30:             GetOutlookFolderType = enDefaultFolderMode.MailFolder
            Case Outlook.OlItemType.olAppointmentItem
40:             GetOutlookFolderType = enDefaultFolderMode.AppointmentFolder
            Case Outlook.OlItemType.olTaskItem
50:             GetOutlookFolderType = enDefaultFolderMode.TaskFolder
            Case Outlook.OlItemType.olJournalItem
60:             GetOutlookFolderType = enDefaultFolderMode.JournalFolder
            Case Outlook.OlItemType.olContactItem
70:             GetOutlookFolderType = enDefaultFolderMode.ContactFolder
        End Select
        Exit Function
Err_GetOutlookFolderType:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.GetOutlookFolderType")
    End Function

    ''' <summary>
    ''' Shows Outlook's folder picker and brings frmOwner back to the front. Nothing on cancel.
    ''' </summary>
    Public Function funcPickOutlookFolder(ByVal frmOwner As Form) As Outlook.MAPIFolder
        On Error GoTo Err_funcPickOutlookFolder
10:     If ounCurrNameSpace Is Nothing Then subGetRootCurrent(Outlook.OlDefaultFolders.olFolderInbox)
20:     funcPickOutlookFolder = ounCurrNameSpace.PickFolder()
30:     If Not frmOwner Is Nothing Then frmOwner.Activate()
        Exit Function
Err_funcPickOutlookFolder:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.funcPickOutlookFolder")
    End Function

    ''' <summary>
    ''' The same text as the folder's FolderPath, which fAutomation compares with the monitored
    ''' list.
    ''' </summary>
    Public Function funcGetFullFolderPath(ByVal oufFolder As Outlook.MAPIFolder, ByVal ounNameSpace As Outlook.NameSpace) As String
        On Error GoTo Err_funcGetFullFolderPath
        funcGetFullFolderPath = ""
10:     funcGetFullFolderPath = oufFolder.FolderPath
        Exit Function
Err_funcGetFullFolderPath:
20:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.funcGetFullFolderPath")
    End Function

    ''' <summary>
    ''' Walks a path such as "\\Mailbox - Test User\Inbox\Sub" from the mailbox down, comparing
    ''' names without case. Nothing when a part is missing; blnShowError then tells the user.
    ''' </summary>
    Public Function funcFolderFromPath(ByVal strFolderPath As String, ByVal blnShowError As Boolean) As Outlook.MAPIFolder
        Dim oufFolder As Outlook.MAPIFolder = Nothing
        Dim oufSub As Outlook.MAPIFolder
        Dim colFolders As Outlook.Folders
        Dim strPart As String
        On Error GoTo Err_funcFolderFromPath
10:     If ounCurrNameSpace Is Nothing Then subGetRootCurrent(Outlook.OlDefaultFolders.olFolderInbox)
20:     colFolders = ounCurrNameSpace.Folders
30:     For Each strPart In Split(strFolderPath.TrimStart("\"c), "\")
40:         oufFolder = Nothing
50:         For Each oufSub In colFolders
60:             If LCase(oufSub.Name) = LCase(strPart) Then
70:                 oufFolder = oufSub
                    Exit For
                End If
            Next
80:         If oufFolder Is Nothing Then Exit For
90:         colFolders = oufFolder.Folders
        Next
100:    If oufFolder Is Nothing And blnShowError Then
110:        MsgBox("The Outlook folder '" & strFolderPath & "' was not found.", MsgBoxStyle.Exclamation, "Publisher Process")
        End If
120:    funcFolderFromPath = oufFolder
        Exit Function
Err_funcFolderFromPath:
130:    If blnShowError Then subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.funcFolderFromPath")
    End Function

    ''' <summary>
    ''' A user property, or else a built-in property, of that name in any case, converted to
    ''' vtType. A missing or empty field gives "" for String and Nothing for other types.
    ''' </summary>
    Public Function GetFieldValueFromItem(ByVal objItem As Object, ByVal strFieldName As String, ByVal vtType As VariantType) As Object
        Dim objProperty As Object
        Dim varValue As Object = Nothing
        On Error GoTo Err_GetFieldValueFromItem
10:     objProperty = objItem.UserProperties.Find(strFieldName)
20:     If objProperty Is Nothing Then objProperty = objItem.ItemProperties.Item(strFieldName)
30:     If Not objProperty Is Nothing Then varValue = objProperty.Value

40:     If varValue Is Nothing OrElse CStr(varValue) = "" Then
50:         If vtType = VariantType.String Then varValue = "" Else varValue = Nothing
        Else
60:         Select Case vtType
                Case VariantType.String : varValue = CStr(varValue)
                Case VariantType.Date : varValue = CDate(varValue)
                Case VariantType.Boolean : varValue = CBool(varValue)
                Case VariantType.Integer : varValue = CInt(varValue)
                Case VariantType.Long : varValue = CLng(varValue)
                Case VariantType.Short : varValue = CShort(varValue)
                Case VariantType.Double : varValue = CDbl(varValue)
                Case VariantType.Single : varValue = CSng(varValue)
                Case VariantType.Decimal, VariantType.Currency : varValue = CDec(varValue)
            End Select
        End If
70:     GetFieldValueFromItem = varValue
        Exit Function
Err_GetFieldValueFromItem:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.GetFieldValueFromItem")
    End Function

    ''' <summary>
    ''' Sets a user property, adding it with the type that matches vtType when blnCreate is set.
    ''' The item is not saved here; the caller saves it.
    ''' </summary>
    Public Sub subSetUserDefinedFieldValue(ByVal objItem As Object, ByVal strFieldName As String, ByVal varValue As Object, ByVal vtType As VariantType, ByVal blnCreate As Boolean, ByVal blnAddToFolderFields As Boolean)
        Dim objProperty As Object
        Dim olType As Outlook.OlUserPropertyType
        On Error GoTo Err_subSetUserDefinedFieldValue
10:     objProperty = objItem.UserProperties.Find(strFieldName)
20:     If objProperty Is Nothing And blnCreate Then
30:         Select Case vtType
                Case VariantType.Date : olType = Outlook.OlUserPropertyType.olDateTime
                Case VariantType.Boolean : olType = Outlook.OlUserPropertyType.olYesNo
                Case VariantType.Integer, VariantType.Long, VariantType.Short, VariantType.Byte : olType = Outlook.OlUserPropertyType.olInteger
                Case VariantType.Double, VariantType.Single : olType = Outlook.OlUserPropertyType.olNumber
                Case VariantType.Decimal, VariantType.Currency : olType = Outlook.OlUserPropertyType.olCurrency
                Case Else : olType = Outlook.OlUserPropertyType.olText
            End Select
40:         objProperty = objItem.UserProperties.Add(strFieldName, olType, blnAddToFolderFields)
        End If
50:     If Not objProperty Is Nothing Then objProperty.Value = varValue
        Exit Sub
Err_subSetUserDefinedFieldValue:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.subSetUserDefinedFieldValue")
    End Sub

    ''' <summary>
    ''' True when a Redemption safe item can be made.
    ''' </summary>
    Public Function funcStartRedemption() As Boolean
        Dim objSafe As Object
        On Error GoTo Err_funcStartRedemption
10:     objSafe = CreateObject("Redemption.SafeMailItem")
20:     funcStartRedemption = Not objSafe Is Nothing
        Exit Function
Err_funcStartRedemption:
        funcStartRedemption = False
    End Function

    ''' <summary>
    ''' A Redemption safe item over objItem; Nothing on failure.
    ''' </summary>
    Public Function GetSafeObject(ByVal objItem As Object) As Object
        Dim objSafe As Object
        On Error GoTo Err_GetSafeObject
10:     objSafe = CreateObject("Redemption.SafeMailItem")
20:     objSafe.Item = objItem
30:     GetSafeObject = objSafe
        Exit Function
Err_GetSafeObject:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.GetSafeObject")
        GetSafeObject = Nothing
    End Function

    ''' <summary>
    ''' The plain-text body when blnPlainText is set, else the HTML body, read through the safe
    ''' item. "" when it cannot be read.
    ''' </summary>
    Public Function GetSafeBodyFromOutlookItem(ByVal objItem As Object, ByVal blnPlainText As Boolean) As String
        Dim objSafe As Object
        On Error GoTo Err_GetSafeBodyFromOutlookItem
        GetSafeBodyFromOutlookItem = ""
10:     objSafe = GetSafeObject(objItem)
20:     If Not objSafe Is Nothing Then
30:         If blnPlainText Then
40:             GetSafeBodyFromOutlookItem = objSafe.Body
            Else
50:             GetSafeBodyFromOutlookItem = objSafe.HTMLBody
            End If
        End If
        Exit Function
Err_GetSafeBodyFromOutlookItem:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.GetSafeBodyFromOutlookItem")
    End Function

    Public Function funcMailboxName() As String
        On Error GoTo Err_funcMailboxName
        funcMailboxName = ""
10:     If ounCurrNameSpace Is Nothing Then subGetRootCurrent(Outlook.OlDefaultFolders.olFolderInbox)
20:     funcMailboxName = ounCurrNameSpace.CurrentUser.Name
        Exit Function
Err_funcMailboxName:
30:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Outlook.funcMailboxName")
    End Function

End Module
