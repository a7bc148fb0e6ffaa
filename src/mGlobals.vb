''' <summary>
''' State shared by Sub Main, the dialogs and the publishing code for one run.
''' </summary>
Public Module mGlobals

    ''' <summary>
    ''' Values sent to the companion add-in through subSendMessage.
    ''' </summary>
    Public Enum enMessage
        EndOption = 0
    End Enum

    Public objGlobalSettings As cGlobalSettings
    Public objSharePoint As cSharePointConnection
    Public objUISettings As cUISettings
    ''' <summary>
    ''' Set by a mapping dialog's Save and read by the caller that opened it.
    ''' </summary>
    Public objSelectedFolderSetting As cFolderSetting
    ''' <summary>
    ''' Set by the batch progress dialog's stop button; the publishing loops end when they see it.
    ''' </summary>
    Public blnSkipBatchProcessing As Boolean
    Public mWindowMessagingClass As clsWindowMessaging

    Public fList As fChooseLists
    Public fChooseList As fChooseSharePointList
    Public fMappingDialog As fMappings
    Public fCommonList As fChooseCommonLists
    Public fCommonMappingDialog As fCommonMappings
    Public fProgressDialog As frmProgressDialog = New frmProgressDialog

    ''' <summary>
    ''' Best effort: the companion add-in may not be there, so any error is ignored.
    ''' </summary>
    Public Sub subSendMessage(ByVal lngMessage As Long)
        On Error Resume Next
        mWindowMessagingClass.SendMessageToVB6(lngMessage)
        Err.Clear()
    End Sub

    Public Sub EndProgressDialog()
        On Error Resume Next
        If fProgressDialog IsNot Nothing Then fProgressDialog.Close()
        fProgressDialog = Nothing
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Releases what the run holds before the program ends.
    ''' </summary>
    Public Sub subEnd()
        On Error Resume Next
        If mWindowMessagingClass IsNot Nothing Then mWindowMessagingClass.Dispose()
        mWindowMessagingClass = Nothing
        objSharePoint = Nothing
        ounCurrNameSpace = Nothing
        oua = Nothing
        Err.Clear()
    End Sub

    ''' <summary>
    ''' "http://s/site/" and "http://s/site" both give "http://s/site".
    ''' </summary>
    Public Function fncClearEndSlash(ByVal strURL As String) As String
        fncClearEndSlash = strURL
        Do While Right(fncClearEndSlash, 1) = "/"
            fncClearEndSlash = Left(fncClearEndSlash, Len(fncClearEndSlash) - 1)
        Loop
    End Function

End Module
