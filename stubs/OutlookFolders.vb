' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' folders (MAPIFolder), the Folders collection and a folder's Items.
Namespace Microsoft.Office.Interop.Outlook

    Public Class MAPIFolder
        Friend ReadOnly mParent As MAPIFolder
        Friend ReadOnly intDefaultFolder As Integer
        Friend ReadOnly colFolders As New List(Of MAPIFolder)
        Friend ReadOnly colItems As New List(Of OutlookItem)

        Friend Sub New(ByVal objParent As MAPIFolder, ByVal strName As String, ByVal strEntryID As String, ByVal strStoreID As String, ByVal intItemType As OlItemType, ByVal intDefault As Integer)
            mParent = objParent
            Name = strName
            EntryID = strEntryID
            StoreID = strStoreID
            DefaultItemType = intItemType
            intDefaultFolder = intDefault
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property EntryID As String
        Public ReadOnly Property StoreID As String
        Public ReadOnly Property DefaultItemType As OlItemType

        ' "\\<mailbox>\<folder>\..."
        Public ReadOnly Property FolderPath As String
            Get
                If mParent Is Nothing Then Return "\\" & Name
                Return mParent.FolderPath & "\" & Name
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return New Items(Me)
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(colFolders)
            End Get
        End Property
    End Class

    Public Class Folders
        Implements IEnumerable
        Private ReadOnly colList As List(Of MAPIFolder)

        Friend Sub New(ByVal colFolders As List(Of MAPIFolder))
            colList = colFolders
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Only enumeration is offered in this stub; Outlook's Folders also has Count, Item and
            ' Add.
            Return colList.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Items
        Implements IEnumerable
        Private ReadOnly mFolder As MAPIFolder

        Friend Sub New(ByVal objFolder As MAPIFolder)
            mFolder = objFolder
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mFolder.colItems.Count
            End Get
        End Property

        ' Enumerates a copy, so items may be saved or deleted inside the loop.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' This differs from Outlook, where deleting items inside a For Each over Items makes
            ' the loop skip items.
            Return mFolder.colItems.ToArray().GetEnumerator()
        End Function
    End Class

End Namespace
