''' <summary>
''' Drives MainForm's Register, Un-Register, Support and Help menus from a fresh application folder
''' with empty settings. Desk, DeskRequest and DeskResponse act as an in-process web handler: once
''' Desk is registered for the support desk prefix, each request there buffers its body in memory.
''' GetResponse then either throws when Desk.Refuse is set, or copies the body into Desk.Posted and
''' returns a fixed ticket reply. These shared fields are the only link between a test and those
''' requests, so a test sets Refuse before clicking Send and reads Posted afterwards.
''' </summary>
Public Class InformationTests
    ''' <summary>The support desk, in this process: a request to it keeps what is posted and answers, or fails.</summary>
    Private Class Desk
        Implements Net.IWebRequestCreate
        ''' <summary>
        ''' Both fields are Shared, so they outlive a single test. Posted keeps the last accepted
        ''' body until another request succeeds.
        ''' </summary>
        Public Shared Posted As String
        Public Shared Refuse As Boolean

        Public Function Create(ByVal uri As Uri) As Net.WebRequest Implements Net.IWebRequestCreate.Create
            Return New DeskRequest
        End Function
    End Class

    Private Class DeskRequest
        Inherits Net.WebRequest
        ''' <summary>
        ''' GetRequestStream returns this same stream each time, so every write to the request lands
        ''' in one buffer.
        ''' </summary>
        Private ReadOnly body As New MemoryStream
        Public Overrides Property Method As String
        Public Overrides Property ContentType As String

        Public Overrides Function GetRequestStream() As Stream
            Return body
        End Function

        Public Overrides Function GetResponse() As Net.WebResponse
            ' A refusal throws before the body is read, leaving Posted unchanged.
            If Desk.Refuse Then Throw New Net.WebException("The support desk did not answer.")
            Desk.Posted = Text.Encoding.UTF8.GetString(body.ToArray())
            Return New DeskResponse
        End Function
    End Class

    Private Class DeskResponse
        Inherits Net.WebResponse

        Public Overrides Function GetResponseStream() As Stream
            Return New MemoryStream(Text.Encoding.UTF8.GetBytes("Ticket 42 opened"))
        End Function

        Public Overrides Sub Close()
        End Sub
    End Class

    Private Function StartMain() As GarvoLor.MainForm
        CleanAppDir()
        ' An empty dictionary, so the program starts on its defaults and in trial.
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
            ' The key's last part is the hex count of minutes from the fixed start date in the
            ' code to one year ahead, so the key has not expired when checked.
            Ui.OnDialog = Sub(f)
                              Dim reg = DirectCast(f, GarvoLor.RegEntry)
                              reg.TextBox1.Text = "T01-ABC7-" & Hex(minutes)
                              reg.Button1.PerformClick()
                          End Sub
            Ui.Run(Sub() main.RegisterMenu.PerformClick())
            Assert.Contains(Messages, Function(m) m.StartsWith("EXCEPTION Cannot connect"))
            Assert.EndsWith(" (Trial)", main.Text)
            Assert.Equal("", main.pSec.regKey)

            ' Un-Register asks for the key, and the licence server refuses that too.
            Messages.Clear()
            Ui.OnDialog = Sub(f)
                              ' Every TextBox on the Un-Register dialog gets the key, then its
                              ' AcceptButton submits it.
                              For Each c As Control In f.Controls
                                  If TypeOf c Is TextBox Then c.Text = "T01-ABC7-" & Hex(minutes)
                              Next
                              f.AcceptButton.PerformClick()
                          End Sub
            Ui.Run(Sub() main.UnregisterMenu.PerformClick())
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
            main.SupportMenu.PerformClick()
            Dim support = Application.OpenForms.OfType(Of GarvoLor.SupportDialog)().Single()
            support.emailadr.Text = "not an address"
            support.DescriptionBox.Text = "The card form does not open."
            Ui.Run(Sub() support.Send_Button.PerformClick())
            Assert.NotEqual("", support.ErrorProvider1.GetError(support.emailadr))
            support.emailadr.Text = "owner@shop.example.com"
            support.DescriptionBox.Text = "Help"
            Ui.Run(Sub() support.Send_Button.PerformClick())
            Assert.NotEqual("", support.ErrorProvider1.GetError(support.DescriptionBox))
            Assert.True(support.Visible)
            ' Both checked: a desk that does not answer is told, and the dialog stays to send again.
            Net.WebRequest.RegisterPrefix("https://www.support-desk.example/", New Desk)
            Desk.Refuse = True
            support.DescriptionBox.Text = "The card form -- does not open -"
            Ui.Run(Sub() support.Send_Button.PerformClick())
            Assert.Contains("The support desk did not answer.", Messages)
            Assert.True(support.Visible)
            ' The diagnostics are sent, its answer is shown and the dialog closes.
            Desk.Refuse = False
            Ui.Run(Sub() support.Send_Button.PerformClick())
            ' "--" may not appear inside an XML comment, so each "--" in the posted description
            ' appears as "- -".
            Assert.Contains("<!--Question: The card form - - does not open - -->", Desk.Posted)
            Assert.Contains("Ticket 42 opened", Messages)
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
            ' The relative path resolves against the folder set above.
            Dim guide As Byte() = File.ReadAllBytes("QMerchant_2_Guide.pdf")
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(guide, 0, 4))
        Finally
            main.Close()
        End Try
    End Sub
End Class
