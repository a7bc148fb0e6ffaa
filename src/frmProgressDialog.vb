''' <summary>
''' The callers show it and go on working without a message loop, so Show paints it at once. It
''' has no buttons and is closed by EndProgressDialog.
''' </summary>
Public Class frmProgressDialog

    Public Shadows Sub Show()
        On Error Resume Next
        MyBase.Show()
        Application.DoEvents()
        Me.Refresh()
        Err.Clear()
    End Sub

End Class
