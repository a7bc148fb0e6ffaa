' Builds a grid that pairs the fields of an Outlook item type with the fields of a chosen
' SharePoint list, then saves that pairing as a folder setting. LoadForm sets up the grid columns
' and picks the default Outlook folder for DefaultFolderMode. LoadFields then fills the Outlook
' column from a temporary item's properties, and LoadSPList reads the list's fields into
' objListFields. ApplyMappings then gives every row its combo list and restores saved mappings.
' Picking or clearing a list resets the tCaseList* values and reloads the grid. Save gathers rows
' into objMappings, rejects conflicts, writes the setting, pushes choice values and schema changes
' through the shared objSharePoint connection, and closes the form.
Imports Microsoft.Office.Interop

Public Class fCommonMappings

    ''' <summary>
    ''' Writable, visible fields of the current list, keyed by internal Name. LoadSPList fills it.
    ''' ApplyMappings, Save, AddUpdateChoiceItems and DuplicateFields use it to turn grid captions
    ''' into internal names. It stays Nothing until a list has loaded, and ApplyMappings exits early
    ''' in that case.
    ''' </summary>
    Private objListFields As cSharePointFields
    ''' <summary>
    ''' Rebuilt from the grid on each Save and then assigned to FolderSetting.Mappings. Exit sets it
    ''' to Nothing and Clear sets it to an empty set, so a caller reading it after the form hides
    ''' can tell whether mappings were saved.
    ''' </summary>
    Public objMappings As cMappings
    ''' <summary>
    ''' Must be set before LoadForm, which reads its list and type values directly.
    ''' LoadCommonMappingDialog creates one when it is Nothing; SelectSiteList does not.
    ''' </summary>
    Public FolderSetting As cFolderSetting
    ''' <summary>
    ''' tCaseListSiteURL, tCaseListName and tCaseListGUID name the list this form works on.
    ''' LoadForm, SelectSiteList and LoadCommonMappingDialog set them, and cmdClearApp blanks them.
    ''' The SharePoint helper functions use them whenever they have to open a new connection.
    ''' </summary>
    Public tCaseListSiteURL As String
    Public tCaseListName As String
    Public tCaseListGUID As String

    ''' <summary>
    ''' Set by LoadForm from GetDefaultOutlookFolder. LoadFields does nothing while it is Nothing.
    ''' </summary>
    Private objFolder As Outlook.MAPIFolder

    ''' <summary>
    ''' Blanks the SharePoint Field cell on every data row, so a previous list's selections do not
    ''' survive into the next LoadSPList. Rows whose mapping is not restored then stay empty.
    ''' </summary>
    Private Sub ResetGrids()

        On Error GoTo LocalErr

        Dim lngCount As Integer

        ' DataRowCnt counts rows holding data; with an empty grid the loop body never runs.
        For lngCount = 1 To FPS.DataRowCnt
            With FPS
                .SetText(mOutlookSupportedFields.cdCaseFieldName, lngCount, "")
            End With
        Next

        Exit Sub
LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ResetGrids")

    End Sub

    ''' <summary>
    ''' Connects to the list, keeps only the fields a user can map, then hands off to ApplyMappings.
    ''' It returns False when the connection fails or the list reports no fields. With blnReload
    ''' True, only the combo lists are refreshed and the current row selections are kept.
    ''' </summary>
    Private Function LoadSPList(ByVal strURL As String, _
                                ByVal strListName As String, _
                                ByVal strListGUID As String, _
                                Optional ByVal blnReload As Boolean = False) As Boolean

        Dim colList As New Dictionary(Of String, System.Xml.XmlNode)

        Dim strListID As String
        Dim objField As cSharePointField
        Dim objXmlNode As System.Xml.XmlNode
        Dim objNode As Object

        ' This replaces the shared objSharePoint. The helper functions below only build their own
        ' connection when it is Nothing, so they reuse the connection made here.
        objSharePoint = New cSharePointConnection
        With objSharePoint
            .ServerPath = strURL
            .ListName = strListName
            .ListGUID = strListGUID
        End With

        ' The GUID is preferred as the list identifier; the list name is used only when no GUID is
        ' stored.
        If strListGUID <> "" Then
            strListID = strListGUID
        Else
            strListID = strListName
        End If
        'Connect
        ' The connect failure is returned before the error handler is armed; only errors from
        ' GetListFields onward go to subGlobalErrorHandler.
        If objSharePoint.ConnectLists(False) = False Then
            LoadSPList = False
            Exit Function
        End If

        On Error GoTo LocalErr

        colList = objSharePoint.GetListFields(strListID, True)

        ' When no fields come back, the function returns False and ApplyMappings is not called.
        If colList.Count > 0 Then

            LoadSPList = True
            ' A fresh collection is made on every successful load, so fields from a previously
            ' loaded list do not mix in.
            objListFields = New cSharePointFields

            For Each objXmlNode In colList.Values

                objField = New cSharePointField
                objField.FromXML(objXmlNode)

                With objField
                    ' A field is kept only when it is not hidden, not read-only, and has a
                    ' caption. It must also not be ContentType, not captioned Version, and not of
                    ' type Computed or Calculated. For example, a Text field "Title" is kept,
                    ' while a Calculated field is dropped.
                    If (.Hidden = False And .bReadOnly = False) Then
                        If .Caption <> "" Then
                            If (.Name <> "ContentType" And .Caption <> "Version" And .FieldType <> "Computed" And .FieldType <> "Calculated") Then
                                ' When internal names repeat, the first occurrence is kept; a
                                ' later duplicate would otherwise make Add throw.
                                If Not objListFields.dicList.ContainsKey(.Name) Then
                                    objListFields.dicList.Add(.Name, objField)
                                End If
                            End If
                        End If
                    End If
                End With

            Next
            ' Runs only after objListFields is complete, because each row's drop-down is built
            ' from it.
            ApplyMappings(blnReload)

        Else
            LoadSPList = False
        End If

        colList.Clear()
        colList = Nothing
        objNode = Nothing
        objField = Nothing

        Exit Function

