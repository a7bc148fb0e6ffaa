' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' Application, NameSpace, Explorer and the current user, over the store in OutlookStore.vb.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    <ProgId("Outlook.Application")>
    Public Class Application
        Private ReadOnly mNameSpace As New [NameSpace]

        Public ReadOnly Property Version As String
            Get
                ' Gives this assembly's version here, not the version of the installed Outlook
                ' that Outlook reports.
                Return GetType(Application).Assembly.GetName().Version.ToString()
            End Get
        End Property

        ''' <summary>
        ''' The Type argument is ignored in this stub; Outlook supports only "MAPI" here.
        ''' </summary>
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            Return mNameSpace
        End Function

        ''' <summary>
        ''' Always returns an Explorer here, while Outlook returns Nothing when no explorer window
        ''' is open.
        ''' </summary>
        Public Function ActiveExplorer() As Explorer
            Return New Explorer(mNameSpace.mStore)
        End Function

        ' An unsaved item; its Save puts it in the kind's default folder.
        Public Function CreateItem(ByVal ItemType As OlItemType) As Object
            Return mNameSpace.mStore.NewItem(ItemType, Nothing)
        End Function
    End Class

    Public Class [NameSpace]
        Friend ReadOnly mStore As OutlookStore

        Friend Sub New()
            mStore = New OutlookStore()
        End Sub

        Public ReadOnly Property CurrentUser As Recipient
            Get
                Return New Recipient(mStore.strCurrentUser)
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(mStore.colRoots)
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
            Return mStore.DefaultFolder(FolderType)
        End Function

        Public Function GetFolderFromID(ByVal EntryIDFolder As String, Optional ByVal EntryIDStore As Object = Nothing) As MAPIFolder
            For Each objFolder As MAPIFolder In mStore.AllFolders()
                If String.Equals(objFolder.EntryID, EntryIDFolder, StringComparison.OrdinalIgnoreCase) AndAlso InStore(objFolder, EntryIDStore) Then Return objFolder
            Next
            Throw OutlookStore.NotFound()
        End Function

        Public Function GetItemFromID(ByVal EntryIDItem As String, Optional ByVal EntryIDStore As Object = Nothing) As Object
            For Each objFolder As MAPIFolder In mStore.AllFolders()
                For Each objItem As OutlookItem In objFolder.colItems
                    If String.Equals(objItem.EntryID, EntryIDItem, StringComparison.OrdinalIgnoreCase) AndAlso InStore(objFolder, EntryIDStore) Then Return objItem
                Next
            Next
            Throw OutlookStore.NotFound()
        End Function

        Private Shared Function InStore(ByVal objFolder As MAPIFolder, ByVal varStoreID As Object) As Boolean
            Return varStoreID Is Nothing OrElse CStr(varStoreID) = "" OrElse String.Equals(objFolder.StoreID, CStr(varStoreID), StringComparison.OrdinalIgnoreCase)
        End Function

        ' A plain modal dialog listing every folder path; Nothing on cancel.
        Public Function PickFolder() As MAPIFolder
            Dim colAll As List(Of MAPIFolder) = mStore.AllFolders()
            Using frm As New Form, lst As New ListBox, cmdOK As New Button, cmdCancel As New Button
                frm.Text = "Select Folder"
                frm.ClientSize = New Size(360, 300)
                frm.FormBorderStyle = FormBorderStyle.FixedDialog
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.MinimizeBox = False
                frm.MaximizeBox = False
                lst.SetBounds(8, 8, 344, 252)
                For Each objFolder As MAPIFolder In colAll
                    lst.Items.Add(objFolder.FolderPath)
                Next
                lst.SelectedIndex = lst.Items.IndexOf(mStore.strCurrentFolder)
                AddHandler lst.DoubleClick, Sub() If lst.SelectedIndex >= 0 Then frm.DialogResult = DialogResult.OK
                cmdOK.Text = "OK"
                cmdOK.DialogResult = DialogResult.OK
                cmdOK.SetBounds(196, 268, 75, 23)
                cmdCancel.Text = "Cancel"
                cmdCancel.DialogResult = DialogResult.Cancel
                cmdCancel.SetBounds(277, 268, 75, 23)
                frm.Controls.AddRange(New Control() {lst, cmdOK, cmdCancel})
                frm.AcceptButton = cmdOK
                frm.CancelButton = cmdCancel
                If frm.ShowDialog() = DialogResult.OK AndAlso lst.SelectedIndex >= 0 Then Return colAll(lst.SelectedIndex)
            End Using
            Return Nothing
        End Function
    End Class

    Public Class Explorer
        Private ReadOnly mStore As OutlookStore

        Friend Sub New(ByVal objStore As OutlookStore)
            mStore = objStore
        End Sub

        ' The folder named by the store file's currentFolder attribute.
        Public ReadOnly Property CurrentFolder As MAPIFolder
            Get
                For Each objFolder As MAPIFolder In mStore.AllFolders()
                    If String.Equals(objFolder.FolderPath, mStore.strCurrentFolder, StringComparison.OrdinalIgnoreCase) Then Return objFolder
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class Recipient
        Public ReadOnly Property Name As String

        Friend Sub New(ByVal strName As String)
            Name = strName
        End Sub
    End Class

End Namespace
