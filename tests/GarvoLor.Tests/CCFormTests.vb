Imports System.Collections.Specialized

''' <summary>
''' The card form as MainForm opens it, charging against the gateway stand-in (GARVOLOR_GATEWAY_PORT)
''' and the PayPal stand-in.
''' </summary>
Public Class CCFormTests

    ''' <summary>
    ''' Every provider's server setting points at this one local URL, so the same gateway answers
    ''' whichever provider a test picks. If GARVOLOR_GATEWAY_PORT is unset, the URL has no port.
    ''' </summary>
    Private Shared Function Gateway() As String
        Return "http://127.0.0.1:" & Environment.GetEnvironmentVariable("GARVOLOR_GATEWAY_PORT") & "/"
    End Function

    ''' <summary>Settings for provider, then MainForm started as a user starts it.</summary>
    Private Shared Function StartMain(ByVal provider As String, Optional ByVal cpAccount As Boolean = False) As GarvoLor.MainForm
        ' The settings are written before OpenMain, so MainForm reads them on startup the way it
        ' would for a user.
        CleanAppDir()
        Dim s As New Collections.Specialized.ListDictionary
        s("PaymentProvider") = provider
        s("AuthNetServer") = Gateway()
        s("AuthNetARBServer") = Gateway()
        s("AuthNetLogin") = "login"
        s("AuthNetTransKey") = "key"
        ' TestCheck is False and the login, key and password values are fixed, so each provider
        ' sends to the gateway URL above.
        s("TestCheck") = False
        ' CPAccount comes from the caller. Only the swipe test passes True, which makes the
        ' account card-present so the swiped track is sent.
        s("CPAccount") = cpAccount
        s("HPSServer") = Gateway()
        s("HPSUserName") = "user"
        s("HPSPassword") = "secret"
        s("PayPalUserName") = "user"
        s("PayPalPassword") = "secret"
        s("PayPalSignature") = "signature"
        s("PayPalServer") = Gateway()
        ' Only these transaction types and card brands are allowed. The QuickBooks tests use only
        ' SalesReceipt, CreditMemo and Invoice events and Visa.
        s("txAllowed") = "SalesReceipt,ReceivePayment,CreditMemo,Invoice"
        s("paymentAllowed") = "Visa,MasterCard"
        SaveSettings(s)
        Dim main As GarvoLor.MainForm = OpenMain()
        Return main
    End Function

    ' The card form opened last.
    Private Shared Function OpenCCForm() As GarvoLor.CCForm
        ' Returns Nothing when no card form is open. Callers compare the result with the form they
        ' saw before, so an old form is not mistaken for a new one.
        Return Application.OpenForms.OfType(Of GarvoLor.CCForm)().LastOrDefault()
    End Function

    ' Closes MainForm and the card forms it left open.
    Private Shared Sub CloseAll(ByVal main As GarvoLor.MainForm)
        ' ToList copies the forms first, because closing a form removes it from
        ' Application.OpenForms while the loop is still running.
        For Each f As GarvoLor.CCForm In Application.OpenForms.OfType(Of GarvoLor.CCForm)().ToList()
            f.Close()
        Next
        ' MainForm is closed last, after every card form it opened.
        main.Close()
    End Sub

    Private Shared Function Terminal(ByVal main As GarvoLor.MainForm) As GarvoLor.CCForm
        ' The click runs inside Ui.Run together with a 100 ms Pump. The card form it opens is
        ' looked up only after Ui.Run returns.
        Ui.Run(Sub()
                   main.ManualPaymentBtn.PerformClick()
                   Pump(100)
               End Sub)
        Return OpenCCForm()
    End Function

    ''' <summary>
    ''' Fields are set directly, not typed. The CVV 123, the name Ann Smith and INV-1 are what the
    ''' sales-log check in the first theory expects.
    ''' </summary>
    Private Shared Sub Fill(ByVal ccf As GarvoLor.CCForm, ByVal card As String, ByVal expiry As String, ByVal amount As String)
        ccf.CardNumBox.Text = card
        ccf.ExpDateBox.Text = expiry
        ccf.CardCodeBox.Text = "123"
        ccf.FirstNameBox.Text = "Ann"
        ccf.LastNameBox.Text = "Smith"
        ccf.AddressBox.Text = "1 Main St"
        ccf.ZipBox.Text = "12345"
        ccf.InvoiceNumBox.Text = "INV-1"
        ccf.AmountBox.Text = amount
    End Sub

    ''' <summary>
    ''' Same pattern as Terminal: click, then pump 100 ms inside Ui.Run, so the form's result label
    ''' is set before the asserts read it.
    ''' </summary>
    Private Shared Sub Click(ByVal b As Button)
        Ui.Run(Sub()
                   b.PerformClick()
                   Pump(100)
               End Sub)
    End Sub

    Private Shared Function Future() As String
        ' Two years ahead in MMyy, the month-then-year order ExpDateBox uses. A card with this
        ' expiry cannot have expired while the test runs.
        Return Date.Today.AddYears(2).ToString("MMyy")
    End Function

    Private Shared Function DayLog(ByVal name As String) As XmlDocument
        Dim doc As New XmlDocument
        ' The logs are named with today's yyyyMMdd prefix in AppDir. A run that crosses midnight
        ' would read the next day's file.
        doc.Load(AppDir() & Date.Now.ToString("yyyyMMdd") & name)
        Return doc
    End Function

    <Theory>
    <InlineData("Authorize.Net")>
    <InlineData("HPS")>
    <InlineData("PayPal")>
    Public Sub VirtualTerminalApprovesAGoodCardAndDeclinesBadOnesWithTheirReason(ByVal provider As String)
        ' A theory: it runs once for each provider and checks that the log records that provider.
        Dim main As GarvoLor.MainForm = StartMain(provider)
        Try
            Dim ccf As GarvoLor.CCForm = Terminal(main)
            Fill(ccf, "4111111111111111", Future(), "25.00")
            Click(ccf.ChargeButton)
            Assert.Contains("Approved", ccf.ResultLabel.Text)
            ' After an approval the Charge button is disabled so the same sale is not charged
            ' twice. Declines leave it enabled (see below).
            Assert.False(ccf.ChargeButton.Enabled)
            Dim trans As XmlDocument = DayLog("transactionlog.xml")
            Assert.Equal(provider, trans.SelectSingleNode("//Transaction/Provider").InnerText)
            Assert.Equal("Approved", trans.SelectSingleNode("//Transaction/Result").InnerText)
            Dim transId As String = trans.SelectSingleNode("//Transaction/TransID").InnerText
            Assert.NotEqual(String.Empty, transId)
            Assert.Contains("TransID: " & transId, ccf.ResultLabel.Text)
            Dim sale As XmlNode = DayLog("saleslog.xml").SelectSingleNode("/Sales/Sale")
            ' The sale log entry joins the fields Fill set with the provider and the gateway's
            ' TransID, in this order.
            Assert.Equal("Ann Smith|INV-1|25.00|" & provider & "|" & transId, _
                         String.Join("|", {"Customer", "InvoiceNum", "Amount", "Provider", "TransID"}.Select(Function(n) sale(n).InnerText)))
            ccf.Close()

            ' A bad number, an expired card and a zero amount are each declined with a reason,
            ' and none of them reaches the sales log.
            For Each bad As String() In {New String() {"4111111111111112", Future(), "25.00", "number"},
                                         New String() {"4111111111111111", "0120", "25.00", "expired"},
                                         New String() {"4111111111111111", Future(), "0", "amount"}}
                ' A fresh card form is opened for each bad case, because the earlier one was
                ' closed.
                ccf = Terminal(main)
                ' The first case differs from the approved number only in its last digit. The
                ' second has an expiry in the past. The third has amount 0.
                Fill(ccf, bad(0), bad(1), bad(2))
                Click(ccf.ChargeButton)
                Assert.StartsWith("Transaction declined. ", ccf.ResultLabel.Text)
                ' The reason is matched in lower case against the fourth element: number, expired
                ' or amount.
                Assert.Contains(bad(3), ccf.ResultLabel.Text.ToLower)
                Assert.True(ccf.ChargeButton.Enabled)
                ccf.Close()
            Next
            ' One sale: only the approved charge. Four transactions: the approval plus the three
            ' declines, which are logged even though they never reach the sales log.
            Assert.Equal(1, DayLog("saleslog.xml").SelectNodes("/Sales/Sale").Count)
            Assert.Equal(4, DayLog("transactionlog.xml").SelectNodes("//Transaction").Count)
        Finally
            CloseAll(main)
        End Try
    End Sub

    <Fact>
    Public Sub MissingCardNumberOrAmountIsToldBeforeAnythingIsSent()
        Dim main As GarvoLor.MainForm = StartMain("Authorize.Net")
        Try
            Dim ccf As GarvoLor.CCForm = Terminal(main)
            ' Empty card number, so the form is expected to complain before any request.
            Fill(ccf, "", Future(), "25.00")
            Click(ccf.ChargeButton)
            Assert.Contains(Messages, Function(m) m.Contains("card number"))
            Fill(ccf, "4111111111111111", Future(), "")
            ' Store is validated like Charge: an empty amount is reported too.
            Click(ccf.StoreButton)
            Assert.Contains(Messages, Function(m) m.Contains("amount"))
            ' No transaction log for today and no ANETSTORE batch file: neither check sent or
            ' stored anything.
            Assert.False(File.Exists(AppDir() & Date.Now.ToString("yyyyMMdd") & "transactionlog.xml"))
            Assert.Empty(Directory.GetFiles(AppDir(), "ANETSTORE*"))
        Finally
            CloseAll(main)
        End Try
    End Sub

    ''' <summary>A reader types track 1, track 2 and Enter; a card-present account sends the track.</summary>
    <Fact>
    Public Sub ASwipeFillsTheCardAndGoesAsACardPresentCharge()
        Dim main As GarvoLor.MainForm = StartMain("Authorize.Net", True)
        Try
            Dim ccf As GarvoLor.CCForm = Terminal(main)
            ccf.AmountBox.Text = "12.50"
            ' The track carries the expiry as yyMM, but ExpDateBox is expected in MMyy. The assert
            ' at 319 therefore swaps the two halves.
            Dim yymm As String = Date.Today.AddYears(2).ToString("yyMM")
            ' Track 1 starts with %B and carries SMITH/ANN between carets. Track 2 follows after
            ' the semicolon with = before the expiry. vbCr plays the reader's Enter.
            Dim swipe As String = "%B4111111111111111^SMITH/ANN ^" & yymm & "1010000000?;4111111111111111=" & yymm & "101?" & vbCr
            ' Each character reaches the focused field as the character message a keyboard sends.
            Dim wndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            For Each c As Char In swipe
                ' WndProc is protected, so it is invoked through reflection on AmountBox, the
                ' field the reader types into. The form must move the parsed values into the other
                ' boxes.
                wndProc.Invoke(ccf.AmountBox, {Message.Create(ccf.AmountBox.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
            Next
            ' The amount typed before the swipe stays 12.50, so the track characters must not end
            ' up in AmountBox.
            Assert.Equal("4111111111111111|ANN|SMITH|" & yymm.Substring(2) & yymm.Substring(0, 2) & "|12.50", _
                         String.Join("|", {ccf.CardNumBox.Text, ccf.FirstNameBox.Text, ccf.LastNameBox.Text, ccf.ExpDateBox.Text, ccf.AmountBox.Text}))
            Click(ccf.ChargeButton)
            Assert.Contains("Approved", ccf.ResultLabel.Text)
            Dim transId As String = DayLog("transactionlog.xml").SelectSingleNode("//Transaction/TransID").InnerText
            Assert.Contains("TransID: " & transId, ccf.ResultLabel.Text)
        Finally
            CloseAll(main)
        End Try
    End Sub

    <Theory>
    <InlineData("Authorize.Net", "ANETSTORE")>
    <InlineData("HPS", "HPSSTORE")>
    Public Sub StoreWritesABatchThatProcessPaymentListsAndCharges(ByVal provider As String, ByVal prefix As String)
        Dim main As GarvoLor.MainForm = StartMain(provider)
        Try
            ' Process Payment starts disabled and is enabled once a stored batch exists (checked
            ' at 343).
            Assert.False(main.ProcessPaymentBtn.Enabled)
            Dim ccf As GarvoLor.CCForm = Terminal(main)
            Fill(ccf, "4111111111111111", Future(), "30.00")
            ' The description contains an ampersand. The Authorize.Net check at the end shows it
            ' arrives unchanged.
            ccf.DescriptionBox.Text = "Bread & Butter"
            Click(ccf.StoreButton)
            ' Exactly one file with the provider's prefix (ANETSTORE or HPSSTORE) must appear in
            ' AppDir.
            Dim stored() As String = Directory.GetFiles(AppDir(), prefix & "*")
            Assert.Single(stored)
            Assert.True(main.ProcessPaymentBtn.Enabled)
            Dim listed As String = Nothing, result As String = Nothing
            ' The handler is set before the click that opens the batch dialog. DirectCast throws
            ' if some other form arrives. It picks the first listed batch, processes it and closes
            ' the dialog.
            Ui.OnDialog = Sub(d As Form)
                              Dim pb As GarvoLor.ProcessBatchPayments = DirectCast(d, GarvoLor.ProcessBatchPayments)
                              listed = CStr(pb.ListBox1.Items(0))
                              pb.ListBox1.SelectedIndex = 0
                              pb.ProcessButton.PerformClick()
                              result = pb.Label1.Text
                              d.Close()
                          End Sub
            Click(main.ProcessPaymentBtn)
            ' The dialog lists batches by file name, so its first entry must be the stored file's
            ' name.
            Assert.Equal(Path.GetFileName(stored(0)), listed)
            Assert.StartsWith("AuthCode: ", result)
            Assert.Equal("Approved", DayLog("transactionlog.xml").SelectSingleNode("//Transaction/Result").InnerText)
            ' The stored fields reach the gateway whole (Authorize.Net's reply repeats the description).
            If provider = "Authorize.Net" Then Assert.Contains("|Bread & Butter|", File.ReadAllText(AppDir() & Date.Now.ToString("yyyyMMdd") & "authorize.txt"))
        Finally
            CloseAll(main)
        End Try
    End Sub

    ' ---- QuickBooks (the stand-in in stubs/QuickBooks) ----

    ''' <summary>MainForm connected to the stand-in's sample company (desktop or Point of Sale) and initialized.</summary>
    Private Shared Function StartQuickBooks(ByVal provider As String, ByVal version As String) As GarvoLor.MainForm
        Dim main As GarvoLor.MainForm = StartMain(provider)
        Dim top As New DirectoryInfo(AppDir())
        ' Walks up from AppDir until an ancestor holds stubs/QuickBooks. If none does, top becomes
        ' Nothing and the loop throws.
        Do Until Directory.Exists(Path.Combine(top.FullName, "stubs", "QuickBooks"))
            top = top.Parent
        Loop
        ' Copies the sample company files over any left in AppDir, so each test starts from the
        ' same data.
        For Each f As String In Directory.GetFiles(Path.Combine(top.FullName, "stubs", "QuickBooks"), "*.xml")
            File.Copy(f, AppDir() & Path.GetFileName(f), True)
        Next
        ' Inbox folders from earlier runs are removed, so the Processor's one-second inbox timer
        ' does not take in their entries as new transactions.
        For Each inbox As String In Directory.GetDirectories(AppDir(), "*Inbox")
            Directory.Delete(inbox, True)
        Next
        Ui.Run(Sub()
                   main.SelectQBBtn.PerformClick()
                   main.SelectQBListbox.SelectedItem = version
                   ' A ListBox has no PerformClick, and setting SelectedItem does not raise Click,
                   ' so the protected OnClick is invoked through reflection.
                   GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(main.SelectQBListbox, {EventArgs.Empty})
                   Pump(300)
                   ' Initialize runs only after the version is chosen. Each step gets a 300 ms
                   ' pump.
                   main.InitBtn.PerformClick()
                   Pump(300)
               End Sub)
        Return main
    End Function

    ''' <summary>Enters a transaction in QuickBooks (the stand-in's inbox folder).</summary>
    Private Shared Sub Enter(ByVal inbox As String, ByVal retXml As String)
        ' The folder is created because StartQuickBooks deleted it.
        Directory.CreateDirectory(AppDir() & inbox)
        ' The file is named with a new Guid, so several entries never overwrite each other.
        File.WriteAllText(AppDir() & inbox & "/" & Guid.NewGuid.ToString & ".xml", retXml)
    End Sub

    ''' <summary>Lets the program run until done() holds (at most 10 s).</summary>
    Private Shared Function WaitFor(ByVal done As Func(Of Boolean)) As Boolean
        ' done() is checked after each 250 ms pump, about 40 times in 10 s. The result is False if
        ' it never holds, and the caller asserts on it.
        Dim until As Date = Date.Now.AddSeconds(10)
        While Date.Now < until
            Ui.Run(Sub() Pump(250))
            If done() Then Return True
        End While
        Return False
    End Function

    ''' <summary>Enters a desktop transaction and waits for the card form its event opens.</summary>
    Private Shared Function EnterAndWait(ByVal retXml As String) As GarvoLor.CCForm
        Dim before As GarvoLor.CCForm = OpenCCForm()
        Enter("QBCompanyInbox", retXml)
        ' The new form must differ from the one open before and be Visible. This can take a few
        ' seconds, because the inbox is read once a second.
        Assert.True(WaitFor(Function() OpenCCForm() IsNot Nothing AndAlso OpenCCForm() IsNot before AndAlso OpenCCForm().Visible), "No card form opened for " & retXml)
        Return OpenCCForm()
    End Function

    Private Shared Function Company(ByVal name As String) As XmlDocument
        Dim d As New XmlDocument
        d.Load(AppDir() & name)
        Return d
    End Function

    Private Shared Function Ext(ByVal txn As XmlNode, ByVal name As String) As String
        ' SelectSingleNode returns Nothing when the custom field is missing, so a missing field
        ' ends the test with a NullReferenceException.
        Return txn.SelectSingleNode("DataExtRet[DataExtName='" & name & "']/DataExtValue").InnerText
    End Function

    ''' <summary>The last approved entry of the day's transaction log: "TransID/AuthCode".</summary>
    Private Shared Function LastApproved() As String
        ' Last() throws if the day's log has no approved entry.
        Dim t As XmlNode = DayLog("transactionlog.xml").SelectNodes("//Transaction[Result='Approved']").Cast(Of XmlNode)().Last()
        Return t("TransID").InnerText & "/" & t("AuthCode").InnerText
    End Function

    <Theory>
    <InlineData("Authorize.Net")>
    <InlineData("HPS")>
    <InlineData("PayPal")>
    Public Sub SalesReceiptIsChargedAndACreditMemoRefundedWithTheirCustomFieldsInQuickBooks(ByVal provider As String)
        ' This list item selects the desktop processor. The Point of Sale test passes "Point of
        ' Sale".
        Dim main As GarvoLor.MainForm = StartQuickBooks(provider, "Pro, Premier, Enterprise")
        Try
            Dim ccf As GarvoLor.CCForm = EnterAndWait("<SalesReceiptRet><CustomerRef><ListID>31-1190000001</ListID><FullName>Ben Carter</FullName></CustomerRef>" &
                "<RefNumber>3100</RefNumber><PaymentMethodRef><FullName>Visa</FullName></PaymentMethodRef><Memo>Cakes</Memo><TotalAmount>25.00</TotalAmount></SalesReceiptRet>")
            ' Address 7 Birch Lane is not in the entered receipt. It comes from customer
            ' 31-1190000001 in the company file.
            Assert.Equal("25.00|3100|Ben|Carter|7 Birch Lane|Cakes", String.Join("|", {ccf.AmountBox.Text, ccf.InvoiceNumBox.Text, ccf.FirstNameBox.Text,
                                                                                      ccf.LastNameBox.Text, ccf.AddressBox.Text, ccf.DescriptionBox.Text}))
            ' A declined card leaves QuickBooks as it was; the good one writes the custom fields.
            ccf.CardNumBox.Text = "4111111111111112"
            ccf.ExpDateBox.Text = Future()
            Click(ccf.ChargeButton)
            Assert.StartsWith("Transaction declined. ", ccf.ResultLabel.Text)
            ' No DataExtRet on receipt 3100 yet: the decline wrote nothing to QuickBooks.
            Assert.Null(Company("QBCompany.xml").SelectSingleNode("//SalesReceiptRet[RefNumber='3100']/DataExtRet"))
            ccf.CardNumBox.Text = "4111111111111111"
            Click(ccf.ChargeButton)
            Assert.Contains("Approved", ccf.ResultLabel.Text)
            Dim sale() As String = LastApproved().Split("/"c)
            Dim receipt As XmlNode = Company("QBCompany.xml").SelectSingleNode("//SalesReceiptRet[RefNumber='3100']")
            ' Q_Authorization holds TransID/AuthCode/amount, for example abc/xyz/25.00. Q_TransID
            ' holds only the TransID.
            Assert.Equal(sale(0) & "/" & sale(1) & "/25.00", Ext(receipt, "Q_Authorization"))
            Assert.Equal(sale(0), Ext(receipt, "Q_TransID"))

            ' The credit memo is refunded against the sale, whose transaction ID is typed in.
            ccf = EnterAndWait("<CreditMemoRet><CustomerRef><ListID>31-1190000001</ListID><FullName>Ben Carter</FullName></CustomerRef>" &
                "<RefNumber>7100</RefNumber><TotalAmount>25.00</TotalAmount></CreditMemoRet>")
            ' A credit memo event turns the Charge button into Refund.
            Assert.Equal("Refund", ccf.ChargeButton.Text)
            Fill(ccf, "4111111111111111", Future(), "25.00")
            ccf.TransIDBox.Text = sale(0)
            Click(ccf.ChargeButton)
            Assert.Contains("Approved", ccf.ResultLabel.Text)
            Dim refund As String = LastApproved()
            ' The refund gets its own transaction ID, different from the sale it refers to.
            Assert.NotEqual(sale(0), refund.Split("/"c)(0))
            Dim memo As XmlNode = Company("QBCompany.xml").SelectSingleNode("//CreditMemoRet[RefNumber='7100']")
            Assert.Equal(refund & "/25.00", Ext(memo, "Q_Authorization"))
            ' Still one sale: the refund does not add a sales-log entry.
            Assert.Single(DayLog("saleslog.xml").SelectNodes("/Sales/Sale"))
        Finally
            CloseAll(main)
        End Try
    End Sub

    ''' <summary>
    ''' A receipt with tax, charged once, is not offered again when it is edited later in QuickBooks:
    ''' MainForm compares Q_Authorization with its TotalAmount, not with a line's Amount.
    ''' </summary>
    <Fact>
    Public Sub AChargedReceiptEditedLaterIsNotOfferedAgain()
        Dim main As GarvoLor.MainForm = StartQuickBooks("Authorize.Net", "Pro, Premier, Enterprise")
        Try
            Dim receipt As String = "<SalesReceiptRet>{0}<CustomerRef><ListID>31-1190000001</ListID></CustomerRef><RefNumber>3110</RefNumber>" &
                "<PaymentMethodRef><FullName>Visa</FullName></PaymentMethodRef><Memo>{1}</Memo><Subtotal>30.00</Subtotal><SalesTaxTotal>2.40</SalesTaxTotal>" &
                "<TotalAmount>32.40</TotalAmount><SalesReceiptLineRet><TxnLineID>1</TxnLineID><Desc>Bread</Desc><Amount>30.00</Amount></SalesReceiptLineRet></SalesReceiptRet>"
            ' The placeholders are an optional TxnID and the memo. Subtotal 30.00 plus tax 2.40
            ' gives TotalAmount 32.40, which differs from the line Amount 30.00.
            Dim ccf As GarvoLor.CCForm = EnterAndWait(String.Format(receipt, "", "Bread"))
            Fill(ccf, "4111111111111111", Future(), "32.40")
            Click(ccf.ChargeButton)
            ccf.Close()
            ' The 15 s in which MainForm drops every event of the transaction just charged run out.
            main.ResetTimer.Interval = 50
            Ui.Run(Sub() Pump(300))
            Dim txnId As String = Company("QBCompany.xml").SelectSingleNode("//SalesReceiptRet[RefNumber='3110']/TxnID").InnerText
            ' The edit keeps the TxnID and TotalAmount 32.40 and changes only the memo. Because
            ' Q_Authorization ends in /32.40, the amount is unchanged and the event counts as a
            ' duplicate.
            Enter("QBCompanyInbox", String.Format(receipt, "<TxnID>" & txnId & "</TxnID>", "Bread, picked up"))
            Dim log As String = AppDir() & Date.Now.ToString("yyyyMMdd") & "commonlog.txt"
            Assert.True(WaitFor(Function() File.ReadAllText(log).Contains("Duplicate: Amount did not change")))
            ' No card form may open for the edited receipt.
            Assert.Null(OpenCCForm())
        Finally
            CloseAll(main)
        End Try
    End Sub

    <Fact>
    Public Sub RecurringBillingInvoiceGetsItsPaymentAndItsSubscription()
        Dim main As GarvoLor.MainForm = StartQuickBooks("Authorize.Net", "Pro, Premier, Enterprise")
        Try
            Dim ccf As GarvoLor.CCForm = EnterAndWait("<InvoiceRet><CustomerRef><ListID>32-1190000001</ListID><FullName>Dana Evans</FullName></CustomerRef>" &
                "<RefNumber>1100</RefNumber><TermsRef><FullName>Recurring Billing</FullName></TermsRef><Subtotal>60.00</Subtotal><BalanceRemaining>60.00</BalanceRemaining></InvoiceRet>")
            Assert.True(ccf.RecurringGroup.Visible)
            Assert.Equal("60.00", ccf.RBAmountBox.Text)
            ccf.CardNumBox.Text = "4111111111111111"
            ccf.ExpDateBox.Text = Future()
            Click(ccf.ChargeButton)
            ' The occurrence count is empty, so this charge must stop at validation. The missing
            ' transaction log below shows nothing was sent.
            Assert.Contains(Messages, Function(m) m.Contains("number of occurrences"))
            Assert.False(File.Exists(AppDir() & Date.Now.ToString("yyyyMMdd") & "transactionlog.xml"))

            ccf.RBOccurrencesBox.Text = "12"
            Click(ccf.ChargeButton)
            Dim transId As String = LastApproved().Split("/"c)(0)
            Dim data As XmlDocument = Company("QBCompany.xml")
            Dim invoice As XmlNode = data.SelectSingleNode("//InvoiceRet[RefNumber='1100']")
            ' The 60.00 payment brings the balance to 0.00. The payment is found through its
            ' AppliedToTxnRet pointing at the invoice's TxnID.
            Assert.Equal("0.00", invoice("BalanceRemaining").InnerText)
            Dim payment As XmlNode = data.SelectSingleNode("//ReceivePaymentRet[AppliedToTxnRet/TxnID='" & invoice("TxnID").InnerText & "']")
            Assert.Equal("60.00", payment("TotalAmount").InnerText)
            Assert.Equal(transId, Ext(payment, "Q_TransID"))
            ' On the invoice, Q_Authorization holds the subscription ID, not a TransID/AuthCode
            ' pair. The payment carries the TransID.
            Dim subscription As String = Ext(invoice, "Q_Authorization")
            Assert.Contains("subscription ID: " & subscription, ccf.ResultLabel.Text)
            ' Rate 60.00, interval 1 and 12 occurrences, the last one typed at 515.
            Assert.Equal("60.00|1|12", Ext(invoice, "Q_RB_Rate") & "|" & Ext(invoice, "Q_RB_Intv") & "|" & Ext(invoice, "Q_RB_Occ"))
        Finally
            CloseAll(main)
        End Try
    End Sub

    <Fact>
    Public Sub PointOfSaleReceiptIsChargedAndGetsItsCustomFields()
        Dim main As GarvoLor.MainForm = StartQuickBooks("HPS", "Point of Sale")
        Try
            Enter("QBPOSCompanyInbox", "<SalesReceiptRet><Cashier>Lee</Cashier><CustomerListID>-6002</CustomerListID><SalesReceiptNumber>104</SalesReceiptNumber>" &
                  "<Total>9.00</Total><TenderCreditCardRet><CardName>Visa</CardName><TenderAmount>9.00</TenderAmount></TenderCreditCardRet></SalesReceiptRet>")
            ' Here no EnterAndWait is used: clicking POSButton is what opens the card form for the
            ' entered receipt.
            Click(main.POSButton)
            Dim ccf As GarvoLor.CCForm = OpenCCForm()
            ' The name, address and ZIP are not in the receipt. They come from customer -6002 in
            ' QBPOSCompany.xml.
            Assert.Equal("9.00|104|Dana|Evans|19 Cedar Court|97301", String.Join("|", {ccf.AmountBox.Text, ccf.InvoiceNumBox.Text, ccf.FirstNameBox.Text,
                                                                                      ccf.LastNameBox.Text, ccf.AddressBox.Text, ccf.ZipBox.Text}))
            ccf.CardNumBox.Text = "4111111111111111"
            ccf.ExpDateBox.Text = Future()
            Click(ccf.ChargeButton)
            Dim sale As String = LastApproved()
            Dim receipt As XmlNode = Company("QBPOSCompany.xml").SelectSingleNode("//SalesReceiptRet[SalesReceiptNumber='104']")
            ' The Point of Sale receipt gets the same TransID/AuthCode/amount form of
            ' Q_Authorization as the desktop one, here ending in 9.00.
            Assert.Equal(sale & "/9.00", Ext(receipt, "Q_Authorization"))
        Finally
            CloseAll(main)
        End Try
    End Sub
End Class
