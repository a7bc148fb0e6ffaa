Imports Outlook = Microsoft.Office.Interop.Outlook
''' <summary>
''' The mapping grid's column numbers, the built-in Outlook fields the grid offers and the
''' conversions between Outlook field types, the grid's data type text and SharePoint types.
''' </summary>
Public Module mOutlookSupportedFields

    ' Columns of the mapping grid.
    Public Const cdListFieldName = 1
    Public Const cdCaseDataType = 2
    Public Const cdCustomeField = 3
    Public Const cdCaseFieldName = 4

    ' Field types that Outlook does not have: a built-in property whose number stands for a text
    ' (see GetChoiceList) and the item body.
    Public Const olChoice = 2000000
    Public Const olBody = 1000000

    ''' <summary>
    ''' Built-in Outlook fields offered in the mapping grid, keyed by lower-case name; the value is
    ''' the name as Outlook spells it.
    ''' </summary>
    Public dicSupportFields As Dictionary(Of String, String)

    Public Sub LoadSupportFields()
        Dim strName As Object
1:      On Error GoTo L0
2:      dicSupportFields = New Dictionary(Of String, String)
        ' Body and HTMLBody are added by the mapping form itself; Birthday and Anniversary are
        ' internal properties that IsDateFieldOutlookInternal turns into dates.
3:      For Each strName In New String() { _
            "Subject", "Categories", "CreationTime", "LastModificationTime", "Importance", "Sensitivity", _
            "To", "CC", "BCC", "SenderName", "SenderEmailAddress", "ReceivedTime", "SentOn", "FlagStatus", "FlagRequest", "UnRead", _
            "Location", "Start", "End", "AllDayEvent", "Duration", "BusyStatus", "Organizer", "RequiredAttendees", "OptionalAttendees", _
            "StartDate", "DueDate", "DateCompleted", "Status", "PercentComplete", "Owner", "Complete", _
            "FullName", "FirstName", "LastName", "CompanyName", "JobTitle", "Email1Address", "BusinessTelephoneNumber", _
            "MobileTelephoneNumber", "BusinessAddress", "Birthday", "Anniversary", _
            "Type", "ContactNames"}
4:          dicSupportFields(LCase(strName)) = strName
5:      Next
6:      Exit Sub
L0:
7:      Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mOutlookSupportedFields.LoadSupportFields")
    End Sub

    ''' <summary>
    ''' Contact dates that Outlook reports as internal properties.
    ''' </summary>
    Public Function IsDateFieldOutlookInternal(ByVal strFieldName As String) As Boolean
        Select Case LCase(strFieldName)
            Case "birthday", "anniversary"
                IsDateFieldOutlookInternal = True
            Case Else
                IsDateFieldOutlookInternal = False
        End Select
    End Function

    ''' <summary>
    ''' The texts of a choice field; the index is the Outlook enum value. An empty array when the
    ''' field is not a known choice field.
    ''' </summary>
    Public Function GetChoiceList(ByVal strOutlookField As String) As Object
        Select Case LCase(strOutlookField)
            Case "importance"
                GetChoiceList = New String() {"Low", "Normal", "High"}
            Case "sensitivity"
                GetChoiceList = New String() {"Normal", "Personal", "Private", "Confidential"}
            Case "flagstatus"
                GetChoiceList = New String() {"Not Flagged", "Completed", "Flagged"}
            Case "busystatus"
                GetChoiceList = New String() {"Free", "Tentative", "Busy", "Out of Office"}
            Case "status"
                GetChoiceList = New String() {"Not Started", "In Progress", "Completed", "Waiting on someone else", "Deferred"}
            Case Else
                GetChoiceList = New String() {}
        End Select
    End Function

    ''' <summary>
    ''' The grid's data type text for a cOutlookField.FieldType.
    ''' </summary>
    Public Function GetDataTypeText(ByVal lngFieldType As Long) As String
        Select Case lngFieldType
            Case olChoice
                GetDataTypeText = "Choice"
            Case olBody
                GetDataTypeText = "Note"
            Case Outlook.OlUserPropertyType.olDateTime
                GetDataTypeText = "DateTime"
            Case Outlook.OlUserPropertyType.olYesNo
                GetDataTypeText = "Boolean"
            Case Outlook.OlUserPropertyType.olNumber, Outlook.OlUserPropertyType.olInteger, Outlook.OlUserPropertyType.olCurrency, _
                 Outlook.OlUserPropertyType.olPercent, Outlook.OlUserPropertyType.olDuration
                GetDataTypeText = "Number"
            Case Else
                GetDataTypeText = "Text"
        End Select
    End Function

    ''' <summary>
    ''' The SharePoint field type made for a new list field from a grid row's data type text.
    ''' </summary>
    Public Function GetEquivalentSharePointDataType(ByVal strDataType As String) As String
        Select Case strDataType
            Case "Note", "DateTime", "Number", "Boolean", "Choice"
                GetEquivalentSharePointDataType = strDataType
            Case Else
                GetEquivalentSharePointDataType = "Text"
        End Select
    End Function

End Module
