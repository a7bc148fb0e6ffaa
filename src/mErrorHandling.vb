' Builds an error report holding the application and Outlook versions, the failing line, routine,
' source, error number, description and OS, then shows it in a modal report form. A separate
' routine opens a prefilled Outlook mail draft carrying a given report text. The report form is
' created once when the module loads and is reused for every error. Each routine catches its own
' runtime errors instead of passing them to the caller.
Imports System.Security
Module mErrorHandling
    Private fErrorReport As frmErrorReport = New frmErrorReport
    Public strErrorMessage As String
    Public Function fileVersionLong() As Long
        fileVersionLong = CLng(Replace(Application.ProductVersion, ".", ""))
    End Function
    Public Function fncAppVersion() As String
        fncAppVersion = Application.ProductVersion
    End Function
    Public Sub subGlobalErrorHandler(ByVal strErrorDescription As String, ByVal intErrorNumber As Long, _
    ByVal intErrorLine As Integer, ByVal strSubRoutine As String)
        ' The caller's error source is kept before the error state is cleared below.
        Dim strSource As String = Err.Source
        ' From here on, any failure jumps to L1, which clears the error and exits, so a broken
        ' report step ends the handler quietly.
        On Error GoTo L1

        Err.Clear()

        ' Topmost windows are lowered first so the modal report dialog is not hidden behind them.
        If My.Forms.fAutomation IsNot Nothing Then
            My.Forms.fAutomation.TopMost = False
        End If
        If fChooseList IsNot Nothing Then
            fChooseList.TopMost = False
        End If
        If fMappingDialog IsNot Nothing Then
            fMappingDialog.TopMost = False
        End If
        If My.Forms.fChooseSharePointList IsNot Nothing Then
            My.Forms.fChooseSharePointList.TopMost = False
        End If

        Dim strError As String = "Publisher Process: " & fncAppVersion() & vbCrLf 'line 4
        strError = strError & "In Outlook version: " & OutlookVersion() & vbCrLf 'line 5 
        strError = strError & "At Line: " & intErrorLine & vbCrLf 'line 6
        strError = strError & "In Function: " & strSubRoutine & vbCrLf 'line 7 
        strError = strError & "Source: " & strSource & vbCrLf 'line 8
        strError = strError & "Exception Number: " & intErrorNumber & vbCrLf 'line 9 
        strError = strError & "Exception Description: " & strErrorDescription & vbCrLf 'line 10
        strError = strError & "OS:" & My.Computer.Info.OSVersion & " (" & My.Computer.Info.OSPlatform & ")" & vbCrLf 'line 11
        strError = strError & "Module Version: " & fncAppVersion() & vbCrLf & vbCrLf 'line 12

        ' fErrorReport is one shared instance, and ShowDialog blocks until the user closes it, so
        ' reports from successive errors appear one after another in the same form.
        With fErrorReport
            .lblBuild.Text = "Build " & OutlookVersion() 'line 13
            .lblTitle.Text = "Publisher Process" 'line 14
            .txtReport.Text = strError 'line 15
            .ShowDialog() 'line 16
        End With

L0:     Exit Sub 'line 17
L1:     Err.Clear()
        Resume L0 'line 18
    End Sub
    Public Sub subOpenEmail(ByVal strToSend As String)
        On Error Resume Next
        'line 1


        subGetOutlook(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox) 'line 2


        Dim olMail As Object

        ' A mail is built only when oua is set; otherwise the routine ends without any visible
        ' result.
        If oua IsNot Nothing Then 'line 3

            olMail = oua.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem) 'line 4

            With olMail 'line 5
                .To = "errors@vendor.example" 'line 6
                .Subject = "Exception: Publisher Process " & fncAppVersion() 'line 7
                .Body = strToSend 'line 8
                ' Save followed by Display opens the draft for the user to review and send by
                ' hand; nothing is sent automatically.
                On Error Resume Next
                .Save() 'line 9 
                .Display() 'line 10
            End With 'line 12
            olMail = Nothing 'line 13
            ' With Resume Next active, Err.Number is nonzero here if any earlier step failed,
            ' including getting Outlook, creating the item or filling its fields.
            If Err.Number <> 0 Then 'line 14
                MsgBox("Failed to send error email using MS Outlook!", MsgBoxStyle.Critical, "Publisher Process") 'line 15
            End If 'line 16
            Err.Clear() 'line 11
        End If 'line 17
        olMail = Nothing 'line 18
    End Sub
End Module
