Imports System.IO
Imports PrineVio

Public Class PrineVioTests

    <Fact>
    Public Sub MailSettingsSurviveSaveAndLoadWithThePasswordNotInPlainText()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Try
            Dim cMail As New CTMLXmlMail(sPath)
            ' LoadXml on a path that does not yet exist is expected to leave a file there, as
            ' checked next.
            cMail.LoadXml()
            Assert.True(File.Exists(sPath))
            cMail.SetRENRENIAMailPOP("p1", "pop.host", "user", "secret")
            cMail.SetRENRENIAMailToCCAddress(New String() {"a@x", "b@x"}, New String() {"c@x"})
            ' Setting the same account name again replaces its host rather than adding a second
            ' entry, as the read-back below shows.
            cMail.SetRENRENIAMailPOP("p1", "pop.host2", "user", "secret")
            Assert.True(cMail.SaveXmlDocument())
            ' The password must be stored in some other form, yet still read back as secret.
            Assert.DoesNotContain("secret", File.ReadAllText(sPath))

            ' A fresh instance reads only what was saved to disk.
            Dim cRead As New CTMLXmlMail(sPath)
            cRead.LoadXml()
            Assert.Equal(New String() {"pop.host2", "user", "secret"}, cRead.GetRENRENIAMailPOP("p1").ToArray())
            Assert.Equal(New String() {"a@x", "b@x"}, cRead.GetRENRENIAMailAddress("to").ToArray())
            Assert.Equal(New String() {"c@x"}, cRead.GetRENRENIAMailAddress("cc").ToArray())
        Finally
            File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub LoadOfAMissingOrBrokenFileFails()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim cDoc As New CTMLXmlDocument()
        cDoc.SetDocumentPath(sPath)
        Assert.False(cDoc.LoadXmlDocument())
        ' The mismatched closing tag makes the XML malformed, so loading must fail here too.
        File.WriteAllText(sPath, "<a><b></a>")
        Try
            Assert.False(cDoc.LoadXmlDocument())
        Finally
            File.Delete(sPath)
        End Try
    End Sub

End Class