' On error the function returns whatever was assigned before the failure. That is False if the
' error came before the field count check, and True once fields were found.
LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "LoadSPList")

    End Function

    ''' <summary>
    ''' Apply the first time Mappings to the grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ApplyMappings(Optional ByVal blnReload As Boolean = False)

        On Error GoTo LocalErr

        If objListFields Is Nothing Then Exit Sub

        Dim lngRow As Long
        Dim vtTextCaption As Object
        Dim vtTextValue As Object


        If objListFields.dicList.Count > 0 Then

            For lngRow = 1 To FPS.DataRowCnt
                With FPS
                    ' TypeComboBoxList applies to the current cell, so Col and Row are pointed at
                    ' this row's SharePoint Field cell first.
                    .Col = mOutlookSupportedFields.cdCaseFieldName
                    .Row = lngRow
                    vtTextCaption = Nothing
                    vtTextValue = Nothing
                    FPS.GetText(mOutlookSupportedFields.cdListFieldName, lngRow, vtTextValue)
                    ' Rows get a combo list only when GetText reports success for the data type
                    ' cell; other rows keep whatever list they had.
                    If FPS.GetText(mOutlookSupportedFields.cdCaseDataType, lngRow, vtTextCaption) = True Then
                        .TypeComboBoxList = objListFields.ToDropDownList(vtTextCaption, vtTextValue)
                    End If
                End With
            Next

            ' After a new field is added, LoadSPList runs with blnReload True, and this branch is
            ' skipped. Otherwise the saved mappings would overwrite the selections made in this
            ' session.
            If blnReload = False Then

                FPS.BackColorStyle = FPUSpreadADO.BackColorStyleConstants.BackColorStyleOverVertGridOnly

                ' Locks the block of columns from cdListFieldName to cdCaseDataType on every row
                ' up to MaxRows, so the Outlook field name and its data type cannot be edited.
                Call LockCells(mOutlookSupportedFields.cdListFieldName, mOutlookSupportedFields.cdCaseDataType, 1, FPS.MaxRows, True)


                ' FolderSetting.Mappings is filled by ReadFieldsSettings in
                ' LoadCommonMappingDialog or SelectSiteList, or already holds the setting's
                ' mappings when LoadForm runs.
                ApplySelectedMapping(FolderSetting.Mappings)

            End If

        End If

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ApplyMappings")

    End Sub

    ''' <summary>
    ''' Only used to apply the "selected" mapping saved in Registry.
    ''' </summary>
    ''' <param name="objMappings"></param>
    ''' <remarks></remarks>
    Private Sub ApplySelectedMapping(ByVal objMappings As cMappings)

        On Error GoTo LocalErr

        Dim lngRow As Long
        Dim objMapping As cMapping
        Dim objSPField As cSharePointField
        Dim vtTextCaption
        Dim vtTextValue

        For Each objMapping In objMappings.dicList.Values

            For lngRow = 1 To FPS.DataRowCnt

                vtTextValue = Nothing
                FPS.GetText(mOutlookSupportedFields.cdListFieldName, lngRow, vtTextValue)

                If LCase(vtTextValue) = LCase(objMapping.OutlookField) Then

                    ' A saved mapping whose SharePoint field is no longer among the mappable
                    ' fields is skipped, and its row stays blank.
                    If objListFields.dicList.ContainsKey(objMapping.SharePointField) Then

                        objSPField = objListFields.dicList.Item(objMapping.SharePointField)
                        vtTextCaption = objSPField.Caption
                        FPS.SetText(mOutlookSupportedFields.cdCaseFieldName, lngRow, vtTextCaption)

                    End If

                End If

            Next

        Next

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ApplySelectedMapping")

    End Sub

    ''' <summary>
    ''' Defines four columns with headers on row 0, placed by the mOutlookSupportedFields column
    ''' constants. The SharePoint Field column becomes a combo box, and users may sort by clicking a
    ''' column header.
    ''' </summary>
    Private Sub subSetupGrid()

        On Error GoTo LocalErr

        Dim tHeader As String

        tHeader = "Outlook Field"

        With FPS

            .FontName = "Tahoma"
            ' With twips as the unit, GridResize's column widths are read in twips.
            .UnitType = FPUSpreadADO.UnitTypeConstants.UnitTypeTwips

            .MaxCols = 4

            'Add column header - category
            .SetText(mOutlookSupportedFields.cdListFieldName, 0, tHeader)

            .Col = mOutlookSupportedFields.cdListFieldName
            .SetText(mOutlookSupportedFields.cdCaseDataType, 0, "Data Type")
            ' TypeHAlign and CellType act on the column selected by .Col, so each .Col assignment
            ' comes before the property it scopes.
            .Col = mOutlookSupportedFields.cdCaseDataType
            .TypeHAlign = FPUSpreadADO.TypeHAlignConstants.TypeHAlignCenter

            .SetText(mOutlookSupportedFields.cdCustomeField, 0, "User Defined Field")
            .Col = mOutlookSupportedFields.cdCustomeField
            .TypeHAlign = FPUSpreadADO.TypeHAlignConstants.TypeHAlignCenter

            .SetText(mOutlookSupportedFields.cdCaseFieldName, 0, "SharePoint Field")
            .Col = mOutlookSupportedFields.cdCaseFieldName
            .CellType = FPUSpreadADO.CellTypeConstants.CellTypeComboBox
            .UserColAction = FPUSpreadADO.UserColActionConstants.UserColActionSort

        End With

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.subSetupGrid")

    End Sub

    ''' <summary>
    ''' Selects the rectangle Col..col2 by Row..row2 and sets Lock on all of it at once. BlockMode
    ''' is switched off afterwards so later single-cell property writes on FPS do not spread over
    ''' the whole block.
    ''' </summary>
    Public Sub LockCells(ByVal Col As Long, ByVal col2 As Long, ByVal Row As Long, ByVal row2 As Long, ByVal celllock As Boolean)

        On Error GoTo LocalErr

        With FPS

            .Col = Col
            .Col2 = col2
            .Row = Row
            .Row2 = row2
            .BlockMode = True
            .Lock = celllock
            .BlockMode = False

        End With

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.LockCells")

    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the instance and its list values remain. Clearing objMappings
    ''' means nothing from this visit is read back as saved mappings.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        objMappings = Nothing
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Sends one Update method setting lookup field strName to strvalue on item strReportID, then
    ''' returns the ows_ID attribute from the reply. For example, ID 7 becomes &lt;Method ID="1"
    ''' Cmd="Update"&gt;&lt;Field Name="ID"&gt;7&lt;/Field&gt;... It returns "" when the connection
    ''' fails or no ows_ID is found.
    ''' </summary>
    Public Function LoadLookUpSharePointField(ByVal strReportID As String, ByVal strName As String, ByVal strvalue As String) As String

        ' ---------------------------

        Dim strUpdateXML As String = ""
        Dim objReturnNode As System.Xml.XmlNode
        Dim objReturnAttribute As System.Xml.XmlAttribute
        Dim intID As String

        intID = ""

        '#####################################################
        ' Connect to SharePoint
        ' Always makes a new connection whose site and list come from AssignSharePointPathAndName,
        ' not from the tCaseList* values on this form.
        objSharePoint = New cSharePointConnection
        Call AssignSharePointPathAndName(objSharePoint)

        'Connect
        If objSharePoint.ConnectLists(False) = False Then
            LoadLookUpSharePointField = ""
            Exit Function
        End If

        '#####################################################
        ' Update
        On Error GoTo LocalErr

        If Not objSharePoint Is Nothing Then

            'Update item in SharePoint
            strUpdateXML = "<Method ID='1' Cmd='Update'>"
            ' Each value is escaped, so markup characters in an ID, name or value cannot break the
            ' XML.
            strUpdateXML = strUpdateXML & "<Field Name='ID'>" & System.Security.SecurityElement.Escape(strReportID) & "</Field>"
            strUpdateXML = strUpdateXML & "<Field Name ='" & System.Security.SecurityElement.Escape(strName) & "' Type='Lookup'>" & System.Security.SecurityElement.Escape(strvalue) & "</Field>"
            strUpdateXML = strUpdateXML & "</Method>"
            ' Each value has already gone through SecurityElement.Escape, which turns an
            ' apostrophe into &apos;, so this Replace only changes the quotes of the markup and
            ' never a quote inside a value.
            strUpdateXML = Replace(strUpdateXML, "'", Chr(34))


            ' Nothing is returned when the reply is Nothing or has no children, and intID stays ""
            ' in that case.
            objReturnNode = objSharePoint.UpdateListItems(strUpdateXML)

            If Not objReturnNode Is Nothing Then
                If objReturnNode.HasChildNodes = True Then
                    If objReturnNode.FirstChild.HasChildNodes = True Then
                        ' Reads attributes from the second child node (index 1) of the reply's
                        ' first child. If that node is absent, the error goes to LocalErr before
                        ' the result is assigned, and the caller gets Nothing.
                        For Each objReturnAttribute In objReturnNode.FirstChild.ChildNodes(1).Attributes

                            If objReturnAttribute.Name = "ows_ID" Then

                                intID = objReturnAttribute.Value
                                Exit For

                            End If
                        Next
                    End If
                End If
            End If

            LoadLookUpSharePointField = intID

        End If
        '-------------------------------

        objReturnNode = Nothing
        objReturnAttribute = Nothing

        Exit Function

