' Exchanges window messages with a separate partner process through a hidden native window. Both
' sides register the same message names with RegisterWindowMessage, so they get matching message
' ids. This object creates a window with a fixed caption and finds the partner's window by its
' title. Outgoing messages are posted rather than sent, so the call returns without waiting for
' the partner.
Option Strict On
Option Explicit On

Public Class clsWindowMessaging


    Inherits NativeWindow

    Implements IDisposable



    Private Const MSG_VB6_TO_VBNET As String = "MCL_VB6_TO_VBNET"
    Private Const MSG_VBNET_TO_VB6 As String = "MCL_VBNET_TO_VB6"

    Public VB6_WINDOWTITLE_SERVER As String
    Private Const VBNET_WINDOWTITLE_SERVER As String = "ELREVANPublisherOutlookToSharePoint"


    Private Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As IntPtr
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As IntPtr, ByVal wParam As Int32, ByVal lParam As Int32) As IntPtr


    ''' <summary>
    ''' Every message, the recognised id included, is passed on to the base handler after the check.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Without user32 (Mono off Windows) no message id can be registered, so none is recognised.
        Try
        Select Case m.Msg
            Case VB6_TO_VBNET_MessageId.ToInt32


        End Select
        Catch ex As EntryPointNotFoundException
        End Try

        MyBase.WndProc(m)
    End Sub


    ''' <summary>
    ''' intMode travels as wParam, with lParam set to 0. If no window with the partner title exists,
    ''' nothing is posted, and the result is Nothing in every case.
    ''' </summary>
    Public Function SendMessageToVB6(ByVal intMode As Integer) As Object

        Dim hwndServer As IntPtr = VB6_WindowHandle
        Dim intMessageId As IntPtr = VBNET_TO_VB6_MessageId

        If hwndServer.Equals(IntPtr.Zero) = False Then
            Call PostMessage(hwndServer, intMessageId, intMode, 0)
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' The window is looked up on every access, so the partner may start after this object is
    ''' created.
    ''' </summary>
    Public ReadOnly Property VB6_WindowHandle() As IntPtr
        Get
            Return FindWindow(Nothing, VB6_WINDOWTITLE_SERVER)
        End Get
    End Property

    Dim alngVB6_TO_VBNET_MessageId As IntPtr
    ''' <summary>
    ''' Zero means the id is not yet registered, so it is requested on first use and then cached. A
    ''' failed registration returns zero and is retried on the next access.
    ''' </summary>
    Public ReadOnly Property VB6_TO_VBNET_MessageId() As IntPtr
        Get
            If (alngVB6_TO_VBNET_MessageId.Equals(IntPtr.Zero)) Then
                alngVB6_TO_VBNET_MessageId = RegisterWindowMessage(MSG_VB6_TO_VBNET)
            End If
            Return alngVB6_TO_VBNET_MessageId
        End Get
    End Property

    Dim alngVBNET_TO_VB6_MessageId As IntPtr
    Public ReadOnly Property VBNET_TO_VB6_MessageId() As IntPtr
        Get
            If (alngVBNET_TO_VB6_MessageId.Equals(IntPtr.Zero)) Then
                alngVBNET_TO_VB6_MessageId = RegisterWindowMessage(MSG_VBNET_TO_VB6)
            End If
            Return alngVBNET_TO_VB6_MessageId
        End Get
    End Property

    ''' <summary>
    ''' strApp selects the partner window title: "DATA" or "TEAM". Any other value leaves the title
    ''' unset.
    ''' </summary>
    Public Sub New(ByVal strApp As String)
        Dim cp As New CreateParams()

        If strApp = "DATA" Then
            VB6_WINDOWTITLE_SERVER = "DataPublisherClientAddin"
        ElseIf strApp = "TEAM" Then
            VB6_WINDOWTITLE_SERVER = "TeamPublisherManagerAddin"
        End If

        cp.Caption = VBNET_WINDOWTITLE_SERVER
        Me.CreateHandle(cp)
    End Sub

    ''' <summary>
    ''' Only destroys the window when a handle exists, so calling Dispose twice is harmless.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Me.Handle.Equals(IntPtr.Zero) = False Then
            Me.DestroyHandle()
        End If
    End Sub

End Class
