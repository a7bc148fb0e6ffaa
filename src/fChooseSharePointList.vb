''' <summary>
''' Modal picker that hides rather than closes; the caller reads SelectedListName, SelectedSiteURL
''' and SelectedListGUID afterwards, and an empty name or site URL means nothing was chosen.
''' </summary>
Public Class fChooseSharePointList
    Public SelectedListName As String
    Public SelectedSiteURL As String
    ''' <summary>
    ''' List name to auto-select after retrieval; filled from saved settings at load and overwritten
    ''' when the typed URL contains /lists/.
    ''' </summary>
    Private strListName As String = ""
    Public SelectedListGUID As String

    ''' <summary>
    ''' Clearing both fields before hiding is what tells the caller the dialog was cancelled.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'cancel and hide
        SelectedListName = ""
        SelectedSiteURL = ""
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Confirms only when NodeClick has stored both a list name and its site URL; otherwise the
    ''' dialog stays open with a warning.
    ''' </summary>
    Private Sub SelectList()
        On Error GoTo L0

        'if either selected list name or site url is blank
        If SelectedListName = "" Or SelectedSiteURL = "" Then
            'display warning
            lblWarning.Text = "Please select a SharePoint list to continue!"
            lblWarning.Visible = True
            Exit Sub
        End If

        'prevent errors...
        On Error Resume Next

        ' Size-saving errors are ignored so a settings failure never blocks hiding the dialog.
        If Not objUISettings Is Nothing Then
            'save dialog size
            objUISettings.SPListDialog_Width = Me.Width
            objUISettings.SPListDialog_Height = Me.Height
            objUISettings.SaveSPListDialogUIValues()
            Err.Clear()
        End If

        'hide and exit
        Me.Hide()
        Exit Sub

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.SelectList")

    End Sub


    Private Sub cmdConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfirm.Click
        'ok button clicked
        SelectList()
    End Sub


    ''' <summary>
    ''' Clears the current pick so a stale list can't be confirmed while retrieval is pending, then
    ''' defers the blocking retrieval to a timer tick so the progress bar and wait label get painted
    ''' first.
    ''' </summary>
    Private Sub ShowAllSharePointLists()
        On Error GoTo L0

        'prevent errors...
        On Error Resume Next

        'clear values
        SelectedListName = ""

        SelectedSiteURL = ""

        'show progress
        pb.Visible = True
        lblWait.Visible = True

        'wait for 1 second, then retrieve all
        tmrRetrieve.Enabled = True

        Err.Clear()

        Exit Sub

L0:

        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.ShowAllSharePointLists")

    End Sub


    Private Sub cmdRetrieveLists_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetrieveLists.Click
        ShowAllSharePointLists()
    End Sub

    ''' <summary>
    ''' Parse any URL, and get its parent SUbSiteUrL...
    ''' </summary>
    ''' <param name="strSubSiteUrL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParentSiteURL(ByVal strSubSiteUrL As String) As String
        On Error GoTo L0

        Dim lPos As Long, strParsedSiteURL As String

        strParsedSiteURL = fncClearEndSlash(strSubSiteUrL)

        If Len(strParsedSiteURL) > 7 Then
            'parse upwards (only if longer than https://
            lPos = InStrRev(strParsedSiteURL, "/")
            strParsedSiteURL = Strings.Left(strParsedSiteURL, CInt(lPos))
        End If

        'get the parent one
        GetParentSiteURL = fncClearEndSlash(strParsedSiteURL)

        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.GetParentSiteURL")
        Exit Function

    End Function

    ''' <summary>
    ''' Rebuilds the tree from scratch. A web is nested under the node whose key equals its parent
    ''' URL only if that parent was already added; otherwise it goes to the root, so nesting depends
    ''' on the order GetAllSites returns.
    ''' </summary>
    Private Sub RetreiveSharePointList(Optional ByVal blnStartUp As Boolean = False)
        On Error GoTo L0

        'retrieve the whole SharePoint Lists...

        Dim allTopLevelWebs As Dictionary(Of String, cField) = Nothing
        Dim allFirstLevelLists As Dictionary(Of String, cField) = Nothing
        Dim iCounter As Integer
        Dim aWebNode As TreeNode = Nothing
        Dim nodChild As TreeNode = Nothing
        Dim aField As cField
        Dim aListField As cField
        Dim aListNode As TreeNode = Nothing
        Dim currentWebNode As TreeNode = Nothing
        Dim strWebURL As String = "", strCheckWebURL As String = ""

        objSharePoint = New cSharePointConnection

        'get lists
        lblWarning.Visible = False

        tvSites.Nodes.Clear()

        If Trim(txtSiteURL.Text) = "" Then
            'just return for now, don't display a message as it's distracting
            Exit Sub
        End If


        'extract the site URL from any list url path given
        'if wrong URL given, this may be incorrect, but a failed connection will be handled by the object below
        objSharePoint.ServerPath = GetSiteURLAndListName(Trim(txtSiteURL.Text), strListName)

        'show progress
        lblWarning.Text = "Please wait... connecting to site!"
        lblWarning.Visible = True

        If objSharePoint.ServerPath <> "" Then

            If objSharePoint.ConnectWebs(False) Then
                allTopLevelWebs = objSharePoint.GetAllSites()

                If Not allTopLevelWebs Is Nothing Then
                    If allTopLevelWebs.Count > 0 Then

                        'save to URL array if successful
                        If saveURLsToRegistry(Trim(txtSiteURL.Text)) Then
                            'add entry into combo box list
                            Me.txtSiteURL.Items.Add(LCase(Trim(txtSiteURL.Text)))
                        End If

                        'show progress
                        lblWarning.Text = "Please wait... retrieving sites and lists"
                        lblWarning.Visible = True

                        For Each aField In allTopLevelWebs.Values()

                            'show progress
                            Application.DoEvents()

                            iCounter = iCounter + 1

                            'just in case
                            On Error GoTo L0

                            'show progress
                            lblWarning.Text = "Please wait... retrieving site " & Chr(39) & aField.sName & Chr(39)

                            strWebURL = GetParentSiteURL(aField.sURL)
                            Dim foundNodes() As TreeNode = tvSites.Nodes.Find(strWebURL, True)
                            If foundNodes.Length > 0 Then
                                currentWebNode = foundNodes(0)
                                'this is a sub site
                                nodChild = currentWebNode.Nodes.Add(aField.sURL, aField.sName & " (" & LCase(aField.sURL) & ")", "site")
                                ' Site tags hold the web URL; NodeClick copies the parent's tag
                                ' into SelectedSiteURL for a list.
                                nodChild.Tag = aField.sURL
                            Else
                                'only show web name as text
                                nodChild = tvSites.Nodes.Add(aField.sURL, aField.sName & " (" & LCase(aField.sURL) & ")", "site")
                                'add real subsite url to  tag
                                nodChild.Tag = aField.sURL
                            End If
                            nodChild.ImageKey = "site"

                            ' GetAllLists always gets exactly one trailing slash.
                            allFirstLevelLists = objSharePoint.GetAllLists(fncClearEndSlash(aField.sURL) & "/")

                            If Not allFirstLevelLists Is Nothing Then
                                If allFirstLevelLists.Count > 0 Then
                                    For Each aListField In allFirstLevelLists.Values()
                                        'show progress
                                        Application.DoEvents()

                                        'in any case list nodes will be unique,
                                        'therefore it can be attach to either subsite,
                                        'or main site

                                        aListNode = nodChild.Nodes.Add(aListField.sURL, aListField.sName, "list")
                                        ' NodeClick treats a tag starting with "{" as a list, so
                                        ' list GUIDs must be in braced form.
                                        aListNode.Tag = aListField.GUID
                                        aListNode.ImageKey = "list"

                                        ' No second argument is passed, so strListName is not
                                        ' touched here.
                                        strCheckWebURL = GetSiteURLAndListName(aListField.sURL)
                                        ' Auto-select needs the list's site URL to equal the site part of the typed
                                        ' URL and the name to match, both case-insensitively.
                                        If LCase(fncClearEndSlash(objSharePoint.ServerPath)) = LCase(fncClearEndSlash(strCheckWebURL)) Then
                                            'if list name matches, then select this list
                                            If LCase(aListField.sName) = LCase(strListName) Then
                                                tvSites.SelectedNode = aListNode
                                                ' Setting SelectedNode in code raises no
                                                ' NodeMouseClick, so the selection fields are filled
                                                ' here.
                                                NodeClick(aListNode)
                                            End If
                                        End If

                                    Next
                                End If
                            End If
                            nodChild = Nothing
                        Next
                    End If

                End If

                lblWarning.Text = ""


            Else
                lblWarning.Text = "Invalid site or credential! Please try again!"
                lblWarning.Visible = True
            End If
        Else
            lblWarning.Text = "Please enter a valid SharePoint website!"
        End If

        tvSites.ExpandAll()

        If Not allTopLevelWebs Is Nothing Then allTopLevelWebs.Clear()
        allTopLevelWebs = Nothing

        If lblWarning.Text = "" Then lblWarning.Visible = False

        If Not allFirstLevelLists Is Nothing Then allFirstLevelLists.Clear()
        allFirstLevelLists = Nothing

        aField = Nothing
        aListField = Nothing


        Exit Sub