LocalErr:
        ' The built XML is appended to the error text, so the failing request can be seen in the
        ' message.
        Call subGlobalErrorHandler(Err.Description & vbCrLf & vbCrLf & strUpdateXML, Err.Number, Erl(), "modSharePoint.LoadLookUpSharePointField")
        Exit Function

    End Function

    ''' <summary>
    ''' Save runs in a fixed order. It collects the mapped rows, rejects conflicting mappings,
    ''' writes the setting, pushes choice values and schema changes to SharePoint, hands
    ''' FolderSetting back, and closes. On a conflict only the warning label changes; nothing is
    ''' saved and the form stays open.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        On Error GoTo LocalErr

        Dim lngRow As Long
        Dim objMapping As cMapping
        Dim vtTextOutlook
        Dim vtTextCase
        Dim strSPField As String
        Dim strError As String
        Dim objFolderSetting As cFolderSetting
        Dim objOtherConfiguredList As cConfiguredList


        objMappings = New cMappings

        For lngRow = 1 To FPS.DataRowCnt

            vtTextCase = Nothing
            FPS.GetText(mOutlookSupportedFields.cdCaseFieldName, lngRow, vtTextCase)

            ' Rows with no SharePoint field chosen produce no mapping.
            If Trim(vtTextCase) <> "" Then

                vtTextOutlook = Nothing
                FPS.GetText(mOutlookSupportedFields.cdListFieldName, lngRow, vtTextOutlook)

                'objMappingref to object type cMapping
                objMapping = New cMapping

                With objMapping
                    .OutlookField = Trim(vtTextOutlook)
                    ' The grid cell holds the field's caption; the mapping stores the internal
                    ' name that GetSharePointFieldName finds for it.
                    strSPField = objListFields.GetSharePointFieldName(Trim(vtTextCase))
                    .SharePointField = strSPField
                End With

                ' Mappings are keyed by Outlook field name; if that name appears twice, the first
                ' row wins.
                If Not objMappings.dicList.ContainsKey(objMapping.OutlookField) Then
                    objMappings.dicList.Add(objMapping.OutlookField, objMapping)
                End If

            End If

        Next

        ' An empty string means no two Outlook fields share a non-note SharePoint field.
        strError = DuplicateFields(objMappings)

        If strError <> "" Then

            lblWarning.Text = strError

            Exit Sub

        Else

            ' SaveMappingSetting has no handler of its own, so a failure there jumps to LocalErr
            ' below. In that case AddUpdateChoiceItems, the hand-back and Close are all skipped.
            Call SaveMappingSetting()

                'Add choiceItem to list
                Call AddUpdateChoiceItems()

                'objFolderSetting is return object
                objSelectedFolderSetting = FolderSetting

                ' The folder setting is published through objSelectedFolderSetting before the
                ' EndOption message is sent.
                Call subSendMessage(enMessage.EndOption)
                Me.Close()
                ' Any error from Dispose after Close is cleared rather than reported.
                On Error Resume Next
                Me.Dispose()
                Err.Clear()


        End If

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMapping.cmdSave.Click")

    End Sub

    ''' <summary>
    ''' Writes the setting that Save keeps. No handler of its own: an error goes to cmdSave_Click's
    ''' handler, so the form stays open as before. fMappings overrides it for a folder's own setting.
    ''' </summary>
    Protected Overridable Sub SaveMappingSetting()

        With FolderSetting

            'Clear the file path because it will take current active items' path.
            'Hence this fCommonMappings must ALWAYS load the Outlook's folder path, else the
            'Save will be saved to a different path.

            .strFolderPath = ""
            ' The current list and the mappings built by cmdSave_Click are copied onto
            ' FolderSetting before the key is formed.
            .ListSiteURL = tCaseListSiteURL
            .ListName = tCaseListName
            .ListGUID = tCaseListGUID
            .Mappings = objMappings

            ' Key is site URL, "/", list name: site S with list Cases gives "S/Cases".
            ' LoadCommonMappingDialog and SelectSiteList build strFullKeyPath the same way, so a
            ' saved setting is read back under the same key.
            SelectedRegistryKey = .ListSiteURL & "/" & .ListName

            'If the SP list is not registered, add in to the list
            If CommonConfiguredLists.DicList.ContainsKey(SelectedRegistryKey) = False Then

                Dim objNewConfiguredList As New cConfiguredList
                objNewConfiguredList.RegisteryKey = SelectedRegistryKey
                objNewConfiguredList.Site = .ListSiteURL
                objNewConfiguredList.List = .ListName

                CommonConfiguredLists.DicList.Add(objNewConfiguredList.RegisteryKey, objNewConfiguredList)

            End If

            .SaveFieldsSettings(SelectedRegistryKey)
            ' Writes the whole CommonConfiguredLists collection, not only this list, under the
            ' name chosen for DefaultFolderMode.
            SaveConfiguredListsToRegistry(SelectedRegistryKey, DefaultFolderMode, CommonConfiguredLists)

        End With

    End Sub

    ''' <summary>
    ''' Save list configs to registry
    ''' </summary>
    ''' <param name="strSiteAndListPath"></param>
    ''' <param name="intFolderMode"></param>
    ''' <param name="CommonConfiguredLists"></param>
    ''' <remarks></remarks>
    Public Sub SaveConfiguredListsToRegistry(ByVal strSiteAndListPath As String, ByVal intFolderMode As mMain.enDefaultFolderMode, ByVal CommonConfiguredLists As cConfiguredLists)

        On Error GoTo LocalErr

        Dim strFolderMode As String = ""

        Select Case intFolderMode
            Case enDefaultFolderMode.MailFolder
                strFolderMode = "ConfiguredListsMail"
            Case enDefaultFolderMode.AppointmentFolder
                strFolderMode = "ConfiguredListsAppointment"
            Case enDefaultFolderMode.TaskFolder
                strFolderMode = "ConfiguredListsTask"
            Case enDefaultFolderMode.JournalFolder
                strFolderMode = "ConfiguredListsJournal"
            Case enDefaultFolderMode.ContactFolder
                strFolderMode = "ConfiguredListsContact"
        End Select

        If strFolderMode <> "" Then
            WriteSettingToRegistry("", strFolderMode, CommonConfiguredLists.ToStringValues)
        End If

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMapping.SaveConfiguredListsToRegistry")

    End Sub


    ''' <summary>
    ''' Walks the mapped rows and updates SharePoint for two kinds. A Choice row copies the Outlook
    ''' field's choice values into the SharePoint choice field. A Note row mapped from HTMLBody
    ''' updates that field's schema, but only when embedded images are allowed. All other rows are
    ''' left untouched.
    ''' </summary>
    Private Sub AddUpdateChoiceItems()

        On Error GoTo LocalErr

        Dim aOutlookField As Object
        Dim aSPField As String
        Dim lngRow As Long
        Dim vtChoiceValues
        Dim strSPField As String
        Dim vtTextCase
        Dim vtDataType

        For lngRow = 1 To FPS.DataRowCnt

            vtTextCase = Nothing
            FPS.GetText(mOutlookSupportedFields.cdCaseFieldName, lngRow, vtTextCase)

            vtDataType = Nothing
            FPS.GetText(mOutlookSupportedFields.cdCaseDataType, lngRow, vtDataType)

            If Trim(vtTextCase) <> "" Then

                aOutlookField = Nothing
                FPS.GetText(mOutlookSupportedFields.cdListFieldName, lngRow, aOutlookField)

                ' CStr of an unread cell gives "", which matches neither branch, so rows with no
                ' data type are skipped.
                If CStr(vtDataType) = "Choice" Then

                    strSPField = objListFields.GetSharePointFieldName(Trim(vtTextCase))
                    vtChoiceValues = GetChoiceList(aOutlookField)

                    populateFieldsToChoiceFieldSP(strSPField, vtTextCase, vtChoiceValues)

                ElseIf CStr(vtDataType) = "Note" And CStr(aOutlookField) = "HTMLBody" Then

                    If objGlobalSettings.AllowEmbeddedImages <> 0 Then

                        strSPField = objListFields.GetSharePointFieldName(Trim(vtTextCase))

                        Call UpdateSharePointCaseFieldSchemaSP(strSPField, vtTextCase, vtDataType)

                    End If

                End If

            End If

        Next

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMapping.AddUpdateChoiceItems")


    End Sub

    ''' <summary>
    ''' Reuses objSharePoint when it already exists, keeping whatever target it was opened with.
    ''' Otherwise it connects to the tCaseList* list and returns False if that connection fails.
    ''' </summary>
    Function UpdateSharePointCaseFieldSchemaSP(ByVal strChoiceSPField As String, ByVal strChoiceDisplayName As String, ByVal strDataType As String) As Boolean

        On Error GoTo LocalErr

        If objSharePoint Is Nothing Then

            objSharePoint = New cSharePointConnection

            With objSharePoint
                .ServerPath = tCaseListSiteURL
                .ListName = tCaseListName
                .ListGUID = tCaseListGUID
            End With

            'Connect
            If objSharePoint.ConnectLists(False) = False Then
                UpdateSharePointCaseFieldSchemaSP = False
                Exit Function
            End If

        End If

        On Error GoTo LocalErr

        If Not objSharePoint Is Nothing Then

            ' The result is whatever UpdateSharePointCaseFieldSchema reports; after an error it
            ' stays False.
            UpdateSharePointCaseFieldSchemaSP = objSharePoint.UpdateSharePointCaseFieldSchema(strChoiceSPField, strChoiceDisplayName, strDataType)

        End If

        Exit Function

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "modSharePoint.UpdateSharePointCaseFieldSchemaSP")

    End Function

    ''' <summary>
    ''' Same connection rule as UpdateSharePointCaseFieldSchemaSP. VarList is passed through as
    ''' given by GetChoiceList, and the result of PopulateListValuesToChoiceField is returned.
    ''' </summary>
    Function populateFieldsToChoiceFieldSP(ByVal strChoiceSPField As String, ByVal strChoiceDisplayName As String, ByVal VarList As Object) As Boolean

        On Error GoTo LocalErr

        If objSharePoint Is Nothing Then

            objSharePoint = New cSharePointConnection

            With objSharePoint
                .ServerPath = tCaseListSiteURL
                .ListName = tCaseListName
                .ListGUID = tCaseListGUID
            End With

            'Connect
            If objSharePoint.ConnectLists(False) = False Then
                populateFieldsToChoiceFieldSP = False
                Exit Function
            End If

        End If

        On Error GoTo LocalErr

        If Not objSharePoint Is Nothing Then
            populateFieldsToChoiceFieldSP = objSharePoint.PopulateListValuesToChoiceField(strChoiceSPField, strChoiceDisplayName, VarList)
        End If

        Exit Function

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "modSharePoint.populateFieldsToChoiceFieldSP")

    End Function


    ''' <summary>
    ''' Analyse the SharePoint field in object objMappings to see if the user tries to map two or more Outlook
    ''' field to a single SP field
    ''' </summary>
    ''' <param name="objMappings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DuplicateFields(ByVal objMappings As cMappings) As String

        On Error GoTo LocalErr

        Dim objNewMapping As cMapping
        Dim objOldMapping As cMapping
        Dim strMsg As String = ""

        'Set value to false to avoid picking the last value to be true which will fire the 'exit function'
        Dim blnNote As Boolean = False

        For Each objNewMapping In objMappings.dicList.Values

            'See if the SP field has datatype "note" which allows to select multiple Outlook fields to map to it
            blnNote = objListFields.GetDataType(objNewMapping.SharePointField)

            For Each objOldMapping In objMappings.dicList.Values

                If blnNote = False Then

                    If objNewMapping.SharePointField = objOldMapping.SharePointField Then
                        If objOldMapping.OutlookField <> objNewMapping.OutlookField Then

                            strMsg = "'" & objNewMapping.OutlookField & "' and '" & objOldMapping.OutlookField & "' cannot be mapped to the same SharePoint field." & vbCrLf & _
                                     "You can map multiple Outlook fields to a single SharePoint field having a note data type (eg. description field) only!"

                            ' Leaves both loops at the first conflict, so at most one pair is
                            ' named.
                            GoTo LocalExit

                        End If

                    End If

                End If

            Next
        Next


LocalExit:

        DuplicateFields = strMsg

        Exit Function

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMapping.DuplicateFields")

    End Function


    ''' <summary>
    ''' Acts only when "[NEW LIST FIELD]" is picked. It asks for a name, creates the field with a
    ''' type matching the row's data type, and reloads the combo lists. It then writes the name into
    ''' the cell. A cancelled or empty name writes "" to the cell instead.
    ''' </summary>
    Private Sub FPS_ComboSelChange(ByVal sender As Object, ByVal e As AxFPUSpreadADO._DSpreadEvents_ComboSelChangeEvent) Handles FPS.ComboSelChange

        On Error GoTo LocalErr

        Dim newCaseField As String
        Dim caseDataType As Object
        Dim strSPDataType As String
        Dim vtText

        'Columns object
        vtText = Nothing
        FPS.GetText(e.col, e.row, vtText)

        caseDataType = Nothing
        FPS.GetText(mOutlookSupportedFields.cdCaseDataType, e.row, caseDataType)
        ' The SharePoint type is worked out for every selection, but it is only used when a new
        ' field is created.
        strSPDataType = GetEquivalentSharePointDataType(CStr(caseDataType))

        'new field is add to the caseDataType field
        If CStr(vtText) = "[NEW LIST FIELD]" Then

            ' TopMost is switched off so the InputBox can appear above this form, and switched
            ' back on afterwards.
            Me.TopMost = False

            newCaseField = InputBox("Specify a unique name for the new field!", "Field Name", "")

            'If user press "cancel" button in the InputBox, return empty
            vtText = ""

            Me.TopMost = True

            'Add new field to SharePoint list and gets its internal name
            If newCaseField <> "" Then

                'Add to object
                vtText = newCaseField

                'Add to SP List if user specify a field name
                If AddNewFieldToSharePointList(newCaseField, strSPDataType) = True Then

                    'Reload the SP list only if new field is created
                    'blnReload mean to prevent the function to reload Mapping (highlight the fields in grid)
                    LoadSPList(tCaseListSiteURL, tCaseListName, tCaseListGUID, True)

                    'Add to grid
                    FPS.SetText(e.col, e.row, vtText)

                End If
            Else
                'Add to grid
                FPS.SetText(e.col, e.row, vtText)
            End If

        End If

