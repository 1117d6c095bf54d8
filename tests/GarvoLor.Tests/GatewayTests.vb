Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Linq
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports GarvoLor
Imports com.paypal.soap.api

''' <summary>
''' Process Payment (ProcessBatchPayments) on stored batches against the gateway stand-in that
''' tests/run.sh starts (port in GARVOLOR_GATEWAY_PORT), and PayPalAPI against the PayPal stand-in.
''' </summary>
Public Class GatewayTests
    ''' <summary>
    ''' Set by Open and closed by Close. Each Open builds a new MainForm here, so every Open must be
    ''' paired with a Close before the next one.
    ''' </summary>
    Private main As MainForm

    ''' <summary>
    ''' Expiries are in "MMyy" form. GoodExpiry is three years ahead, so it stays valid on any run
    ''' day. PastExpiry is last month, which the decline cases expect to be reported as expired.
    ''' </summary>
    Private Shared ReadOnly GoodExpiry As String = Date.Today.AddYears(3).ToString("MMyy")
    Private Shared ReadOnly PastExpiry As String = Date.Today.AddMonths(-1).ToString("MMyy")

    ''' <summary>Writes a stored batch as the card form does: the request fields, SOAP-serialized and encrypted.</summary>
    Private Shared Function Store(ByVal name As String, ByVal ParamArray pairs() As String) As String
        ' Pairs are read as key, value, key, value. An odd count would index one past the end at
        ' pairs(i + 1). A repeated key keeps its last value because the indexer overwrites.
        Dim nv As New NameValueCollection
        For i As Integer = 0 To pairs.Length - 1 Step 2
            nv(pairs(i)) = pairs(i + 1)
        Next
        ' These two markers are set after the caller's pairs, so they replace any pair with the
        ' same key.
        nv("__txtype") = "SalesReceipt"
        nv("__eventop") = "MANUAL"
        ' FileMode.Create replaces any earlier batch of the same name in AppDir(). The encryptor
        ' uses the shared common.bkey and common.biv, so the program must read batches back with
        ' that same pair. Using disposes the CryptoStream before the FileStream, which writes the
        ' final padded block before the file closes.
        Using fs As New FileStream(AppDir() & name, FileMode.Create),
              cs As New CryptoStream(fs, New RijndaelManaged().CreateEncryptor(common.bkey, common.biv), CryptoStreamMode.Write)
            Dim sf As New SoapFormatter
            sf.Serialize(cs, nv)
        End Using
        ' The bare name is returned so callers can pass it straight to the list selection,
        ' File.Exists and the case dictionaries.
        Return name
    End Function

    ''' <summary>
    ''' Builds a batch named "ANETSTORE" plus the suffix, with x_ fields. It asks for
    ''' comma-delimited, pipe-encapsulated reply data, and its invoice is "INV" plus the same
    ''' suffix.
    ''' </summary>
    Private Shared Function Anet(ByVal name As String, ByVal card As String, ByVal expiry As String, ByVal amount As String) As String
        Return Store("ANETSTORE" & name, "x_login", "merchant", "x_tran_key", "key123", "x_type", "AUTH_CAPTURE",
                     "x_amount", amount, "x_card_num", card, "x_exp_date", expiry, "x_card_code", "123",
                     "x_first_name", "Ann", "x_last_name", "Lee", "x_address", "1 Main St", "x_zip", "12345",
                     "x_invoice_num", "INV" & name, "x_description", "Sales Receipt", "x_delim_data", "TRUE",
                     "x_delim_char", ",", "x_encap_char", "|")
    End Function

    ''' <summary>
    ''' Builds a batch named "HPSSTORE" plus the suffix. CVNum, Street, PNRef and MagData are stored
    ''' empty, and the amount is kept exactly as passed, for example "0" in a decline case.
    ''' </summary>
    Private Shared Function Hps(ByVal name As String, ByVal card As String, ByVal expiry As String, ByVal amount As String) As String
        Return Store("HPSSTORE" & name, "UserName", "hpsuser", "Password", "hpspass", "TransType", "Sale",
                     "CardNum", card, "ExpDate", expiry, "NameOnCard", "Ann Lee", "Amount", amount,
                     "InvNum", "INV" & name, "CVNum", "", "Street", "", "Zip", "12345", "PNRef", "", "MagData", "")
    End Function

    ''' <summary>Starts MainForm with these settings and opens Process Payment as its button does.</summary>
    Private Function Open(ByVal provider As String, Optional ByVal cardPresent As Boolean = False) As ProcessBatchPayments
        ' One URL serves all three servers, so whichever provider is chosen reaches the same local
        ' endpoint. If the variable is unset, the URL simply has no port after the colon.
        Dim url As String = "http://127.0.0.1:" & Environment.GetEnvironmentVariable("GARVOLOR_GATEWAY_PORT") & "/gateway/transact.dll"
        ' Settings are saved before MainForm is created. The test relies on the new form's
        ' Settings, which are handed on to the dialog below, carrying these values.
        SaveSettings(New ListDictionary From {{"PaymentProvider", provider}, {"AuthNetServer", url}, {"AuthNetARBServer", url},
                     {"TestCheck", False}, {"CPAccount", cardPresent}, {"HPSServer", url}, {"AuthNetLogin", "merchant"},
                     {"AuthNetTransKey", "key123"}, {"HPSUserName", "hpsuser"}, {"HPSPassword", "hpspass"}})
        main = New MainForm
        ' Show and Pump run inside Ui.Run, so the form is created on the thread that runs the UI.
        Ui.Run(Sub()
                   main.Show()
                   Pump(100)
               End Sub)
        ' The dialog's parent, settings and qbAccess are wired by hand from main before Show,
        ' because the dialog reads them once it is open.
        Dim ppd As New ProcessBatchPayments
        ppd.myparent = main
        ppd.Settings = main.Settings
        ppd.qbaccess = main.qbAccess
        Ui.Run(Sub() ppd.Show())
        Return ppd
    End Function

    ''' <summary>Selects a stored batch, clicks Process and returns Label1.</summary>
    Private Shared Function Process(ByVal ppd As ProcessBatchPayments, ByVal name As String) As String
        Ui.Run(Sub()
                   ppd.ListBox1.SelectedItem = name
                   ppd.ProcessButton.PerformClick()
               End Sub)
        ' Label1 is read only after Ui.Run returns, so it holds what the Process click left there.
        Return ppd.Label1.Text
    End Function

    Private Shared Function LogEntries() As XmlNodeList
        Dim doc As New XmlDocument
        ' There is one log per day, named as yyyyMMdd followed by transactionlog.xml. CleanAppDir
        ' before a run makes Item(0) that run's first transaction.
        doc.Load(AppDir() & Date.Now.ToString("yyyyMMdd") & "transactionlog.xml")
        Return doc.SelectNodes("/Transactions/Transaction")
    End Function

    ''' <summary>Processes a good stored batch: approved with new IDs, logged, kept in a trial, then deleted.</summary>
    Private Sub ApprovedAndKeptInTrialUntilDeleted(ByVal provider As String, ByVal name As String)
        Dim ppd As ProcessBatchPayments = Open(provider)
        Try
            ' Empty settings apart from those saved in Open leave the program in trial, which is
            ' why the processed batch must still exist afterwards.
            Assert.True(main.trialApplicationState)
            Assert.True(main.ProcessPaymentBtn.Enabled)
            Assert.Contains(name, ppd.ListBox1.Items.Cast(Of String)())
            Dim label As String = Process(ppd, name)
            Assert.Contains("Ann Lee", ppd.TextBox1.Text)
            ' The label must match exactly: six upper-case letters or digits, then a TransID of
            ' six or more digits. Groups 1 and 2 are then compared with the logged entry.
            Dim m As Match = Regex.Match(label, "^AuthCode: ([A-Z0-9]{6}) TransID: (\d{6,})$")
            Assert.True(m.Success, label)
            Dim entry As XmlNode = LogEntries().Item(0)
            Assert.Equal("Approved", entry("Result").InnerText)
            Assert.Equal(m.Groups(1).Value, entry("AuthCode").InnerText)
            Assert.Equal(m.Groups(2).Value, entry("TransID").InnerText)
            Assert.True(File.Exists(AppDir() & name), "a trial keeps the batch")

            ' Deleting the only batch empties the list, so both the dialog's Process button and
            ' MainForm's button turn off.
            Ui.Run(Sub() ppd.DeleteButton.PerformClick())
            Assert.False(File.Exists(AppDir() & name))
            Assert.Empty(ppd.ListBox1.Items)
            Assert.False(ppd.ProcessButton.Enabled, "nothing left to charge")
            Assert.False(main.ProcessPaymentBtn.Enabled)
        Finally
            Close(ppd)
        End Try
    End Sub

    ''' <summary>
    ''' ppd may be Nothing if Open failed before returning, but main is always closed, so Open must
    ''' have set it.
    ''' </summary>
    Private Sub Close(ByVal ppd As ProcessBatchPayments)
        If ppd IsNot Nothing Then ppd.Close()
        main.Close()
    End Sub

    <Fact>
    Public Sub BatchIsApprovedLoggedAndKeptInTrialUntilDeleted()
        ' The directory is cleaned between providers. Each run's Item(0) is then its own approved
        ' entry, and the HPS dialog lists only its own batch.
        CleanAppDir()
        ApprovedAndKeptInTrialUntilDeleted("Authorize.Net", Anet("1", "4111111111111111", GoodExpiry, "12.50"))
        ' Only the last four digits survive in the log; the other twelve are replaced by X.
        Assert.Equal("XXXXXXXXXXXX1111", LogEntries().Item(0)("CardNumber").InnerText)
        CleanAppDir()
        ApprovedAndKeptInTrialUntilDeleted("HPS", Hps("1", "5555555555554444", GoodExpiry, "30.00"))
        Assert.Equal("Z", LogEntries().Item(0)("AVS").InnerText)
        ' The HPS request is written to the common log with its invoice number. The card number,
        ' the ExpDate field and the password must not appear.
        Dim log As String = File.ReadAllText(AppDir() & Date.Now.ToString("yyyyMMdd") & "commonlog.txt")
        Assert.Contains("InvNum=INV1", log)
        Assert.DoesNotContain("5555555555554444", log)
        Assert.DoesNotContain("ExpDate", log)
        Assert.DoesNotContain("hpspass", log)
    End Sub

    ''' <summary>Processes each stored batch: Label1 tells the decline reason, the batch stays and the log says why.</summary>
    Private Sub DeclinedAndKept(ByVal provider As String, ByVal logResult As String, ByVal cases As Dictionary(Of String, String))
        Dim ppd As ProcessBatchPayments = Open(provider)
        Try
            ' Each key is a stored batch name, and each value is text that Label1 must contain
            ' after processing it.
            For Each c As KeyValuePair(Of String, String) In cases
                Assert.Contains(c.Value, Process(ppd, c.Key))
                Assert.True(File.Exists(AppDir() & c.Key))
            Next
            Dim log As XmlNodeList = LogEntries()
            ' Only the newest entry is checked, so every case for one provider must log the same
            ' Result: "Error" for the x_ batches and "Declined" for HPS.
            Assert.Equal(logResult, log.Item(log.Count - 1)("Result").InnerText)
        Finally
            Close(ppd)
        End Try
    End Sub

    <Fact>
    Public Sub BatchDeclinesShowTheReasonAndKeepTheBatch()
        CleanAppDir()
        ' Each case changes one field of a good batch: the card's last digit, a past expiry or a
        ' zero amount. The expected text ends with the reply's code in parentheses.
        DeclinedAndKept("Authorize.Net", "Error", New Dictionary(Of String, String) From {
            {Anet("2", "4111111111111112", GoodExpiry, "12.50"), "The credit card number is invalid. (6)"},
            {Anet("3", "4111111111111111", PastExpiry, "12.50"), "The credit card has expired. (8)"},
            {Anet("4", "4111111111111111", GoodExpiry, "0.00"), "A valid amount is required. (5)"}})
        ' There is no CleanAppDir before this call. The earlier x_ batches stay in AppDir, and the
        ' log keeps growing, which is why only its last entry is read.
        DeclinedAndKept("HPS", "Declined", New Dictionary(Of String, String) From {
            {Hps("2", "5555555555554445", GoodExpiry, "30.00"), "(Invalid account number/23)"},
            {Hps("3", "5555555555554444", PastExpiry, "30.00"), "(Invalid expiration date/24)"},
            {Hps("4", "5555555555554444", GoodExpiry, "0"), "(Invalid amount/4)"}})
    End Sub

    <Fact>
    Public Sub CardPresentAccountReadsTheCardPresentReply()
        CleanAppDir()
        ' This card-present batch has no card number or expiry fields. Track 2 data carries the
        ' card and a yyMM expiry two years ahead instead.
        Dim name As String = Store("ANETSTORE5", "x_login", "merchant", "x_tran_key", "key123", "x_type", "AUTH_CAPTURE",
                                   "x_amount", "7.25", "x_cpversion", "1.0", "x_track2", ";4111111111111111=" & Date.Today.AddYears(2).ToString("yyMM") & "1010000?",
                                   "x_delim_data", "TRUE", "x_delim_char", ",", "x_encap_char", "|")
        ' cardPresent sets CPAccount to True for this run. The label must equal the one rebuilt
        ' from the logged AuthCode and TransID.
        Dim ppd As ProcessBatchPayments = Open("Authorize.Net", True)
        Try
            Dim label As String = Process(ppd, name)
            Dim entry As XmlNode = LogEntries().Item(0)
            Assert.Equal("Approved", entry("Result").InnerText)
            Assert.Equal("AuthCode: " & entry("AuthCode").InnerText & " TransID: " & entry("TransID").InnerText, label)
            Assert.Matches("^\d{6,}$", entry("TransID").InnerText)
        Finally
            Close(ppd)
        End Try
    End Sub

    Private Shared Function PayPalSale(ByVal api As PayPalAPI, ByVal card As String, ByVal month As Integer, ByVal year As Integer, ByVal amount As String) As DoDirectPaymentResponseType
        ' Customer, address, card type and CVV are fixed, so only the card, expiry month and year,
        ' and amount vary between calls.
        Return api.DoDirectPayment("S1", amount, "Lee", "Ann", "1 Main St", "", "Town", "CA", "12345", "US", "Visa", card, "123",
                                   month, year, PaymentActionCodeType.Sale, "", "", "", "", "", "")
    End Function

    <Fact>
    Public Sub PayPalSaleIsRefundedAndBadCardsAreDeclined()
        Dim api As New PayPalAPI("user", "pass", "sig", "https://api.sandbox.example/2.0/")
        Dim future As Date = Date.Today.AddYears(2), past As Date = Date.Today.AddMonths(-1)
        Dim sale As DoDirectPaymentResponseType = PayPalSale(api, "4111111111111111", future.Month, future.Year, "19.99")
        Assert.Equal(AckCodeType.Success, sale.Ack)
        Assert.Matches("^[A-Z0-9]{17}$", sale.TransactionID)
        Assert.Equal("Y", sale.AVSCode)
        Assert.Equal("M", sale.CVV2Code)

        ' A part, then the rest; nothing is left after that.
        Dim refund As RefundTransactionResponseType = api.DoRefund(sale.TransactionID, 5)
        Assert.Equal(AckCodeType.Success, refund.Ack)
        Assert.NotEqual(sale.TransactionID, refund.RefundTransactionID)
        ' The refund amount comes back with two decimals. Refunding 5.00 of 19.99 leaves 14.99,
        ' which the next call takes in full, so a further 1 exceeds the 0.00 left and fails.
        Assert.Equal("5.00", refund.GrossRefundAmount.Value)
        Assert.Equal("14.99", api.DoRefund(sale.TransactionID, 14.99).GrossRefundAmount.Value)
        Assert.Equal(AckCodeType.Failure, api.DoRefund(sale.TransactionID, 1).Ack)

        ' Each bad sale changes one input from the good sale: the card's last digit, last month's
        ' expiry or a zero amount. The first error's LongMessage names that reason.
        Assert.Contains("valid credit card number", PayPalSale(api, "4111111111111112", future.Month, future.Year, "19.99").Errors(0).LongMessage)
        Assert.Contains("expired", PayPalSale(api, "4111111111111111", past.Month, past.Year, "19.99").Errors(0).LongMessage)
        Assert.Contains("amount", PayPalSale(api, "4111111111111111", future.Month, future.Year, "0").Errors(0).LongMessage)
    End Sub
End Class
