''' <summary>
''' Progress of a whole-folder publish. PublishWholeFolder sets pb and lblProgress and calls
''' DoEvents between items, so Stop is seen before the next item.
''' </summary>
Public Class frmProgressDialog2

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        blnSkipBatchProcessing = True
        cmdStop.Enabled = False
    End Sub

End Class