LocalExit:
        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMapping.FPS_ComboSelChange")
        ' Resume clears the error state before leaving, so the handler does not stay active.
        Resume LocalExit

    End Sub

    ''' <summary>
    ''' Uses the same connection rule as the other helpers, then returns the result of
    ''' AddSingleField. It returns False when the connection fails.
    ''' </summary>
    Function AddNewFieldToSharePointList(ByVal strFieldName As String, ByVal strDataType As String) As Boolean

        On Error GoTo LocalErr

        If objSharePoint Is Nothing Then

            objSharePoint = New cSharePointConnection

            With objSharePoint
                .ServerPath = tCaseListSiteURL
                .ListName = tCaseListName
                .ListGUID = tCaseListGUID
            End With

            'Connect
            If objSharePoint.ConnectLists(False) = False Then
                AddNewFieldToSharePointList = False
                Exit Function
            End If

        End If

        On Error GoTo LocalErr

        If Not objSharePoint Is Nothing Then
            AddNewFieldToSharePointList = objSharePoint.AddSingleField(strFieldName, strDataType)
        End If

        Exit Function

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "modSharePoint.AddNewFieldToSharePointList")

    End Function

    ''' <summary>
    ''' Sets the SharePoint list and loads its field mapping into the grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadCommonMappingDialog(ByVal tListURL_temp As String, ByVal tListName_temp As String, ByVal tListGUID_temp As String)

        On Error GoTo LocalErr

        If tListURL_temp <> "" And tListName_temp <> "" Then

            tCaseListSiteURL = tListURL_temp
            tCaseListName = tListName_temp
            tCaseListGUID = tListGUID_temp

            ' For example, site "S/" with list "Cases" is shown as "S/Lists/Cases". SelectSiteList
            ' compares this text, ignoring case, to decide whether the list changed.
            txtSharePointListURL.Text = fncClearEndSlash(tListURL_temp) & "/Lists/" & tListName_temp
            lblWarning.Text = "Now configure fields mapping between Outlook and SharePoint"
            FPS.Visible = True

            fProgressDialog = New frmProgressDialog
            fProgressDialog.Show()

            If FolderSetting Is Nothing Then
                FolderSetting = New cFolderSetting
            End If

            ' Mappings are replaced before reading, so mappings of a previously shown list are not
            ' carried into ReadFieldsSettings.
            FolderSetting.Mappings = New cMappings

            Dim strFullKeyPath As String = tCaseListSiteURL & "/" & tCaseListName

            'strFullKeyPath is used to read the file mapping
            FolderSetting.strFolderPath = strRootFolderPath
            FolderSetting.ReadFieldsSettings(strFullKeyPath)

            ' The grid is reset before LoadSPList, so only mappings restored from this list's
            ' setting appear.
            Call ResetGrids()

            LoadSPList(tCaseListSiteURL, tCaseListName, tCaseListGUID)

            EndProgressDialog()

            cmdSave.Enabled = True

            'Set the greyed out control back to original
            Me.MaximizeBox = True
            ' 650 is the expanded height; cmdClearApp and LoadForm shrink the form to 285 when no
            ' list is set.
            Me.Height = 650
            On Error Resume Next 'Its already max so send error
            Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)
            Err.Clear()

        End If

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "modSharePoint.LoadCommonMappingDialog")

    End Sub

    ''' <summary>
    ''' Shows the list chooser modally and returns True when both a site and a list were picked. A
    ''' different list path reloads the setting and grid like LoadCommonMappingDialog. If this form
    ''' is not yet visible and a list was picked, it is then shown modally.
    ''' </summary>
    Public Function SelectSiteList() As Boolean

        On Error GoTo LocalErr

        Dim ListTitle As String
        Dim ListGUID As String
        Dim strOldListURL As String = ""

        If Trim(txtSharePointListURL.Text) <> "" Then

            ' The old path is captured before the chooser opens, so a change of list can be
            ' detected afterwards.
            strOldListURL = Trim(txtSharePointListURL.Text)

        End If

        Me.TopMost = False

        fChooseList = New fChooseSharePointList
        fChooseList.ShowDialog()
        ' The chooser ends with Hide, which under Mono leaves this form disabled.
        Me.Enabled = True

        Me.TopMost = True

        ' From here to the end, errors are skipped rather than sent to LocalErr, including any
        ' during the reload below.
        On Error Resume Next

        If Not fChooseList Is Nothing Then

            Dim tListURL As String = fChooseList.SelectedSiteURL
            Dim tListName As String = fChooseList.SelectedListName
            ListGUID = fChooseList.SelectedListGUID

            If tListURL <> "" And tListName <> "" Then

                SelectSiteList = True

                tCaseListSiteURL = tListURL
                tCaseListName = tListName
                tCaseListGUID = ListGUID

                txtSharePointListURL.Text = fncClearEndSlash(tListURL) & "/Lists/" & tListName
                lblWarning.Text = "Now configure fields mapping between Outlook and SharePoint"
                FPS.Visible = True

                'In case the SelectSiteList is active while the sharepoint site/list name has changed
                If LCase(strOldListURL) <> LCase(txtSharePointListURL.Text) Then

                    fProgressDialog = New frmProgressDialog
                    fProgressDialog.Show()

                    ' FolderSetting must already exist here; unlike LoadCommonMappingDialog, this
                    ' path does not create one.
                    FolderSetting.Mappings = New cMappings

                    Dim strFullKeyPath As String = tCaseListSiteURL & "/" & tCaseListName

                    'strFullKeyPath is used to read the file mapping
                    FolderSetting.strFolderPath = strRootFolderPath
                    FolderSetting.ReadFieldsSettings(strFullKeyPath)

                    Call ResetGrids()

                    LoadSPList(tCaseListSiteURL, tCaseListName, tCaseListGUID)

                    EndProgressDialog()

                    cmdSave.Enabled = True

                    'Set the greyed out control back to original
                    Me.MaximizeBox = True
                    Me.Height = 650
                    On Error Resume Next 'Its already max so send error
                    Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)
                    Err.Clear()

                End If

            Else
                SelectSiteList = False
            End If

            fChooseList.Close()

        End If

        'Destroy the instance if form is not shown or it will only be closed/hidden
        On Error Resume Next
        fChooseList = Nothing
        Err.Clear()

        ' The form is opened only when a list was picked.
        If Not Me.Visible Then
            If SelectSiteList = True Then
                Me.ShowDialog()
            End If
        End If

        Exit Function

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSharePointMapping.SelectSiteList")

    End Function

    Private Sub cmdSharePointListURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSharePointListURL.Click

        Call SelectSiteList()

    End Sub

    ''' <summary>
    ''' After confirmation, blanks the list path and tCaseList*, replaces objMappings with an empty
    ''' set, disables Save, and collapses the form. FolderSetting and the grid's cell contents are
    ''' not changed here.
    ''' </summary>
    Private Sub cmdClearApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearApp.Click

        On Error GoTo LocalErr

        Dim rtn As MsgBoxResult

        If txtSharePointListURL.Text <> "" Then

            rtn = MsgBox("Are you sure you want to reset the SharePoint list and the mapping information?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Publisher Process")

            If rtn = MsgBoxResult.Yes Then

                txtSharePointListURL.Text = ""
                tCaseListSiteURL = ""
                tCaseListName = ""
                tCaseListGUID = ""
                'Reset to npthing , to tell form fSharePointMapping that textbox is cleared.
                'Otherwise it can't tell if this object is reset (Because a folderSetting may already have mappings)
                'Hence this fCommonMappings must ALWAYS load the Outlook's folder path, else the
                'Save will be saved to a different path. 
                objMappings = New cMappings

                lblWarning.Text = ""
                cmdSave.Enabled = False

                Me.MaximizeBox = False
                Me.Height = 285

            End If

        End If

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSharePointMapping.cmdSharePointListURL_Click")

    End Sub

    ''' <summary>
    ''' Enforces a minimum width of 800. A minimum height of 500 applies only while a list path is
    ''' shown, so the collapsed 285-high form can stay collapsed.
    ''' </summary>
    Private Sub fSharePointMapping_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        On Error Resume Next

        If Me.Width < 800 Then
            Me.Width = 800
        End If

        If txtSharePointListURL.Text <> "" Then
            If Me.Height < 500 Then
                Me.Height = 500
            End If
        End If

        Err.Clear()

    End Sub

    ''' <summary>
    ''' Maps DefaultFolderMode to the matching default Outlook folder. Any other mode returns
    ''' Nothing, and LoadForm then skips loading fields. Being overridable lets a derived form
    ''' supply another folder.
    ''' </summary>
    Protected Overridable Function GetDefaultOutlookFolder() As Outlook.MAPIFolder

        Select Case DefaultFolderMode
            Case enDefaultFolderMode.MailFolder
                GetDefaultOutlookFolder = ounCurrNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
            Case enDefaultFolderMode.AppointmentFolder
                GetDefaultOutlookFolder = ounCurrNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            Case enDefaultFolderMode.TaskFolder
                GetDefaultOutlookFolder = ounCurrNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
            Case enDefaultFolderMode.JournalFolder
                GetDefaultOutlookFolder = ounCurrNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderJournal)
            Case enDefaultFolderMode.ContactFolder
                GetDefaultOutlookFolder = ounCurrNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        End Select

    End Function

    ''' <summary>
    ''' Gives the label shown in txtCurrentFolder for each folder mode; any other mode returns
    ''' Nothing.
    ''' </summary>
    Protected Overridable Function GetFolderTypeName() As String

        Select Case DefaultFolderMode
            Case enDefaultFolderMode.MailFolder
                GetFolderTypeName = "Mail or Post Items"
            Case enDefaultFolderMode.AppointmentFolder
                GetFolderTypeName = "Appointment Items"
            Case enDefaultFolderMode.TaskFolder
                GetFolderTypeName = "Task Items"
            Case enDefaultFolderMode.JournalFolder
                GetFolderTypeName = "Journal Items"
            Case enDefaultFolderMode.ContactFolder
                GetFolderTypeName = "Contact Items"
        End Select

    End Function

    ''' <summary>
    ''' Load forms initialisation for the default Outlook folder of the current folder mode.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadForm()

        On Error GoTo LocalErr
        Dim tFirstSharePointListURL As String

        'Setup the grid column headers
        Call subSetupGrid()

        'Try to load the first SharePoint list retrieve from re-active the SharePoint configuration OnLoad.
        tCaseListSiteURL = FolderSetting.ListSiteURL
        tCaseListName = FolderSetting.ListName
        tCaseListGUID = FolderSetting.ListGUID
        tFirstSharePointListURL = Trim(FolderSetting.ListSiteURL)

        If tFirstSharePointListURL <> "" Then
            ' For display only: list "Cases" on site "S/" shows as "Cases (in S)". The tCaseList*
            ' values keep the raw setting.
            tFirstSharePointListURL = Trim(FolderSetting.ListName) & " (in " & fncClearEndSlash(tFirstSharePointListURL) & ")"
        End If

        Call subSetupGrid()


        ' Blank strMailPostType and strFormType values are defaulted to "0" before the form uses
        ' the setting.
        If FolderSetting.strMailPostType = "" Then
            FolderSetting.strMailPostType = "0"
        End If

        If FolderSetting.strFormType = "" Then
            FolderSetting.strFormType = "0"
        End If

        objFolder = GetDefaultOutlookFolder()

        On Error GoTo LocalErr

        If Not objFolder Is Nothing Then

            txtCurrentFolder.Text = GetFolderTypeName()
            Call LoadFields()
            txtSharePointListURL.Text = tFirstSharePointListURL

            If Trim(txtSharePointListURL.Text) <> "" Then
                ' blnReload is left False, so ApplyMappings locks the columns and restores
                ' FolderSetting.Mappings.
                LoadSPList(tCaseListSiteURL, tCaseListName, tCaseListGUID)
            Else
                'The startup folder does not have a SP list mapped yet
                cmdSave.Enabled = False
                ' With no list stored, Save stays disabled and the form shrinks. ResizeEnd leaves
                ' it small because the path text is empty.
                Me.MaximizeBox = False
                Me.Height = 285
            End If

            fProgressDialog.Hide()

        End If

        GridResize()

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.LoadForm")

    End Sub

    ''' <summary>
    ''' Each width is a share of the grid's width times the screen's bits per pixel, in twips. For
    ''' example, width 600 at 32 bits gives 600/8*32 = 2400 for the field-name columns and 600/12*32
    ''' = 1600 for the others. Errors are ignored.
    ''' </summary>
    Public Sub GridResize()

        On Error Resume Next

        With FPS

            .set_ColWidth(mOutlookSupportedFields.cdListFieldName, FPS.Width / 8 * (Screen.PrimaryScreen.BitsPerPixel))
            .set_ColWidth(mOutlookSupportedFields.cdCaseDataType, FPS.Width / 12 * (Screen.PrimaryScreen.BitsPerPixel))
            .set_ColWidth(mOutlookSupportedFields.cdCustomeField, FPS.Width / 12 * (Screen.PrimaryScreen.BitsPerPixel))
            .set_ColWidth(mOutlookSupportedFields.cdCaseFieldName, FPS.Width / 8 * (Screen.PrimaryScreen.BitsPerPixel))

        End With

        Err.Clear()

    End Sub


    ''' <summary>
    ''' Creates a temporary item of the folder's default type and reads its ItemProperties. Unwanted
    ''' properties are dropped, and each remaining property gets a grid type. The Body fields are
    ''' then added, and the list is written to the grid, sorted, coloured and locked. The temporary
    ''' item is deleted at the end.
    ''' </summary>
    Public Sub LoadFields()

        On Error GoTo LocalErr

        Dim blnAddBody As Boolean
        Dim lngFieldCount As Integer
        Dim objItemProperties As Microsoft.Office.Interop.Outlook.ItemProperties
        Dim objItemProperty As Microsoft.Office.Interop.Outlook.ItemProperty

        Dim objOutlookField As cOutlookField
        Dim objOutlookFields As cOutlookFields

        Dim objItem As Object = Nothing
        Dim DateFields As String
        Dim i As Integer
        Dim bSkipField As Boolean

        '---------------------
        blnAddBody = False
        lngFieldCount = 0

        On Error GoTo LocalErr
        If Not objFolder Is Nothing Then

            ' HTMLBody is offered only for mail and post folders; Body is added for every item
            ' type.
            If objFolder.DefaultItemType = Outlook.OlItemType.olMailItem Or objFolder.DefaultItemType = Outlook.OlItemType.olPostItem Then
                blnAddBody = True
            End If


            Select Case objFolder.DefaultItemType
                Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
                    ' Post folders are read through a mail item, so both offer the same
                    ' properties.
                    objItem = oua.CreateItem(Outlook.OlItemType.olMailItem)
                Case Outlook.OlItemType.olAppointmentItem
                    objItem = oua.CreateItem(Outlook.OlItemType.olAppointmentItem)
                Case Outlook.OlItemType.olContactItem
                    objItem = oua.CreateItem(Outlook.OlItemType.olContactItem)
                Case Outlook.OlItemType.olTaskItem
                    objItem = oua.CreateItem(Outlook.OlItemType.olTaskItem)
                Case Outlook.OlItemType.olJournalItem
                    objItem = oua.CreateItem(Outlook.OlItemType.olJournalItem)
            End Select

            objOutlookFields = New cOutlookFields

            On Error GoTo LocalErr
            If Not objItem Is Nothing Then
                objItemProperties = objItem.ItemProperties

                If Not objItemProperties Is Nothing Then
                    If objItemProperties.Count > 0 Then

                        objOutlookFields = New cOutlookFields

                        'Load fields into distinct lngFieldCount.
                        'This is almost similar to sorting an arraylist to remove duplicates.
                        For lngFieldCount = 0 To objItemProperties.Count - 1

                            bSkipField = False
                            objItemProperty = objItemProperties.Item(lngFieldCount)

                            If Not objItemProperty Is Nothing Then

                                'exclude unwanted fields using IsUnwantedFields() function
                                If Not IsUnwantedFields(objItemProperty) Then

                                    objOutlookField = New cOutlookField

                                    With objOutlookField
                                        .FieldName = objItemProperty.Name

                                        ' Built-in typed properties are kept only when
                                        ' IsDateFieldOutlookInternal accepts them, and are then
                                        ' stored as date fields; any other olOutlookInternal
                                        ' property sets bSkipField and is left out of the grid.
                                        If objItemProperty.Type = Outlook.OlUserPropertyType.olOutlookInternal Then

                                            'Remap the contact folder's date fields into date data type - Both url and activity
                                            If IsDateFieldOutlookInternal(objItemProperty.Name) Then
                                                .FieldType = Outlook.OlUserPropertyType.olDateTime
                                            Else

                                                bSkipField = True
                                                .FieldType = objItemProperty.Type

                                            End If

                                            'extra choice filed when using COM customized fields 
                                        ElseIf IsChoiceDataType(objItemProperty.Name) Then

                                            ' Names that IsChoiceDataType recognises become
                                            ' olChoice, so they are treated as choice fields
                                            ' rather than by their Outlook type.
                                            .FieldType = mOutlookSupportedFields.olChoice

                                        Else

                                            .FieldType = objItemProperty.Type

                                        End If

                                        .UserDefined = objItemProperty.IsUserProperty

                                        'Must add this line else field type such as Note will have a default value SharePoint string/Number field later
                                        'inherit from SharePoint mapping fields
                                        .SharePointField = ""

                                    End With

                                    If bSkipField = False Then
                                        ' The dictionary is keyed by property name, and the first
                                        ' property with a given name is kept.
                                        If Not objOutlookFields.dicList.ContainsKey(objOutlookField.FieldName) Then
                                            objOutlookFields.dicList.Add(objOutlookField.FieldName, objOutlookField)
                                        End If
                                    End If
                                End If
                            End If

                        Next

                        'handle for body as separate field
                        Call AddBodyFields(objOutlookFields, blnAddBody)

                        If objOutlookFields.dicList.Count > 0 Then
                            ' The Outlook field list is written from cdListFieldName on row 1, and
                            ' MaxRows is then set to the field count.
                            FPS.SetArray(mOutlookSupportedFields.cdListFieldName, mOutlookSupportedFields.cdListFieldName, objOutlookFields.ToArray())
                            FPS.MaxRows = objOutlookFields.dicList.Count
                        End If

                        ' Sorting happens after all rows are written, so the order does not depend
                        ' on the order Outlook returned the properties.
                        Call SortCol(mOutlookSupportedFields.cdListFieldName)

                        FPS.BackColorStyle = FPUSpreadADO.BackColorStyleConstants.BackColorStyleOverVertGridOnly

                        With FPS
                            .Row = mOutlookSupportedFields.cdListFieldName
                            .Row2 = objOutlookFields.dicList.Count
                            .Col = mOutlookSupportedFields.cdListFieldName
                            .Col2 = mOutlookSupportedFields.cdCustomeField
                            .BlockMode = True
                            .BlockMode = False
                        End With

                        Call LoadBackColorForGrid()

                        ' Locks the columns from cdListFieldName through cdCustomeField on every
                        ' row.
                        Call LockCells(mOutlookSupportedFields.cdListFieldName, mOutlookSupportedFields.cdCustomeField, 1, FPS.MaxRows, True)

                    End If
                End If

                objOutlookFields = Nothing
                objItemProperties = Nothing
                ' The temporary item is deleted once its properties have been read.
                objItem.Delete()
                objItem = Nothing

            End If

        End If

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.Form_Load")

    End Sub

    ''' <summary>
    ''' Colours rows by the text in the User Defined Field column, across the columns from the
    ''' Outlook field through user-defined. "False" gives Beige and any other non-empty text gives
    ''' MistyRose. Rows with empty text keep the default colour.
    ''' </summary>
    Private Sub LoadBackColorForGrid()

        On Error GoTo LocalErr

        Dim lngRow As Long
        Dim vtText

        For lngRow = 1 To FPS.DataRowCnt


            vtText = Nothing
            If FPS.GetText(mOutlookSupportedFields.cdCustomeField, lngRow, vtText) Then

                If CStr(vtText) <> "" Then

                    FPS.Row = lngRow
                    FPS.Col = mOutlookSupportedFields.cdListFieldName
                    FPS.Col2 = mOutlookSupportedFields.cdCustomeField
                    FPS.BlockMode = True

                    If CStr(vtText) = "False" Then
                        FPS.BackColor = Color.Beige
                    Else
                        FPS.BackColor = Color.MistyRose
                    End If

                    FPS.BlockMode = False

                End If

            End If

        Next

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.LoadBackColorForGrid")

    End Sub

    ''' <summary>
    ''' Matches the property name without regard to case: "Importance" becomes "importance", giving
    ''' True, while "Subject" falls to Case Else, giving False.
    ''' </summary>
    Function IsChoiceDataType(ByVal strOutlookProperty As String) As Boolean

        Select Case LCase(strOutlookProperty)

            'Mail, Post, Task, Calendar
            Case "importance"
                IsChoiceDataType = True

            Case "flagstatus"
                IsChoiceDataType = True

            Case "flagicon"
                IsChoiceDataType = True

            Case "sensitivity"
                IsChoiceDataType = True

            'Calendar
            Case "bodyformat"
                IsChoiceDataType = True

            Case "busystatus"
                IsChoiceDataType = True

            'Task
            Case "downloadstate"
                IsChoiceDataType = True

            Case "status"
                IsChoiceDataType = True

            Case "meetingstatus"
                IsChoiceDataType = True

            Case "netmeetingtype"
                IsChoiceDataType = True

            'Contact
            Case "gender"
                IsChoiceDataType = True

            Case "selectedmailingaddress"
                IsChoiceDataType = True

            Case "delegationstate"
                IsChoiceDataType = True

            Case "ownership"
                IsChoiceDataType = True

            'Task, Calendar
            Case "responsestatus"
                IsChoiceDataType = True

            Case "recurrencestate"
                IsChoiceDataType = True

            Case Else
                IsChoiceDataType = False

        End Select

    End Function


    ''' <summary>
    ''' Sorts rows 1 to DataRowCnt across all columns on the given key column. Whole rows move, so
    ''' each row's cells stay together.
    ''' </summary>
    Public Sub SortCol(ByVal Col As Long)

        On Error GoTo LocalErr

        With FPS
            .Sort(1, 1, .MaxCols, .DataRowCnt, FPUSpreadADO.SortByConstants.SortByRow, Col, 1)
        End With

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.SortCol")

    End Sub

    ''' <summary>
    ''' Always offers Body, and offers HTMLBody too when blnHTMLBody is True; both use the olBody
    ''' type. A name that is already present keeps its existing entry, and the new one is discarded.
    ''' </summary>
    Private Sub AddBodyFields(ByRef objOutlookFields As cOutlookFields, Optional ByVal blnHTMLBody As Boolean = False)

        On Error GoTo LocalErr

        Dim objOutlookField As cOutlookField

        objOutlookField = New cOutlookField

        With objOutlookField
            .FieldName = "Body"
            .FieldType = mOutlookSupportedFields.olBody
            .UserDefined = False
            'Note: Must always set .SharePointField explicitly because in vb6, every defined field will automatically inherit a default missing value based
            'on its datatype, eg 0 for integer, "" for string/char, False for boolean, etc. When the field has been set, it will retain the set value
            'until the end.
            'However, in vb.net, the above is not an issue which means that properties of an object stays in its last value. Meaning to say, if in the
            'previous loop the .SharePointField for HTMLBody has been set such as 1, in the next loop when it comes to this .SharePointField for Body,
            'it will not get refreshed to empty string "". But instead it will just inherit the last previous loop value which is 1. Therefore, if
            'developer doesn't set the value for it, it will keep the value from the last time.
            .SharePointField = ""
        End With

        If Not objOutlookFields.dicList.ContainsKey(objOutlookField.FieldName) Then
            objOutlookFields.dicList.Add(objOutlookField.FieldName, objOutlookField)
        End If

        If blnHTMLBody = True Then
            objOutlookField = New cOutlookField

            With objOutlookField
                .FieldName = "HTMLBody"
                .FieldType = mOutlookSupportedFields.olBody
                .UserDefined = False
                .SharePointField = ""
            End With

            If Not objOutlookFields.dicList.ContainsKey(objOutlookField.FieldName) Then
                objOutlookFields.dicList.Add(objOutlookField.FieldName, objOutlookField)
            End If

        End If

        objOutlookField = Nothing

        Exit Sub

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.AddBodyFields")

    End Sub

    ''' <summary>
    ''' Starts from True, so an error also excludes the property. A built-in property is kept only
    ''' when its lower-cased name is in dicSupportFields. A user property is kept unless it is a
    ''' date-time property. For example, a user text property is kept and a user date property is
    ''' dropped.
    ''' </summary>
    Private Function IsUnwantedFields(ByVal objItemProperty As Microsoft.Office.Interop.Outlook.ItemProperty) As Boolean

        On Error GoTo LocalErr

        IsUnwantedFields = True

        If objItemProperty.IsUserProperty = False Then

            If dicSupportFields.ContainsKey(LCase(objItemProperty.Name)) = True Then
                IsUnwantedFields = False
                Exit Function
            End If

        Else

            If objItemProperty.Type <> Outlook.OlUserPropertyType.olDateTime Then
                IsUnwantedFields = False
                Exit Function
            End If

        End If

        Exit Function

LocalErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmFields.IsUnwantedFields")

    End Function

End Class
