Imports System.IO

Public Class ErrorReportTests

    <Fact>
    Public Sub An_error_shows_the_report_and_its_send_button_leaves_the_mail_in_Drafts()
        NewEnvironment()
        Dim objMappings As New cMappings
        Dim strReport As String = ""
        ' The environment variable gives the store file's path, which is loaded as XML at the end
        ' to find the drafted mail.
        Dim strStore As String = Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE")

        ' A mapping entry without ";" is an error: the report opens and the pairs before it stay.
        WhenShown(Of frmErrorReport)(Sub(f)
                                         strReport = f.txtReport.Text
                                         f.cmdSend.PerformClick()
                                         ' A mail that Outlook cannot save is reported as not sent.
                                         File.Move(strStore, strStore & ".x")
                                         Directory.CreateDirectory(strStore)
                                         ' The failure is reported in a message box titled
                                         ' "Publisher Process", which is answered OK.
                                         WhenNewForm(Sub(box) box.DialogResult = DialogResult.OK, Sub() f.cmdSend.PerformClick(), "Publisher Process")
                                         Directory.Delete(strStore)
                                         File.Move(strStore & ".x", strStore)
                                         f.cmdClose.PerformClick()
                                     End Sub,
                                     Sub() objMappings.FromString("Subject;Title:Body"))

        Assert.Contains("In Function: cMappings.FromString", strReport)
        Assert.Matches("Source: \S", strReport)
        Assert.Equal({"Subject"}, objMappings.dicList.Keys.ToArray())

        Dim doc As New XmlDocument
        doc.Load(strStore)
        Dim objMail As XmlNode = doc.SelectSingleNode("//Folder[@name='Drafts']/MailItem[To='errors@vendor.example']")
        Assert.NotNull(objMail)
        ' Line endings are reduced to LF on both sides, so only the text itself is compared.
        Assert.Equal(strReport.Replace(vbCrLf, vbLf), objMail.SelectSingleNode("Body").InnerText.Replace(vbCrLf, vbLf))
    End Sub

End Class
