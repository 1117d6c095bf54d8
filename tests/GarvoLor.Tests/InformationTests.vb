Public Class InformationTests
    Private Function StartMain() As GarvoLor.MainForm
        CleanAppDir()
        SaveSettings(New Collections.Specialized.ListDictionary)
        Dim main As GarvoLor.MainForm = OpenMain()
        Return main
    End Function

    <Fact>
    Public Sub RegisterIsRefusedByTheLicenceServerAndStaysTrial()
        Dim main = StartMain()
        Try
            ' A key of the right form that has not expired: the licence server is asked, and cannot
            ' be reached from here, which is a refusal.
            Dim minutes As Long = CLng(DateDiff("n", #3/1/1967#, Now.AddYears(1)))
            Ui.OnDialog = Sub(f)
                              Dim reg = DirectCast(f, GarvoLor.RegEntry)
                              reg.TextBox1.Text = "T01-ABC7-" & Hex(minutes)
                              reg.Button1.PerformClick()
                          End Sub
            Ui.Run(Sub() main.MenuItem5.PerformClick())
            Assert.Contains(Messages, Function(m) m.StartsWith("EXCEPTION Cannot connect"))
            Assert.EndsWith(" (Trial)", main.Text)
            Assert.Equal("", main.pSec.regKey)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SupportRequestChecksTheAddressAndTheDescriptionBeforeSending()
        Dim main = StartMain()
        Try
            main.MenuItem9.PerformClick()
            Dim support = Application.OpenForms.OfType(Of GarvoLor.SupportDialog)().Single()
            support.emailadr.Text = "not an address"
            support.Text1.Text = "The card form does not open."
            Ui.Run(Sub() support.Send_Button.PerformClick())
            Assert.NotEqual("", support.ErrorProvider1.GetError(support.emailadr))
            support.emailadr.Text = "owner@shop.example.com"
            support.Text1.Text = "Help"
            Ui.Run(Sub() support.Send_Button.PerformClick())
            Assert.NotEqual("", support.ErrorProvider1.GetError(support.Text1))
            Assert.True(support.Visible)
            ' Both checked: the diagnostics are sent and the dialog closes.
            support.Text1.Text = "The card form does not open."
            Ui.Run(Sub() support.Send_Button.PerformClick())
            Assert.False(support.Visible)
        Finally
            main.Close()
        End Try
    End Sub
End Class
