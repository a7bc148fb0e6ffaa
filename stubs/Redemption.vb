' Stand-in for Redemption, the library that gives safe access to Outlook items (reached by
' CreateObject("Redemption.SafeMailItem")). It forwards to the Outlook stand-in's item.
Imports System.Runtime.InteropServices

Namespace Redemption

    <ProgId("Redemption.SafeMailItem")>
    Public Class SafeMailItem
        ' The Outlook item this object reads and writes.
        Public Property Item As Object

        ''' <summary>
        ''' Read-only in this stub, whereas Redemption's SafeMailItem also lets Body be set.
        ''' </summary>
        Public ReadOnly Property Body As String
            Get
                Return Item.Body
            End Get
        End Property

        Public ReadOnly Property HTMLBody As String
            Get
                Return Item.HTMLBody
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return New Attachments(Item.Attachments)
            End Get
        End Property
    End Class

    Public Class Attachments
        Implements IEnumerable
        Private ReadOnly mAttachments As Microsoft.Office.Interop.Outlook.Attachments

        Friend Sub New(ByVal objAttachments As Microsoft.Office.Interop.Outlook.Attachments)
            mAttachments = objAttachments
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mAttachments.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal Index As Integer) As Attachment
            Get
                Return New Attachment(mAttachments.Item(Index))
            End Get
        End Property

        ' Live, as the Outlook collection it walks.
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For Each objAtt As Microsoft.Office.Interop.Outlook.Attachment In mAttachments
                Yield New Attachment(objAtt)
            Next
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly mAttachment As Microsoft.Office.Interop.Outlook.Attachment

        Friend Sub New(ByVal objAttachment As Microsoft.Office.Interop.Outlook.Attachment)
            mAttachment = objAttachment
        End Sub

        ' A MAPI property by tag; the stand-in holds PR_ATTACH_CONTENT_ID (&H3712001E) only.
        Public ReadOnly Property Fields(ByVal PropTag As Integer) As Object
            Get
                ' PropTag is ignored, so every tag gives the content ID here, whereas Redemption's
                ' Fields returns the property the tag names.
                Return mAttachment.ContentID
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return mAttachment.FileName
            End Get
        End Property

        Public Sub SaveAsFile(ByVal Path As String)
            mAttachment.SaveAsFile(Path)
        End Sub

        Public Sub Delete()
            mAttachment.Delete()
        End Sub
    End Class

End Namespace
