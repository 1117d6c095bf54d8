Imports System.Web
Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Lets the user review and submit queued card payments that were saved as encrypted files in the
''' application directory, one file per pending payment. Loading the form lists the queued files
''' whose names start with the configured provider's prefix. Selecting a file decrypts it into
''' objInf and sets txtype, eventOP and srXml, which the Process button then relies on to post the
''' payment. An approved payment updates the linked transaction through qbaccess and removes the
''' queue file, while a decline only shows the reason and keeps the file for another try.
''' </summary>
Public Class ProcessBatchPayments

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Settings holds PaymentProvider, HPSServer, AuthNetServer, TestCheck and CPAccount, and must
    ''' be assigned before the form loads because Load reads it at once.
    ''' </summary>
    Public Settings As ListDictionary
    ''' <summary>
    ''' Stays Nothing until the caller supplies it; an entry carrying __objxml cannot be processed
    ''' without it, and a successful non-MANUAL payment calls it.
    ''' </summary>
    Public qbaccess As qbAccessViaQBxml = Nothing
    Public myparent As MainForm
    ''' <summary>
    ''' Holds the decrypted fields of the selected entry; the show methods strip its "__" control
    ''' keys, so every key left is posted to the provider.
    ''' </summary>
    Private objInf As NameValueCollection
    Private txtype As String
    Private eventOP As String
    Private authcode As String
    Private transid As String
    ''' <summary>
    ''' Linked transaction XML taken from the entry's __objxml field and passed back to qbaccess
    ''' after approval.
    ''' </summary>
    Private srXml As XmlDocument

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Only the two known PaymentProvider values get a prefix; any other value exits early and
    ''' leaves the list empty.
    ''' </summary>
    Private Sub ProcessBatchPayments_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.EvvaTroProcessPayment
        Dim appdir As String = common.getAppDirectory()
        Dim prefix As String = String.Empty
        If Settings.Item("PaymentProvider") = "Authorize.Net" Then
            prefix = "ANETSTORE"
        ElseIf Settings.Item("PaymentProvider") = "HPS" Then
            prefix = "HPSSTORE"
        Else
            Exit Sub
        End If

        For Each fnm As String In IO.Directory.GetFiles(appdir)
            Dim f As New FileInfo(fnm)
            ' Names are upper-cased before the prefix test, so a file named "hpsstore_7" matches
            ' the "HPSSTORE" prefix.
            If (f.Name.ToUpper.StartsWith(prefix)) Then ListBox1.Items.Add(f.Name())
        Next

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If Settings.Item("PaymentProvider") = "Authorize.Net" Then
            showAnetEntry()
        ElseIf Settings.Item("PaymentProvider") = "HPS" Then
            showHPSEntry()
        Else
        End If
    End Sub


    ''' <summary>
    ''' Enables Process first, then turns it off again if the file cannot be opened or the entry
    ''' needs qbaccess and none is set.
    ''' </summary>
    Private Sub showHPSEntry()
        Me.ProcessButton.Enabled = True
        Dim cryptStrm As CryptoStream

        Dim fnm As String = Me.ListBox1.Text
        ' Picking a file clears any message left from an earlier payment.
        If fnm <> String.Empty Then Me.Label1.Text = String.Empty

        Dim fileStrm As FileStream
        Try
            ' The list holds bare file names, so the application directory is prepended to rebuild
            ' the full path.
            fileStrm = New FileStream(common.getAppDirectory() + fnm, FileMode.Open)
        Catch ex As Exception
            Me.ProcessButton.Enabled = False
            Exit Sub
        End Try

        Try

            ' Construct a SoapFormatter and use it 
            ' to deserialize the data from the stream. 
            Dim formatter As New SoapFormatter()

            Dim entryText As String

            ' Read the file from disk. 
            ' Create the decryptor object.
            Dim rijndael As New RijndaelManaged

            ' Set the decryptor to have the same key and vector as the encryptor.
            rijndael.Key = common.bkey
            ' The same shared key and IV from common must be used to write queue files, or the
            ' decrypted bytes will not deserialize.
            rijndael.IV = common.biv

            Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor(rijndael.Key, rijndael.IV)

            cryptStrm = New CryptoStream(fileStrm, decryptor, CryptoStreamMode.Read)
            ' The SOAP payload must be a NameValueCollection; any other type makes DirectCast
            ' throw.
            objInf = DirectCast(formatter.Deserialize(cryptStrm), NameValueCollection)
            If objInf.Get("__objxml") IsNot Nothing Then
                srXml = New XmlDocument()
                srXml.LoadXml(objInf.Get("__objxml"))
                If qbaccess Is Nothing Then
                    Me.Label1.Text = My.Resources.PleaseOpenQuickbooksAndSelectTheAppropriateCompanyFile
                    Me.ProcessButton.Enabled = False
                End If
            End If
            txtype = objInf.Get("__txtype")
            eventOP = objInf.Get("__eventop")
            ' The control keys are removed only after their values are saved, so that processHPS
            ' posts just the payment fields.
            objInf.Remove("__objxml")
            objInf.Remove("__txtype")
            objInf.Remove("__eventop")
            entryText = String.Empty
            ' The display shows the name, card number and expiry, then a blank line, the invoice
            ' number and the amount, each read from the decrypted entry.
            entryText = entryText & objInf.Get("NameOnCard") & vbCrLf
            entryText = entryText & objInf.Get("CardNum") & " "
            entryText = entryText & objInf.Get("ExpDate") & vbCrLf & vbCrLf
            entryText = entryText & objInf.Get("InvNum") & vbCrLf
            entryText = entryText & objInf.Get("Amount") & vbCrLf
            TextBox1.Text = entryText
            TextBox1.Enabled = False

        Catch e1 As SerializationException
            Console.WriteLine("Failed to deserialize. Reason: " + e1.Message)
            ' A deserialization failure is written to the console and then rethrown, so the caller
            ' still sees the exception.
            Throw
        Finally
            cryptStrm.Close()
            fileStrm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Works like showHPSEntry, differing only in the field names it reads for the display text.
    ''' </summary>
    Private Sub showAnetEntry()
        Me.ProcessButton.Enabled = True
        Dim cryptStrm As CryptoStream

        Dim fnm As String = Me.ListBox1.Text
        If fnm <> String.Empty Then Me.Label1.Text = String.Empty

        Dim fileStrm As FileStream
        Try
            fileStrm = New FileStream(common.getAppDirectory() + fnm, FileMode.Open)
        Catch ex As Exception
            Me.ProcessButton.Enabled = False
            Exit Sub
        End Try

        Try

            ' Construct a SoapFormatter and use it 
            ' to deserialize the data from the stream. 
            Dim formatter As New SoapFormatter()

            Dim entryText As String

            ' Read the file from disk. 
            ' Create the decryptor object.
            Dim rijndael As New RijndaelManaged

            ' Set the decryptor to have the same key and vector as the encryptor.
            rijndael.Key = common.bkey
            rijndael.IV = common.biv

            Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor(rijndael.Key, rijndael.IV)

            cryptStrm = New CryptoStream(fileStrm, decryptor, CryptoStreamMode.Read)
            objInf = DirectCast(formatter.Deserialize(cryptStrm), NameValueCollection)
            If objInf.Get("__objxml") IsNot Nothing Then
                srXml = New XmlDocument()
                srXml.LoadXml(objInf.Get("__objxml"))
                If qbaccess Is Nothing Then
                    Me.Label1.Text = My.Resources.PleaseOpenQuickbooksAndSelectTheAppropriateCompanyFile
                    Me.ProcessButton.Enabled = False
                End If
            End If
            txtype = objInf.Get("__txtype")
            eventOP = objInf.Get("__eventop")
            objInf.Remove("__objxml")
            objInf.Remove("__txtype")
            objInf.Remove("__eventop")
            entryText = String.Empty
            ' Shows first and last name, card number and expiry, a blank line, then description,
            ' invoice number and amount.
            entryText = entryText & objInf.Get("x_first_name") & " "
            entryText = entryText & objInf.Get("x_last_name") & vbCrLf
            entryText = entryText & objInf.Get("x_card_num") & " "
            entryText = entryText & objInf.Get("x_exp_date") & vbCrLf & vbCrLf
            entryText = entryText & objInf.Get("x_description") & vbCrLf
            entryText = entryText & objInf.Get("x_invoice_num") & vbCrLf
            entryText = entryText & objInf.Get("x_amount") & vbCrLf
            TextBox1.Text = entryText
            TextBox1.Enabled = False

        Catch e1 As SerializationException
            Console.WriteLine("Failed to deserialize. Reason: " + e1.Message)
            Throw
        Finally
            cryptStrm.Close()
            fileStrm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Nothing happens for an unknown PaymentProvider value, matching Load, which lists no files
    ''' for it.
    ''' </summary>
    Private Sub ProcessButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessButton.Click
        If Settings.Item("PaymentProvider") = "Authorize.Net" Then
            processAnet()
        ElseIf Settings.Item("PaymentProvider") = "HPS" Then
            processHPS()
        Else
        End If

    End Sub

    Private Sub processHPS()
        ''' send order to HPS and get back the response.
        ''' if success record this in transaction log and remove it from the queue
        ''' if process fails leave the file and give message 

        Dim datastring As String = String.Empty
        ' The log gets the request without the password and the card's number, expiry, code and
        ' track data.
        Dim logstring As String = String.Empty
        ' Every remaining objInf field is URL-encoded into the request body; the log copy leaves
        ' out Password, CardNum, ExpDate, CVNum and MagData.
        For Each k As String In objInf
            Dim v As String = objInf.Item(k)
            datastring = datastring & k & "=" & HttpUtility.UrlEncode(v) & "&"
            If k <> "Password" And k <> "CardNum" And k <> "ExpDate" And k <> "CVNum" And k <> "MagData" Then logstring = logstring & k & "=" & HttpUtility.UrlEncode(v) & "&"
        Next
        ' Drops the trailing "&", so fields A=1 and B=2 become "A=1&B=2"; objInf must hold at
        ' least one field, or Substring gets a length of -1.
        datastring = datastring.Substring(0, datastring.Length - 1)

        common.writeCommentToCurrentLog(logstring)

        Dim responseStr As String = String.Empty
        Dim hpsResp As New common.HPSResponse
        Dim xmlResp As New XmlDocument
        Try
            Dim request As HttpWebRequest = WebRequest.Create(Me.Settings.Item("HPSServer"))
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            request.UserAgent = "QBAM"
            ' The body is sent as UTF-8, while the reply below is read as code page 1252.
            Dim byteArray As Byte() = Encoding.GetEncoding("utf-8").GetBytes(datastring)
            request.ContentLength = byteArray.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()

            Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim reader As New StreamReader(response.GetResponseStream, System.Text.Encoding.GetEncoding(1252))

            responseStr = reader.ReadToEnd()
            response.Close()
            reader.Close()

            ' The reply is parsed as XML and stored with the amount and txtype in hpsResp, which
            ' writeHPSLogFile records in a daily file named after today's date in yyyyMMdd form.
            xmlResp.LoadXml(responseStr)
            hpsResp.amount = objInf.Get("Amount")
            hpsResp.txtype = Me.txtype
            hpsResp.hpsxml = xmlResp

        Catch ex As Exception
            Throw ex
        Finally
        End Try

        ' When no reply text arrived, a reason code and an error text are filled in so the log
        ' entry marks it as an error.
        If responseStr.Length = 0 Then
            hpsResp.hpsReason = "-9999"
            hpsResp.hpsError = "The response from HPS was null."
        End If

        common.writeHPSLogFile(hpsResp, DateTime.Now.ToString("yyyyMMdd") & "transactionlog.xml")

        ''' check if resp.hpssuccess is true
        ''' update the qb trans with tx succeeded
        ''' get the trans id and auth code
        ''' checkmarkas done on the calling panel
        ''' else just go on to the next 
        ''' send back false
        ''' 
        ''' log whether success or  fail and reason
        ''' 
        If hpsResp.hpsError Is Nothing Then
            Me.Label1.Text = "AuthCode: " & hpsResp.hpsAuthCode & " TransID: " & hpsResp.hpsPNRef
            ' A MANUAL entry skips the transaction update, while every other eventOP writes the
            ' auth code and PNRef back through qbaccess.
            If Me.eventOP = "MANUAL" Then
                'this is from create tx dialog which will have its ownn handling code
            Else
                Me.qbaccess.updateTransactionField(Me.srXml, hpsResp.hpsAuthCode, hpsResp.hpsPNRef, Me.txtype, Me.eventOP)
            End If

            Dim fnm As String = Me.ListBox1.Text
            ' While myparent.trialApplicationState is true, the approved entry stays queued
            ' instead of being deleted.
            If Not Me.myparent.trialApplicationState Then
                deleteFile(fnm)
            End If
        Else
            Dim mesg As String = String.Empty
            ' The message reads "Transaction declined. " then the error, then the response message
            ' and reason in brackets; AVS and CVV lines are added only when their codes are not
            ' empty.
            mesg = mesg & "Transaction declined. " & hpsResp.hpsError & "(" & hpsResp.hpsResponseMessage & "/" & hpsResp.hpsReason & ") " & vbCrLf
            If (hpsResp.hpsAVS <> String.Empty) Then
                mesg = mesg & "AVSCode: " & hpsResp.hpsAVS & " " & common.getAVSExplain(hpsResp.hpsAVS) & vbCrLf
            End If
            If (hpsResp.hpsCVV <> String.Empty) Then
                mesg = mesg & "CVV2Code: " & hpsResp.hpsCVV & " " & common.getCVVExplain(hpsResp.hpsCVV) & vbCrLf
            End If
            Me.Label1.Text = mesg
        End If
    End Sub

    Private Sub processAnet()

        ' Set only on a decline, so the QB update and file delete after the Try run only for an
        ' approved payment.
        Dim declined As Boolean = False

        Dim responseVals() As String
        Dim errorString As String

        Try
            Me.Label1.Text = My.Resources.SendingRequest
            Cursor = Cursors.WaitCursor

            ' The TestCheck setting is copied into the request as x_test_request before the body
            ' is built, so it is posted with every request.
            objInf.Set("x_test_request", Settings.Item("TestCheck").ToString())

            Dim datastring As String = String.Empty
            Dim key As String = String.Empty
            Dim value As String = String.Empty

            For Each key In objInf
                value = objInf.Item(key)
                datastring = datastring & key & "=" & HttpUtility.UrlEncode(value) & "&"
            Next
            datastring = datastring.Substring(0, datastring.Length - 1)

            Dim request As HttpWebRequest = WebRequest.Create(Me.Settings.Item("AuthNetServer"))
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            request.UserAgent = "QBAM"
            Dim requestDataBytes As Byte() = Encoding.GetEncoding("utf-8").GetBytes(datastring)
            request.ContentLength = requestDataBytes.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestDataBytes, 0, requestDataBytes.Length)
            dataStream.Close()
            Dim resp As String = String.Empty


            Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim reader As New StreamReader(response.GetResponseStream, System.Text.Encoding.GetEncoding(1252))
            resp = reader.ReadToEnd()
            response.Close()
            reader.Close()
            ' The raw reply is appended, with a timestamp, to a daily text file before it is
            ' parsed.
            common.writeResult(DateTime.Now.ToString & " " & resp & vbCrLf, DateTime.Now.ToString("yyyyMMdd") & "authorize.txt", False, True)
            ' The reply is split on commas, and each field may be wrapped in "|", so "|1|" is
            ' trimmed to "1" before it is compared.
            responseVals = resp.Split(",".ToCharArray())
            common.writeAnetLogFile(responseVals, objInf, Settings.Item("CPAccount"), DateTime.Now.ToString("yyyyMMdd") & "transactionlog.xml")
            Dim index As Integer
            ' With CPAccount true the response code is field 1 and the transaction ID field 7;
            ' otherwise they are fields 0 and 6, while the auth code is field 4 either way.
            index = IIf(Settings.Item("CPAccount"), 1, 0)

            If responseVals(index).Trim("|"c) = "1" Then
                Me.authcode = responseVals(4).Trim("|"c)
                index = IIf(Settings.Item("CPAccount"), 7, 6)
                Me.transid = responseVals(index).Trim("|"c)
                Me.Label1.Text = "AuthCode: " + authcode + " TransID: " + transid
                ' Exit Try runs the Finally block and then continues after End Try, where declined
                ' decides what follows.
                Exit Try
            Else
                ' Builds the decline text from the reason text and its code, so reason "Declined"
                ' with code "45" gives "Declined (45)".
                errorString = responseVals(3).Trim("|"c) + " (" + responseVals(2).Trim("|"c) + ")"
                ' Code 44 adds the CVV explanation for field 38, and code 45 adds the AVS
                ' explanation for field 5 on a new line.
                If responseVals(2).Trim("|"c) = "44" Then
                    errorString = errorString & My.Resources.TheCardCodeVerificationCCVReturnedTheFollowingError
                    errorString = errorString + common.getCVVExplain(responseVals(38).Trim("|"c))
                End If
                If responseVals(2).Trim("|"c) = "45" Then
                    If errorString.Length > 1 Then errorString = errorString + vbCrLf
                    errorString = errorString & My.Resources.TheAddressVerificationSystemAVSReturnedTheFollowingError
                    errorString = errorString + common.getAVSExplain(responseVals(5).Trim("|"c))
                End If
                Me.Label1.Text = errorString
                declined = True
                Exit Try
            End If


        Catch ex As Exception
            Throw ex
        Finally
            ' The wait cursor set at the start is restored on success, decline or exception.
            Cursor = Cursors.Default
        End Try

        If Not declined Then
            If Me.eventOP = "MANUAL" Then
                'this is from create tx dialog which will have its ownn handling code
            Else
                Me.qbaccess.updateTransactionField(Me.srXml, Me.authcode, Me.transid, Me.txtype, Me.eventOP)
            End If
            Dim fnm As String = Me.ListBox1.Text
            If Not Me.myparent.trialApplicationState Then
                deleteFile(fnm)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the queue file and its list entry and clears the text box; once the list is empty,
    ''' myparent.checkBatchPayments is called.
    ''' </summary>
    Private Sub deleteFile(ByVal fnm As String)
        System.IO.File.Delete(common.getAppDirectory + fnm)
        ListBox1.Items.Remove(fnm)
        TextBox1.Text = String.Empty
        If ListBox1.Items.Count = 0 Then myparent.checkBatchPayments()
    End Sub


    ''' <summary>
    ''' Deletes whichever entry is selected without sending it to the provider.
    ''' </summary>
    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Dim fnm As String = Me.ListBox1.Text
        deleteFile(fnm)

    End Sub
End Class