L0:
        ' Stops any pending tick so the retrieval does not run again after a failure.
        tmrRetrieve.Enabled = False

        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.RetreiveSharePointList")

    End Sub

    ''' <summary>
    ''' Closing from the title bar counts as a cancel.
    ''' </summary>
    Private Sub fChooseSharePointList_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'cancel and hide
        SelectedListName = ""
        SelectedSiteURL = ""

    End Sub

    ''' <summary>
    ''' Restores size, URL, history and the saved list, then retrieves without the timer; with an
    ''' empty URL retrieval just clears the tree.
    ''' </summary>
    Private Sub fChooseSharePointList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L0

        If objUISettings Is Nothing Then
            objUISettings = New cUISettings
        End If

        objUISettings.ReadSPListDialogUIValues()

        'set size here ...
        Me.Width = objUISettings.SPListDialog_Width
        Me.Height = objUISettings.SPListDialog_Height

        txtSiteURL.Text = objGlobalSettings.FolderSetting.ListSiteURL
        'populate previous URLs
        LoadURLsFromRegistry()

        strListName = objGlobalSettings.FolderSetting.ListName
        SelectedListGUID = objGlobalSettings.FolderSetting.ListGUID

        If Trim(txtSiteURL.Text) = "" Then txtSiteURL.Text = objGlobalSettings.FolderSetting.ListSiteURL

        'populate
        If Trim(txtSiteURL.Text) <> "" Then
            RetreiveSharePointList()
        Else
            'only try once at start up, because it may not have loaded at this condition
            RetreiveSharePointList(True)
        End If

        Exit Sub

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "TTS_M.Form_Load")
    End Sub

    ''' <summary>
    ''' Site nodes reset all three selection fields; list nodes set them from the node text, the
    ''' parent's tag and the node's GUID tag. A tag of Nothing gives an empty Left and is treated as
    ''' a site.
    ''' </summary>
    Private Sub NodeClick(ByVal nodClicked As TreeNode)
        On Error Resume Next


        'if it is a site, just reset
        If Not Strings.Left(nodClicked.Tag, 1) = "{" Then
            SelectedListName = ""
            SelectedSiteURL = ""
            SelectedListGUID = ""

            'reset image index
            nodClicked.SelectedImageKey = "site"
        Else
            'is a list
            SelectedListName = nodClicked.Text
            SelectedSiteURL = nodClicked.Parent.Tag
            SelectedListGUID = nodClicked.Tag

            nodClicked.SelectedImageKey = "selected"
        End If

        Err.Clear()

    End Sub

    ''' <summary>
    ''' Confirms whatever NodeClick last stored; on a site node that is empty, so the warning shows.
    ''' </summary>
    Private Sub tvSites_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvSites.DoubleClick
        SelectList()

    End Sub

    Private Sub tvSites_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvSites.NodeMouseClick

        On Error Resume Next

        NodeClick(e.Node)

        Err.Clear()

    End Sub

    Public Function GetSiteURLAndListName(ByVal strRawURL As String, Optional ByRef strListName As String = "") As String
        'again, bad design... if only add a standard interface class and listurl, etc but not now...

        On Error GoTo L0

        Dim iPos As Integer, strURL As String, iPos2 As Integer, iPos3 As Integer, iPos4 As Integer
        Dim iPos5 As Integer


        ' For now use /LISTS/ to find the begining of the list url / folder url
        'if no match, then just retrieve the whole site url
        'if error, then just return RawURL also
        'MSDN also doesn't say which OS this works with (but know that works in WSS 2.0?)

        'e.g. https://sampleserver/LISTS/MyList
        iPos = InStr(LCase(strRawURL), "/lists/")
        If iPos > 0 Then
            strURL = Strings.Left(strRawURL, iPos)
            iPos2 = InStr(iPos + 7, strRawURL, "/")
            'list url may end without a slash
            If iPos2 = 0 Then iPos2 = Len(strRawURL) + 1
            ' Without a slash after the list name, the name runs to the end of the string.
            strListName = Mid(strRawURL, iPos + 7, iPos2 - (iPos + 7))
            ' Only %20 is decoded; other escapes stay as they are.
            strListName = Replace(strListName, "%20", " ")

            GetSiteURLAndListName = strURL
            Exit Function
        End If

        'e.g. https://sampleserver/_layouts/viewlsts.aspx
        iPos5 = InStr(LCase(strRawURL), "/_layouts/")
        If iPos5 > 0 Then
            strURL = Strings.Left(strRawURL, iPos5)
            GetSiteURLAndListName = strURL
            Exit Function
        End If

        'e.g. https://sampleserver/dev_v1.0/forms/default.aspx
        iPos4 = InStr(LCase(strRawURL), "/forms/")
        If iPos4 > 0 Then
            'URL to be displayed is everything excluding /forms/
            'find the second last "/"
            strURL = Strings.Left(strRawURL, iPos4 - 1)
            iPos3 = InStrRev(strURL, "/")
            strURL = Strings.Left(strRawURL, iPos3)
            GetSiteURLAndListName = strURL
            Exit Function
        End If

        'ok, now, should check what happens when the site page is not default.apsx, e.g. site/ppt/MySite.aspx
        iPos3 = InStrRev(LCase(strRawURL), ".aspx")
        If iPos3 > 0 Then
            'scan for the duplicate last /
            iPos3 = InStrRev(LCase(strRawURL), "/")
            If iPos3 > 0 Then
                'retrieve the url excluding the aspx filename
                strURL = Strings.Left(strRawURL, iPos3)
                GetSiteURLAndListName = strURL
                Exit Function
            End If
        End If

        'constant errors, just give it the benefit of doubt
        GetSiteURLAndListName = strRawURL
        Exit Function


L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "modSharePoint.GetSiteURLAndListName")
        Exit Function

    End Function

    ''' <summary>
    ''' The 530 x 500 minimum applies only when a drag ends; the saved size set at load is not
    ''' clamped.
    ''' </summary>
    Private Sub fChooseSharePointList_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        On Error Resume Next

        If Me.Width < 530 Then
            Me.Width = 530
        End If

        If Me.Height < 500 Then
            Me.Height = 500
        End If

        Err.Clear()
    End Sub


    ''' <summary>
    ''' One-shot: stopping first keeps a later tick from re-entering retrieval while DoEvents runs
    ''' inside it.
    ''' </summary>
    Private Sub tmrRetrieve_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRetrieve.Tick
        On Error GoTo L0

        'stop and disable the timer
        tmrRetrieve.Stop()
        tmrRetrieve.Enabled = False

        'retrieve all
        RetreiveSharePointList()

        'reset UI
        lblWait.Visible = False
        pb.Visible = False

        Exit Sub

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "modSharePoint.tmrRetrieve_Tick")

    End Sub

    ''' <summary>
    ''' History is one CRLF-separated string, newest first; the combo is sorted, so it shows the
    ''' entries alphabetically.
    ''' </summary>
    Private Sub LoadURLsFromRegistry()
        On Error GoTo L0

        Dim strURL As String, arrURLs As Object, vDataRow As Object, strURLList As String


        'prevent error
        On Error Resume Next

        'load value
        strURLList = ReadSettingFromRegistry("", "URLsList", "")

        Debug.Print(strURLList)

        'at start of app, Err is occur, but pass in anyway...
        Err.Clear()

        On Error GoTo L0

        ' A failed read leaves the string Nothing, which equals "" here, so no items are added.
        If strURLList <> "" Then
            'split by line
            arrURLs = Split(strURLList, vbCrLf)

            'process line by line
            For Each vDataRow In arrURLs
                '20080801 add in vDatarow chek to prevent empty data
                If CStr(vDataRow) <> "" Then
                    'add back into combo box list in lowercase
                    Me.txtSiteURL.Items.Add(LCase(vDataRow))
                End If
            Next
        End If

        Exit Sub

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.LoadURLsFromRegistry")
        Exit Sub

    End Sub


    ''' <summary>
    ''' Returns True only for a URL not already stored, compared case-insensitively and ignoring one
    ''' trailing slash. The write failing is ignored and still returns True.
    ''' </summary>
    Private Function saveURLsToRegistry(ByVal strURL As String) As Boolean
        On Error GoTo L0

        Dim blnSaveToURLArray As Boolean, arrURLs As Object, vDataRow As Object, strOrimURLList As String
        Dim strNewURLList As String, lArraySize As Integer


        'prevent error
        On Error Resume Next

        'load original value
        strOrimURLList = ReadSettingFromRegistry("", "URLsList", "")

        Debug.Print(Err.Description)
        Debug.Print(strURL)
        Debug.Print(strOrimURLList)

        'at start of app, Err is occur, but pass in anyway...
        Err.Clear()

        On Error GoTo L0

        'set flag
        blnSaveToURLArray = True

        'scan through registry and see if already exist
        arrURLs = Split(strOrimURLList, vbCrLf)
        If strOrimURLList <> "" Then
            For Each vDataRow In arrURLs
                If vDataRow <> "" Then
                    If LCase(vDataRow) = LCase(strURL) Or LCase(vDataRow) = LCase(strURL) & "/" Or LCase(vDataRow) & "/" = LCase(strURL) Then
                        'do not save to registry, exit
                        blnSaveToURLArray = False
                        Exit For
                    End If
                End If
            Next
        End If

        If blnSaveToURLArray Then
            'set flag
            saveURLsToRegistry = True

            'count the entries kept, BAD design here, should store in another key
            lArraySize = 0

            'limit to 20 times, e.g. from 0 to 19

            strNewURLList = ""
            For Each vDataRow In arrURLs
                If vDataRow <> "" Then
                    ' Keeps at most 19 old entries, so 20 with the new one; e.g. with 25 stored,
                    ' the last 6 are dropped.
                    If lArraySize < 19 Then
                        'add to front as the last top one
                        If strNewURLList = "" Then
                            strNewURLList = LCase(vDataRow)
                        Else
                            strNewURLList = strNewURLList & vbCrLf & LCase(vDataRow)
                        End If
                        lArraySize = lArraySize + 1
                    Else
                        'too many, don't add, thus removing the bottom one
                    End If
                End If
            Next

            'add new one at the top
            If strNewURLList = "" Then
                strNewURLList = LCase(strURL)
            Else
                strNewURLList = LCase(strURL) & vbCrLf & strNewURLList
            End If

            'save
            'prevent error
            On Error Resume Next
            WriteSettingToRegistry("", "URLsList", strNewURLList)
            Err.Clear()

        End If

        Exit Function

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fMain.saveURLsToRegistry")
        Exit Function

    End Function

    Private Sub txtSiteURL_KeyUp(sender As Object, e As KeyEventArgs) Handles txtSiteURL.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' Enter in the box starts a retrieval just like the button.
            ShowAllSharePointLists()
        End If
    End Sub

    Private Sub txtSiteURL_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtSiteURL.SelectedIndexChanged
        ' Picking a history entry retrieves right away.
        ShowAllSharePointLists()
    End Sub
End Class
