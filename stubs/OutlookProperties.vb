' Stand-in for the Outlook host's object model (reached by CreateObject("Outlook.Application")):
' an item's ItemProperties, UserProperties and Attachments.
Imports System.IO

Namespace Microsoft.Office.Interop.Outlook

    Public Class ItemProperties
        Private ReadOnly colList As List(Of ItemProperty)

        Friend Sub New(ByVal colProps As List(Of ItemProperty))
            colList = colProps
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return colList.Count
            End Get
        End Property

        ' By 0-based index, or by name (any case; Nothing when missing).
        Default Public ReadOnly Property Item(ByVal Index As Object) As ItemProperty
            Get
                If TypeOf Index Is String Then
                    For Each objProp As ItemProperty In colList
                        If String.Equals(objProp.Name, Index, StringComparison.OrdinalIgnoreCase) Then Return objProp
                    Next
                    Return Nothing
                End If
                Return colList(CInt(Index))
            End Get
        End Property
    End Class

    Public Class ItemProperty
        Private ReadOnly mItem As OutlookItem
        Private ReadOnly mUserProp As UserProperty

        Friend Sub New(ByVal objItem As OutlookItem, ByVal strName As String, ByVal intType As OlUserPropertyType, ByVal objUserProp As UserProperty)
            mItem = objItem
            Name = strName
            Type = intType
            mUserProp = objUserProp
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As OlUserPropertyType

        Public ReadOnly Property IsUserProperty As Boolean
            Get
                Return mUserProp IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Read-only in this stub; Outlook's ItemProperty.Value can also be set.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                If mUserProp IsNot Nothing Then Return mUserProp.Value
                Return mItem.GetType().GetProperty(Name).GetValue(mItem, Nothing)
            End Get
        End Property
    End Class

    Public Class UserProperties
        Private ReadOnly mItem As OutlookItem

        Friend Sub New(ByVal objItem As OutlookItem)
            mItem = objItem
        End Sub

        ' By name, any case; Nothing when missing.
        Public Function Find(ByVal Name As String) As UserProperty
            ' Only Find and Add are offered here; Outlook's UserProperties also has Count, Item
            ' and Remove.
            For Each objProp As UserProperty In mItem.colUserProps
                If String.Equals(objProp.Name, Name, StringComparison.OrdinalIgnoreCase) Then Return objProp
            Next
            Return Nothing
        End Function

        ' The stand-in keeps no folder field list, so AddToFolderFields changes nothing.
        Public Function Add(ByVal Name As String, ByVal Type As OlUserPropertyType, Optional ByVal AddToFolderFields As Object = Nothing) As UserProperty
            Dim objProp As UserProperty = Find(Name)
            If objProp Is Nothing Then
                objProp = New UserProperty(Name, Type)
                mItem.colUserProps.Add(objProp)
            End If
            Return objProp
        End Function
    End Class

    Public Class UserProperty
        Friend objValue As Object

        Friend Sub New(ByVal strName As String, ByVal intType As OlUserPropertyType)
            Name = strName
            Type = intType
            objValue = OutlookStore.ConvertTo(Nothing, OutlookStore.NetType(intType))
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As OlUserPropertyType

        ' Converted to the property's type when set.
        Public Property Value As Object
            Get
                Return objValue
            End Get
            Set(ByVal varValue As Object)
                objValue = OutlookStore.ConvertTo(varValue, OutlookStore.NetType(Type))
            End Set
        End Property
    End Class

    Public Class Attachments
        Implements IEnumerable
        Private ReadOnly mItem As OutlookItem

        Friend Sub New(ByVal objItem As OutlookItem)
            mItem = objItem
        End Sub

        ''' <summary>
        ''' Attachments cannot be added through this stub, while Outlook's Attachments has Add.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return mItem.colAttachments.Count
            End Get
        End Property

        ' Counts from 1, as Outlook does.
        Public ReadOnly Property Item(ByVal Index As Integer) As Attachment
            Get
                Return mItem.colAttachments(Index - 1)
            End Get
        End Property

        ' Walks the live collection by position, as Outlook does, so a deletion inside the loop
        ' skips the attachment after the deleted one.
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim i As Integer = 0
            While i < mItem.colAttachments.Count
                Yield mItem.colAttachments(i)
                i += 1
            End While
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly mItem As OutlookItem
        Friend ReadOnly bytData As Byte()

        Friend Sub New(ByVal objItem As OutlookItem, ByVal strFileName As String, ByVal strContentID As String, ByVal bytContent As Byte())
            mItem = objItem
            FileName = strFileName
            ' Outlook's Attachment has no ContentID property; there the content ID is read through
            ' its PropertyAccessor instead.
            ContentID = strContentID
            bytData = bytContent
        End Sub

        Public ReadOnly Property FileName As String
        ' The content ID an HTML body refers to as "cid:..." for an inline image; "" otherwise.
        Public ReadOnly Property ContentID As String

        Public Sub SaveAsFile(ByVal Path As String)
            File.WriteAllBytes(Path, bytData)
        End Sub

        ' The item's Save keeps the removal.
        Public Sub Delete()
            mItem.colAttachments.Remove(Me)
        End Sub
    End Class

End Namespace
