Public Class InformationTests
    Private Function StartMain() As GarvoLor.MainForm
        CleanAppDir()
        SaveSettings(New Collections.Specialized.ListDictionary)
        Dim main As GarvoLor.MainForm = OpenMain()
        Return main
    End Function

    <Fact>
    Public Sub RegisterAndUnregisterAreRefusedByTheLicenceServerAndStayTrial()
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

            ' Un-Register asks for the key, and the licence server refuses that too.
            Messages.Clear()
            Ui.OnDialog = Sub(f)
                              For Each c As Control In f.Controls
                                  If TypeOf c Is TextBox Then c.Text = "T01-ABC7-" & Hex(minutes)
                              Next
                              f.AcceptButton.PerformClick()
                          End Sub
            Ui.Run(Sub() main.MenuItem6.PerformClick())
            Assert.Contains(Messages, Function(m) m.StartsWith("EXCEPTION Cannot connect"))
            Assert.EndsWith(" (Trial)", main.Text)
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

    <Fact>
    Public Sub HelpOpensTheGuideBesideTheProgram()
        Dim main = StartMain()
        Try
            ' The start command runs the program in its own folder, where Help finds the guide.
            Directory.SetCurrentDirectory(AppDir())
            Ui.Run(Sub() main.HelpBtn.PerformClick())
            Dim guide As Byte() = File.ReadAllBytes("QMerchant_2_Guide.pdf")
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(guide, 0, 4))
        Finally
            main.Close()
        End Try
    End Sub
End Class
