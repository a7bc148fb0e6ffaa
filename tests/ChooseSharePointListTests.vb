Imports System.Net
Imports System.Net.Sockets

Public Class ChooseSharePointListTests

    ' Retrieval runs on the dialog's one-second timer; let the dialog's message loop run until it is done.
    Private Shared Sub Retrieve(ByVal f As fChooseSharePointList, ByVal strURL As String)
        f.txtSiteURL.Text = strURL
        f.cmdRetrieveLists.PerformClick()
        ' The 30-second deadline ends the wait even if retrieval never finishes, so a stuck dialog
        ' fails the assertions instead of hanging the run. The loop keeps going while the timer is
        ' still enabled or pb is still visible, and leaves only when both are done.
        Dim dtDeadline As Date = Now.AddSeconds(30)
        Do While (f.tmrRetrieve.Enabled OrElse f.pb.Visible) AndAlso Now < dtDeadline
            ' DoEvents pumps this thread's message loop, so the dialog's timer Tick and its
            ' repaint can run; without it the timer could never fire inside this loop.
            Application.DoEvents()
        Loop
    End Sub

    Private Shared Function History() As String
        ' The history is the URLsList value under the root settings key, with several URLs joined
        ' by CrLf (as the third test writes it). The "" default makes a missing value compare
        ' equal to an empty history.
        Return ReadSettingFromRegistry("", "URLsList", "")
    End Function

    <Fact>
    Public Sub A_list_URL_lists_the_sites_preselects_the_list_and_Confirm_hands_it_back_to_the_mapping_dialog()
        Dim strDir As String = NewEnvironment()
        Using sp As New SharePointServer(strDir)
            ' These are the common-mapping settings for a new list: the NEW key with an empty
            ' folder path, read before the mapping dialog loads.
            DefaultFolderMode = enDefaultFolderMode.MailFolder
            SelectedRegistryKey = "NEW"
            objGlobalSettings.FolderSetting.strFolderPath = ""
            objGlobalSettings.FolderSetting.ReadFieldsSettings(SelectedRegistryKey)
            Dim dlg As New fCommonMappings
            dlg.FolderSetting = objGlobalSettings.FolderSetting
            dlg.LoadForm()
            Dim strTree As String = "", blnResult As Boolean
            ' The outer handler closes the mapping dialog, and the inner one drives the list
            ' chooser. SelectSiteList is what brings up the chooser, and its return value is kept
            ' in blnResult.
            WhenShown(Of fCommonMappings)(
                Sub(m) m.Close(),
                Sub() WhenShown(Of fChooseSharePointList)(
                    Sub(f)
                        Retrieve(f, sp.SiteURL & "/Lists/Tasks/AllItems.aspx")
                        ' The root site node is found only among the top-level nodes. The subsite
                        ' node is searched through all children because it sits under the root.
                        ' Its children are joined after the root's children, giving one
                        ' pipe-separated string.
                        strTree = String.Join("|", f.tvSites.Nodes.Find(sp.SiteURL, False)(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)) &
                            "|" & String.Join("|", f.tvSites.Nodes.Find(sp.SiteURL & "/team", True)(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                        ' The width is changed before Confirm, so the check below proves Confirm
                        ' stores the dialog width ("640").
                        f.Width = 640
                        f.cmdConfirm.PerformClick()
                    End Sub,
                    Sub() blnResult = dlg.SelectSiteList()))

            Assert.Equal("Mail|Tasks|Calendar|Contacts|Team Site (" & sp.SiteURL & "/team)|Announcements", strTree)
            Assert.True(blnResult)
            Assert.Equal(sp.SiteURL & "/Lists/Tasks", dlg.txtSharePointListURL.Text)
            Assert.Equal(sp.List("Tasks").GetAttribute("ID"), dlg.tCaseListGUID)
            ' The history keeps the address exactly as typed, including the AllItems.aspx page,
            ' but lower-cased.
            Assert.Equal(LCase(sp.SiteURL & "/Lists/Tasks/AllItems.aspx"), History())
            Assert.Equal("640", ReadSettingFromRegistry("", "SPListDialogWidth", ""))
        End Using
    End Sub

    <Fact>
    Public Sub A_site_that_does_not_answer_and_a_Confirm_without_a_list_show_their_warnings()
        NewEnvironment()
        ' Binding port 0 makes the system pick a free loopback port. Stopping the listener
        ' straight away leaves that port with nothing listening, so the retrieval below fails
        ' quickly.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim intPort As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim dlg As New fChooseSharePointList
        Dim strAfterRetrieve As String = "", strAfterConfirm As String = "", blnStillOpen As Boolean
        WhenShown(Of fChooseSharePointList)(
            Sub(f)
                Retrieve(f, "http://127.0.0.1:" & intPort & "/sites/demo")
                ' The text is read only while the warning is visible, so a hidden label leaves ""
                ' and fails the assertion.
                If f.lblWarning.Visible Then strAfterRetrieve = f.lblWarning.Text
                f.cmdConfirm.PerformClick()
                If f.lblWarning.Visible Then strAfterConfirm = f.lblWarning.Text
                blnStillOpen = f.Visible
                f.cmdCancel.PerformClick()
            End Sub,
            Sub() dlg.ShowDialog())

        Assert.Equal("Invalid site or credential! Please try again!", strAfterRetrieve)
        Assert.Equal("Please select a SharePoint list to continue!", strAfterConfirm)
        Assert.True(blnStillOpen)
        ' Joining the two values lets one assertion prove that both the list name and the site URL
        ' are still empty.
        Assert.Equal("", dlg.SelectedListName & dlg.SelectedSiteURL)
        Assert.Equal("", History())
    End Sub

    <Fact>
    Public Sub The_history_lists_at_most_20_sites_newest_first_once_each_and_a_pick_retrieves()
        Dim strDir As String = NewEnvironment()
        Using sp As New SharePointServer(strDir)
            Dim lstOld As New List(Of String)
            For i As Integer = 1 To 20
                lstOld.Add("http://127.0.0.1:1/sites/s" & i)
            Next
            ' These 20 history entries use port 1 and are never retrieved; they only fill the list
            ' to the limit of 20.
            WriteSettingToRegistry("", "URLsList", String.Join(vbCrLf, lstOld))
            Dim dlg As New fChooseSharePointList
            Dim intItems As Integer, intNodes As Integer, strAfterAgain As String = ""
            WhenShown(Of fChooseSharePointList)(
                Sub(f)
                    intItems = f.txtSiteURL.Items.Count
                    ' The first retrieval uses an upper-case URL with a trailing slash. It is
                    ' stored lower-case with the slash kept, and it goes to the front of the list.
                    Retrieve(f, UCase(sp.SiteURL) & "/")
                    ' The same site without the slash adds no second entry. The expected history
                    ' below holds only the slashed form, so this repeat counts as the same site.
                    Retrieve(f, sp.SiteURL)
                    strAfterAgain = History()
                    f.tvSites.Nodes.Clear()
                    ' Nodes are cleared first so the wait below can tell when picking the history
                    ' entry has triggered a new retrieval.
                    f.txtSiteURL.SelectedIndex = f.txtSiteURL.Items.IndexOf(LCase(sp.SiteURL) & "/")
                    Dim dtDeadline As Date = Now.AddSeconds(30)
                    Do While f.tvSites.Nodes.Count = 0 AndAlso Now < dtDeadline
                        Application.DoEvents()
                    Loop
                    ' Seven counts every nested node: the root site, its four lists, the Team Site
                    ' node and its Announcements list.
                    intNodes = f.tvSites.GetNodeCount(True)
                    f.cmdCancel.PerformClick()
                End Sub,
                Sub() dlg.ShowDialog())

            lstOld.RemoveAt(19)
            ' The oldest entry (index 19, s20) drops off the end, and the retrieved site goes in
            ' at the front. The total stays at 20.
            lstOld.Insert(0, LCase(sp.SiteURL) & "/")
            Assert.Equal(20, intItems)
            Assert.Equal(String.Join(vbCrLf, lstOld), strAfterAgain)
            Assert.Equal(7, intNodes)
        End Using
    End Sub

End Class
