' Collects an email address and a problem description, checks them, then builds an XML diagnostics
' document and posts it over HTTP to a support endpoint. Send_Button_Click checks both fields
' through ErrorProvider1 and calls sendmail only when neither has an error. sendmail gathers
' version, registration, settings, today's log files and several XSL files into comments and child
' elements, adds spaces after hyphens in comments, posts the document and shows any non-blank
' reply. Registration, settings and accounting-access data come from the MainForm in myparent.
Imports System.Text.RegularExpressions

Public Class SupportDialog

    ''' <summary>
    ''' Owning form. sendmail reads its pSec, qbAccess and Settings, and reads qbAccess outside any
    ''' Try, so myparent must be set before Send is clicked.
    ''' </summary>
    Public myparent As MainForm


    ''' <summary>
    ''' TicketLabel keeps its designer text; the other captions come from resources.
    ''' </summary>
    Private Sub SupportDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.EvvaTroSupportRequest
        DescriptionLabel.Text = My.Resources.ProblemDescription
        EmailLabel.Text = My.Resources.Enteryouremailaddress
        Cancel_Button.Text = My.Resources.Cancel
        Send_Button.Text = My.Resources.OK

    End Sub

  
    Private Sub Send_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Send_Button.Click
        ' Clearing first drops errors left by an earlier attempt, so the GetError checks below see
        ' only this attempt's results.
        Me.ErrorProvider1.Clear()

        ' Local part allows letters, digits, _ - + and dots. The domain is dotted labels or a
        ' bracketed IPv4 prefix, ending in 2 or more letters or 1 to 3 digits.
        Dim emailPattern As String = "^([a-zA-Z0-9_\-\.\+]+)@((\[[0-9]{1,3}\." & _
         "[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\" & _
         ".)+))([a-zA-Z]{2,}|[0-9]{1,3})(\]?)$"
        Dim m As Match

        m = Regex.Match(Me.emailadr.Text, emailPattern)

        If m.Success Then
            Me.ErrorProvider1.SetError(Me.emailadr, "")
        Else
            Me.ErrorProvider1.SetError(Me.emailadr, My.Resources.PleaseEnterAValidEmailAddress)
            Me.emailadr.Tag = Nothing
        End If

        If Me.ErrorProvider1.GetError(Me.emailadr).Length > 0 Then
            Exit Sub
        End If

        ' Length counts whitespace, so ten spaces pass here; sendmail's Trim check is what catches
        ' that case.
        If Me.DescriptionBox.Text.Length < 10 Then
            Me.ErrorProvider1.SetError(Me.DescriptionBox, My.Resources.PleaseDescribeYourProblem)
            Me.DescriptionBox.Tag = Nothing
        End If

        If Me.ErrorProvider1.GetError(Me.DescriptionBox).Length > 0 Then
            Exit Sub
        End If

        sendmail()

    End Sub


    Private Sub sendmail()

        ' DialogResult is already OK when either blank-field check below exits early.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        ' The regex in Send_Button_Click already rejects a blank address; the description check
        ' below is the one that catches whitespace-only text.
        If Trim(Me.emailadr.Text) = "" Then
            MsgBox(My.Resources.Enteryouremailaddress)
            Exit Sub
        
        End If

        If Trim(Me.DescriptionBox.Text) = "" Then
            MsgBox(My.Resources.Pleaseenteryoursupportquestion)
            Exit Sub
        End If


        Me.Cursor = Cursors.WaitCursor

        Dim supporturl As String = "https://www.support-desk.example/supportrequest.asp"

        ' Today is the fallback install date, kept whenever the serial has no dash or its prefix
        ' cannot be read.
        Dim installdate As Date = Date.Today
        Try
            Dim serialHex As String
            Dim dashIndex As Integer
            dashIndex = myparent.pSec.serial.IndexOf("-")
            ' This takes the characters before the dash, minus the last one: for "1A0-..."
            ' dashIndex is 3, giving "1A". With no dash, IndexOf returns -1, Substring gets a
            ' length of -2 and throws, and the Catch keeps the fallback date.
            serialHex = myparent.pSec.serial.Substring(0, dashIndex - 1)
            Dim minutes As Double
            minutes = Val("&H" & serialHex)
            ' Val reads the "&H" prefix as hexadecimal, so "1A" gives 26, added as minutes ("n")
            ' to the fixed base date.
            installdate = DateAdd("n", minutes, New DateTime(1967, 3, 1))
        Catch ex As Exception

        End Try


        Dim exdoc As New System.Xml.XmlDocument
        ' Log and XSL elements go inside this ProblemDescription root, while each AppendChild on
        ' exdoc itself adds a comment at document level after the root.
        exdoc.LoadXml("<?xml version=""1.0"" ?><ProblemDescription />")

        Dim asm As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim mainver As Version = asm.GetName.Version
        exdoc.AppendChild(exdoc.CreateComment("QMerchant " & mainver.ToString))
        exdoc.AppendChild(exdoc.CreateComment("QuickBooks Information"))
        If Me.myparent.qbAccess IsNot Nothing Then
            exdoc.AppendChild(exdoc.CreateComment(Me.myparent.qbAccess.QBInfo))
        End If
        Try
            ' One Try covers these lines, so if any one throws, for example when pSec is Nothing,
            ' the remaining general lines are skipped.
            exdoc.AppendChild(exdoc.CreateComment("General Information"))
            exdoc.AppendChild(exdoc.CreateComment("Email: " & Me.emailadr.Text))
            exdoc.AppendChild(exdoc.CreateComment("Question: " & Me.DescriptionBox.Text))
            exdoc.AppendChild(exdoc.CreateComment("Ticket: " & Me.SupTicket.Text))
            exdoc.AppendChild(exdoc.CreateComment("Registration: " & Me.myparent.pSec.regKey))
            exdoc.AppendChild(exdoc.CreateComment("Serial:" & Me.myparent.pSec.serial))
            exdoc.AppendChild(exdoc.CreateComment("Installation Date: " & installdate))
            exdoc.AppendChild(exdoc.CreateComment("Data Directory: " & common.getAppDirectory))
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("qbxmlreq.txt"))
        Try
            ' Each log name is today's date in yyyyMMdd form plus a fixed suffix. If the read
            ' fails, the section label above stays with no content after it.
            exdoc.AppendChild(exdoc.CreateComment(common.readrequest(Date.Now.ToString("yyyyMMdd") & "qbxmlreq.txt")))
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("qbxmlresult.txt"))
        Try
            exdoc.AppendChild(exdoc.CreateComment(common.readrequest(Date.Now.ToString("yyyyMMdd") & "qbxmlresult.txt")))
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("CommonLog"))
        Try
            exdoc.AppendChild(exdoc.CreateComment(common.readrequest(Date.Now.ToString("yyyyMMdd") & "commonlog.txt")))
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("Settings"))
        Try
            exdoc.AppendChild(exdoc.CreateComment(common.readrequest("Settings.soap")))
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("QBAMSettings"))
        Try
            Dim key As String
            ' A value whose ToString throws, such as Nothing, ends the loop, and later keys are
            ' left out.
            For Each key In Me.myparent.Settings.Keys
                exdoc.AppendChild(exdoc.CreateComment(key & ":" & Me.myparent.Settings.Item(key).ToString))
            Next
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("QBAMEventLog"))
        Try
            exdoc.AppendChild(exdoc.CreateComment(common.readrequest(Date.Now.ToString("yyyyMMdd") & "QBAMLog.txt")))
        Catch ex As Exception

        End Try
        exdoc.AppendChild(exdoc.CreateComment("Subscriptions"))
        Try
            exdoc.AppendChild(exdoc.CreateComment(common.readrequest("Subscription.txt")))
        Catch ex As Exception

        End Try
        Dim logdocument As New System.Xml.XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities referenced by the loaded
        ' files.
        logdocument.XmlResolver = Nothing
        Dim elem As Xml.XmlNode
        Try
            ' Only the loaded root's inner XML is copied into the new element, so that root is not
            ' nested. A missing or malformed file leaves a placeholder comment instead.
            logdocument.Load(common.getAppDirectory & Date.Now.ToString("yyyyMMdd") & "transactionlog.xml")
            elem = exdoc.CreateElement("Transactions")
            elem.InnerXml = logdocument.DocumentElement.InnerXml
            exdoc.DocumentElement.AppendChild(elem)
        Catch ex As Exception
            exdoc.AppendChild(exdoc.CreateComment("Transaction log not found"))
        End Try
        
        Try
            logdocument.Load(common.getAppDirectory & Date.Now.ToString("yyyyMMdd") & "saleslog.xml")
            elem = exdoc.CreateElement("Sales")
            elem.InnerXml = logdocument.DocumentElement.InnerXml
            exdoc.DocumentElement.AppendChild(elem)
        Catch ex As Exception
            exdoc.AppendChild(exdoc.CreateComment("Sales log not found"))
        End Try

        Try
            ' The XSL files are loaded by relative path, so they resolve against the process's
            ' current directory rather than getAppDirectory.
            logdocument.Load("printreceipt.xsl")
            elem = exdoc.CreateElement("PrintReceipt")
            elem.InnerXml = logdocument.DocumentElement.InnerXml
            exdoc.DocumentElement.AppendChild(elem)
        Catch ex As Exception
            exdoc.AppendChild(exdoc.CreateComment("PrintReceipt xsl not found"))
        End Try

        Try
            logdocument.Load("transactionreport.xsl")
            elem = exdoc.CreateElement("TransactionReport")
            elem.InnerXml = logdocument.DocumentElement.InnerXml
            exdoc.DocumentElement.AppendChild(elem)
        Catch ex As Exception
            exdoc.AppendChild(exdoc.CreateComment("TransactionReport xsl not found"))
        End Try

        Try
            logdocument.Load("salesreport.xsl")
            elem = exdoc.CreateElement("SalesReport")
            elem.InnerXml = logdocument.DocumentElement.InnerXml
            exdoc.DocumentElement.AppendChild(elem)
        Catch ex As Exception
            exdoc.AppendChild(exdoc.CreateComment("SalesReport xsl not found"))
        End Try


        ' An XML comment may not hold "--" nor end with "-": a space follows each such hyphen.
        For Each c As Xml.XmlNode In exdoc.SelectNodes("//comment()")
            ' For example, "a--b" becomes "a- -b" and a trailing "x-" becomes "x- ".
            c.Value = Regex.Replace(c.Value, "-(?=-|$)", "- ")
        Next

        Dim returnstream As System.IO.StreamReader = Nothing
        Dim webresp As System.Net.WebResponse = Nothing
        Dim requestWriter As System.Xml.XmlTextWriter = Nothing
        Dim responsestring As String = ""
        ' A network or server failure is shown, and the dialog stays open to send again.
        Try
            Dim webreq As System.Net.WebRequest
            webreq = System.Net.WebRequest.Create(supporturl)
            webreq.Method = "POST"
            webreq.ContentType = "text/xml"
            requestWriter = New System.Xml.XmlTextWriter(webreq.GetRequestStream(), System.Text.Encoding.UTF8)
            exdoc.WriteTo(requestWriter)
            ' Closing the writer flushes the document and closes the request stream before
            ' GetResponse is called.
            requestWriter.Close()
            webresp = webreq.GetResponse

            returnstream = New System.IO.StreamReader(webresp.GetResponseStream())
            responsestring = returnstream.ReadToEnd
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Me.Cursor = Cursors.Default
            Exit Sub
        Finally
            ' Finally also runs after the Catch's Exit Sub, releasing whatever was opened before
            ' the failure.
            If requestWriter IsNot Nothing Then requestWriter.Close()
            If returnstream IsNot Nothing Then
                returnstream.Close()
            End If

            If webresp IsNot Nothing Then
                webresp.Close()
            End If
        End Try

        ' Any non-blank body the server returns is shown as is, before the dialog closes.
        If Trim(responsestring) <> "" Then
            MsgBox(responsestring)
        End If
        Me.Close()

        Me.Cursor = Cursors.Default
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel sets DialogResult so the caller can tell it apart from a send, which sets OK.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub EmailLabel_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailLabel.MouseHover
        EmailLabel.Cursor = Cursors.Help
        ' One ToolTip for the label, made at the first hover.
        Static ttip As New ToolTip
        ' Each hover sets the same text again on the one ToolTip.
        ttip.SetToolTip(Me.EmailLabel, My.Resources.PleaseEnterACorrectEmailAddressOtherwiseWeCannotAnswerYourQuestion)
    End Sub

    Private Sub TicketLabel_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles TicketLabel.MouseHover
        TicketLabel.Cursor = Cursors.Help
        ' This Static belongs to this handler alone, so the ticket label gets its own ToolTip,
        ' separate from the email label's.
        Static ttip As New ToolTip
        ttip.SetToolTip(Me.TicketLabel, My.Resources.ThereIsFreeSupportFor30DaysAfterInstallationYouCanPurchaseASupportTicketAtWwwEvvatroCom)
    End Sub

End Class
