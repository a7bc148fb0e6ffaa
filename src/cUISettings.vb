''' <summary>
''' Sizes of resizable dialogs, kept in the base settings key between runs.
''' </summary>
Public Class cUISettings

    ' fChooseSharePointList's outer size (its designer client area 514 x 466 plus the frame; also
    ' the smallest size its ResizeEnd allows).
    Private Const intSPListDialogDefaultWidth As Integer = 530
    Private Const intSPListDialogDefaultHeight As Integer = 500

    Public SPListDialog_Width As Integer = intSPListDialogDefaultWidth
    Public SPListDialog_Height As Integer = intSPListDialogDefaultHeight

    ''' <summary>
    ''' A missing value gives the designer size.
    ''' </summary>
    Public Sub ReadSPListDialogUIValues()
        On Error GoTo L0
10:     SPListDialog_Width = CInt(ReadSettingFromRegistry("", "SPListDialogWidth", CStr(intSPListDialogDefaultWidth)))
20:     SPListDialog_Height = CInt(ReadSettingFromRegistry("", "SPListDialogHeight", CStr(intSPListDialogDefaultHeight)))
        Exit Sub
L0:
30:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cUISettings.ReadSPListDialogUIValues")
    End Sub

    Public Sub SaveSPListDialogUIValues()
        On Error GoTo L0
10:     WriteSettingToRegistry("", "SPListDialogWidth", CStr(SPListDialog_Width))
20:     WriteSettingToRegistry("", "SPListDialogHeight", CStr(SPListDialog_Height))
        Exit Sub
L0:
30:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cUISettings.SaveSPListDialogUIValues")
    End Sub

End Class
