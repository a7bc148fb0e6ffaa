''' <summary>
''' Shown modally by subGlobalErrorHandler, which fills lblBuild, lblTitle and txtReport. One
''' instance is reused, so Close only hides it.
''' </summary>
Public Class frmErrorReport

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        ' The report form sits on top, so it steps back while the mail is opened.
        Me.TopMost = False
        subOpenEmail(txtReport.Text)
        Me.TopMost = True
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Hide()
    End Sub

End Class
