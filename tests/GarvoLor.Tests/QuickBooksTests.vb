Imports System.Reflection

''' <summary>
''' The program joined to QuickBooks (desktop and Point of Sale, the stand-ins in stubs/QuickBooks),
''' driven through MainForm the way a user does.
''' </summary>
Public Class QuickBooksTests
    ''' <summary>
    ''' Suffix of the application log: LogText prefixes it with today's date as yyyyMMdd to get the
    ''' day's file name.
    ''' </summary>
    Private Shared ReadOnly Log As String = "commonlog.txt"

    ''' <summary>Puts the sample company data beside the program, with empty inboxes.</summary>
    Private Shared Sub CopyCompany()
        ' Walks up from the program's folder until an ancestor holds stubs/QuickBooks. If no
        ' ancestor has it, Parent eventually returns Nothing and the next FullName call throws.
        Dim dir As New DirectoryInfo(AppDir())
        While Not Directory.Exists(Path.Combine(dir.FullName, "stubs", "QuickBooks"))
            dir = dir.Parent
        End While
        ' The True overwrite flag replaces the company files left by an earlier test, so each test
        ' starts from the sample data.
        For Each f As String In Directory.GetFiles(Path.Combine(dir.FullName, "stubs", "QuickBooks"), "*.xml")
            File.Copy(f, AppDir() & Path.GetFileName(f), True)
        Next
        ' The inbox folders are deleted with their contents so an entry dropped by an earlier test
        ' is not read again. Enter creates them again when needed.
        For Each inbox As String In {"QBCompanyInbox", "QBPOSCompanyInbox"}
            If Directory.Exists(AppDir() & inbox) Then Directory.Delete(AppDir() & inbox, True)
        Next
    End Sub

    ''' <summary>
    ''' The steps run in order: clear the folder, copy the company data, save the settings, then
    ''' open the form. This way the form starts with these settings and this data. The payment
    ''' provider is always Authorize.Net here.
    ''' </summary>
    Private Shared Function StartMain(ByVal txAllowed As String, ByVal paymentAllowed As String) As GarvoLor.MainForm
        CleanAppDir()
        CopyCompany()
        Dim s As New Collections.Specialized.ListDictionary
        s("txAllowed") = txAllowed
        s("paymentAllowed") = paymentAllowed
        s("PaymentProvider") = "Authorize.Net"
        SaveSettings(s)
        Dim main As GarvoLor.MainForm = OpenMain()
        Return main
    End Function

    ''' <summary>Starts the program, connects to QuickBooks desktop and, when asked, initializes.</summary>
    Private Shared Function StartDesktop(ByVal paymentAllowed As String, ByVal init As Boolean, Optional ByVal txAllowed As String = "SalesReceipt,ReceivePayment,CreditMemo,Invoice") As GarvoLor.MainForm
        ' The default txAllowed lists four transaction types. A caller can narrow it, or pass
        ' Nothing to store no value.
        Dim main = StartMain(txAllowed, paymentAllowed)
        SelectQB(main, "Pro, Premier, Enterprise")
        If init Then Initialize(main)
        Return main
    End Function

    ''' <summary>Picks an entry of the Select QuickBooks Version list and clicks it.</summary>
    Private Shared Sub SelectQB(ByVal main As GarvoLor.MainForm, ByVal version As String)
        ' A ListBox has no PerformClick, so the protected Control.OnClick is called by reflection
        ' once the entry is selected. The version text must match a list entry exactly.
        Ui.Run(Sub()
                   main.SelectQBBtn.PerformClick()
                   main.SelectQBListbox.SelectedItem = version
                   GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main.SelectQBListbox, {EventArgs.Empty})
                   Pump(300)
               End Sub)
    End Sub

    ''' <summary>
    ''' The first desktop test shows what this click does: it writes a data event subscription and
    ''' custom field definitions into QBCompany.xml.
    ''' </summary>
    Private Shared Sub Initialize(ByVal main As GarvoLor.MainForm)
        Ui.Run(Sub()
                   main.InitBtn.PerformClick()
                   Pump(300)
               End Sub)
    End Sub

    ''' <summary>Enters a transaction in QuickBooks: its Ret element dropped into the inbox.</summary>
    Private Shared Sub Enter(ByVal inbox As String, ByVal retXml As String)
        ' CreateDirectory does nothing if the inbox exists. A new GUID per file keeps several
        ' entries from overwriting each other.
        Directory.CreateDirectory(AppDir() & inbox)
        File.WriteAllText(AppDir() & inbox & "/" & Guid.NewGuid.ToString & ".xml", retXml)
    End Sub

    ''' <summary>
    ''' Only the ref number and the payment method vary. The fixed total of 25.00 is the amount the
    ''' recent-transactions list is expected to show.
    ''' </summary>
    Private Shared Function SalesReceipt(ByVal refNumber As String, ByVal paymentMethod As String) As String
        Return "<SalesReceiptRet><CustomerRef><ListID>31-1190000001</ListID><FullName>Ben Carter</FullName></CustomerRef>" &
               "<TxnDate>2026-12-16</TxnDate><RefNumber>" & refNumber & "</RefNumber>" &
               "<PaymentMethodRef><FullName>" & paymentMethod & "</FullName></PaymentMethodRef>" &
               "<Subtotal>25.00</Subtotal><TotalAmount>25.00</TotalAmount>" &
               "<SalesReceiptLineRet><TxnLineID>1</TxnLineID><Desc>Cake</Desc><Amount>25.00</Amount></SalesReceiptLineRet></SalesReceiptRet>"
    End Function

    Private Shared Function LogText() As String
        ' If no log exists yet, the function returns an empty string, so a Contains check fails
        ' instead of throwing.
        Dim f As String = AppDir() & Date.Now.ToString("yyyyMMdd") & Log
        If Not File.Exists(f) Then Return ""
        Return File.ReadAllText(f)
    End Function

    ''' <summary>Lets the program run until the log holds text (at most 10 s).</summary>
    Private Shared Function WaitForLog(ByVal text As String) As Boolean
        ' Polls for up to 10 seconds, pumping about 250 ms between reads and rereading the whole
        ' log each time. It returns False on timeout, so the caller's Assert.True reports the
        ' missing line.
        Dim until As Date = Date.Now.AddSeconds(10)
        While Date.Now < until
            Ui.Run(Sub() Pump(250))
            If LogText().Contains(text) Then Return True
        End While
        Return False
    End Function

    ''' <summary>The card form that MainForm opened last (its private field).</summary>
    Private Shared Function CCFormOf(ByVal main As GarvoLor.MainForm) As GarvoLor.CCForm
        ' Reads MainForm's private _ccf field by reflection. GetValue returns Object, and it is
        ' converted to CCForm on return.
        Return GetType(GarvoLor.MainForm).GetField("_ccf", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main)
    End Function

    ''' <summary>
    ''' Loads the file again on each call, so assertions see what the program wrote most recently.
    ''' </summary>
    Private Shared Function Company() As XmlDocument
        Dim d As New XmlDocument
        d.Load(AppDir() & "QBCompany.xml")
        Return d
    End Function

    <Fact>
    Public Sub DesktopConnectsAndInitializeSubscribesAndDefinesTheCustomFields()
        ' StartMain is used instead of StartDesktop so the state between connecting and
        ' initializing can be checked.
        Dim main = StartMain("SalesReceipt,ReceivePayment,CreditMemo,Invoice", "Visa,MasterCard")
        Try
            SelectQB(main, "Pro, Premier, Enterprise")
            ' Right after connecting, the version string is known, the POS button has switched to
            ' waiting for payment, and Init is enabled.
            Assert.Equal("QBD7.0V7.0R3.1", main.qbAccess.QBInfo)
            Assert.Equal("Wait for payment", main.POSButton.Text)
            Assert.True(main.InitBtn.Enabled)

            Initialize(main)
            Dim data As XmlDocument = Company()
            ' Initializing must register the COM callback ProgID and four transaction event types.
            Assert.Equal("QBAMerchantHandler.EventHandler", data.SelectSingleNode("//DataEventSubscriptionRet/COMCallbackInfo/ProgID").InnerText)
            Assert.Equal(4, data.SelectNodes("//DataEventSubscriptionRet/TxnEventSubscription/TxnEventType").Count)
            ' Each of the seven custom fields must have a DataExtDefRet, and a Recurring Billing
            ' payment method must exist.
            For Each field As String In {"Q_Authorization", "Q_RB_Rate", "Q_RB_Intv", "Q_RB_Occ", "Q_CCNumber", "Q_AuthCode", "Q_TransID"}
                Assert.NotNull(data.SelectSingleNode("//DataExtDefRet[DataExtName='" & field & "']"))
            Next
            Assert.NotNull(data.SelectSingleNode("//PaymentMethodRet[Name='Recurring Billing']"))
            Assert.Contains(Messages, Function(m) m.Contains("Multi-User"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SalesReceiptEnteredInQuickBooksReachesProcessEvent()
        Dim main = StartDesktop("Visa,MasterCard", True)
        Try
            ' Visa is in paymentAllowed and SalesReceipt is in txAllowed, so this event should be
            ' accepted.
            Enter("QBCompanyInbox", SalesReceipt("3100", "Visa"))
            Assert.True(WaitForLog("Event received SalesReceipt"))
            ' The TxnID is assigned when the receipt is entered, so it is read back from the
            ' company file. Both the log line "TXID: <id> OP: Add" and the card form's qbTxId must
            ' carry it.
            Dim receipt As XmlNode = Company().SelectSingleNode("//SalesReceiptRet[RefNumber='3100']")
            Assert.Contains("TXID: " & receipt.SelectSingleNode("TxnID").InnerText & " OP: Add", LogText())
            Assert.Equal(receipt.SelectSingleNode("TxnID").InnerText, CCFormOf(main).qbTxId)
            Assert.True(CCFormOf(main).Visible)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EventsOfAPaymentMethodOrTypeNotAllowedAreRejected()
        ' Only Visa payments and only SalesReceipt and ReceivePayment types are allowed. A Cash
        ' receipt is rejected by its method, and an Invoice is rejected by its type.
        Dim main = StartDesktop("Visa", True, "SalesReceipt,ReceivePayment")
        Try
            Enter("QBCompanyInbox", SalesReceipt("3101", "Cash"))
            Assert.True(WaitForLog("Payment Method not accepted Cash"))
            Enter("QBCompanyInbox", "<InvoiceRet><CustomerRef><ListID>30-1190000001</ListID></CustomerRef><RefNumber>1003</RefNumber>" &
                  "<Subtotal>50.00</Subtotal><BalanceRemaining>50.00</BalanceRemaining></InvoiceRet>")
            Assert.True(WaitForLog("Event not accepted Invoice"))
            ' Neither rejected event may leave the card form shown.
            Assert.False(CCFormOf(main).Visible)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WaitForPaymentListsTheRecentTransactions()
        ' Settings without transaction types (txAllowed) still list them.
        Dim main = StartDesktop("Visa", False, Nothing)
        Try
            ' No Initialize was done, yet the entered receipt must still appear in the Wait for
            ' payment list.
            Enter("QBCompanyInbox", SalesReceipt("3102", "Visa"))
            Dim rows As New List(Of String)
            Dim openAfterBackgroundDoubleClick As Boolean
            ' The handler collects each row's text with sub-items 1 and 3, which hold the type,
            ' the customer and the amount, e.g. "SalesReceipt … 25.00".
            Ui.OnDialog = Sub(f)
                              For Each item As ListViewItem In DirectCast(f, GarvoLor.SelectSalesReceiptDialog).ListView1.Items
                                  rows.Add(item.Text & " " & item.SubItems(1).Text & " " & item.SubItems(3).Text)
                              Next
                              ' A double-click on the dialog's background with no row selected.
                              GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
                              ' Visible is read before Close, so the assertion below shows that a
                              ' background double-click neither closes the dialog nor picks a row.
                              openAfterBackgroundDoubleClick = f.Visible
                              f.Close()
                          End Sub
            Ui.Run(Sub() main.POSButton.PerformClick())
            Assert.Equal({"SalesReceipt Ben Carter 25.00"}, rows.ToArray())
            Assert.True(openAfterBackgroundDoubleClick)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PayingAnInvoiceLowersItsBalanceAndRecordsTheAuthorization()
        Dim main = StartDesktop("Visa", True)
        Try
            ' This invoice starts with a 240.00 balance. A payment of 100 leaves 240 - 100 =
            ' 140.00, and IsPaid stays false.
            Dim invoice As XmlDocument = main.qbAccess.getInvoice("47-1190000001")
            ' Arguments are the amount, the authorization code, the transaction ID, the type and
            ' the operation. The memo keeps the amount as passed ("9001/AUTH42/100"). The
            ' Q_Authorization value formats it with two decimals ("9001/AUTH42/100.00").
            Ui.Run(Sub() main.qbAccess.createReceivePaymentForInvoice(invoice, "100", "AUTH42", "9001", "Invoice", "Add"))
            invoice = main.qbAccess.getInvoice("47-1190000001")
            Assert.Equal("140.00", invoice.SelectSingleNode("//BalanceRemaining").InnerText)
            Assert.Equal("false", invoice.SelectSingleNode("//IsPaid").InnerText)
            Dim ext As XmlNode = invoice.SelectSingleNode("//DataExtRet[DataExtName='Q_Authorization']")
            ' The checks read child nodes by position, with the name at index 1 and the value at
            ' index 3, so they rely on the element order inside DataExtRet.
            Assert.Equal("Q_Authorization", ext.ChildNodes(1).InnerText)
            Assert.Equal("9001/AUTH42/100.00", ext.ChildNodes(3).InnerText)
            Dim payment As XmlNode = Company().SelectSingleNode("//ReceivePaymentRet[Memo='9001/AUTH42/100']")
            Assert.Equal("100.00", payment.SelectSingleNode("TotalAmount").InnerText)
            Assert.Equal("AUTH42", payment.SelectSingleNode("DataExtRet[DataExtName='Q_AuthCode']/DataExtValue").InnerText)

            ' The rest of the balance pays the invoice.
            Ui.Run(Sub() main.qbAccess.createReceivePaymentForInvoice(invoice, "140", "AUTH43", "9002", "Invoice", "Modify"))
            Assert.Equal(0, main.qbAccess.queryInvoices().SelectNodes("//InvoiceRet").Count)
            Assert.Equal("9002/AUTH43/140.00", main.qbAccess.getInvoice("47-1190000001").SelectSingleNode("//DataExtRet[DataExtName='Q_Authorization']/DataExtValue").InnerText)

            ' An amount of a thousand or more goes to QuickBooks without a thousands separator.
            Enter("QBCompanyInbox", "<InvoiceRet><CustomerRef><ListID>30-1190000001</ListID></CustomerRef><RefNumber>1004</RefNumber>" &
                  "<Subtotal>1250.00</Subtotal><BalanceRemaining>1250.00</BalanceRemaining></InvoiceRet>")
            Dim large As XmlNode = main.qbAccess.queryInvoices().SelectSingleNode("//InvoiceRet[RefNumber='1004']/TxnID")
            invoice = main.qbAccess.getInvoice(large.InnerText)
            ' The 1250 payment must clear the 1250.00 balance exactly, giving 0.00.
            Ui.Run(Sub() main.qbAccess.createReceivePaymentForInvoice(invoice, "1250", "AUTH44", "9003", "Invoice", "Add"))
            Assert.Equal("0.00", main.qbAccess.getInvoice(large.InnerText).SelectSingleNode("//BalanceRemaining").InnerText)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MinimizedToTheTrayAndRestoredTheConnectionKeepsItsButtonsAndLogsInOnce()
        ' Point of Sale is chosen with no initialize step.
        Dim main = StartMain("SalesReceipt", "Visa")
        Try
            SelectQB(main, "Point of Sale")
            ' Minimizing must take the form out of the taskbar.
            main.WindowState = FormWindowState.Minimized
            Pump(300)
            Assert.False(main.ShowInTaskbar)
            ' The tray icon's double-click, as the icon raises it.
            Dim raise = GetType(NotifyIcon).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic)
            raise.Invoke(main.NotifyIcon1, New Object() {EventArgs.Empty})
            Pump(300)
            Assert.Equal(FormWindowState.Normal, main.WindowState)
            Assert.True(main.ShowInTaskbar)
            Assert.True(main.POSButton.Enabled)
            Assert.True(main.SubscribeMenu.Enabled)
            Assert.False(main.SelectQBBtn.Enabled)
            ' Exactly one "Login: " line means restoring the window did not connect again.
            Assert.Single(Text.RegularExpressions.Regex.Matches(LogText(), "Login: "))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PointOfSaleConnectsAndShowsAReceiptByRefNumberAndTheLatestCardReceipt()
        Dim main = StartMain("SalesReceipt", "Visa")
        Try
            SelectQB(main, "Point of Sale")
            Assert.Equal("QBPOSV7.0R3.1", main.qbAccess.QBInfo)
            Assert.True(main.POSButton.Enabled)
            Assert.True(main.GetSalesReceiptMenu.Enabled)
            Assert.True(main.ViewSalesReceiptByRefMenu.Visible)

            ' The handler types "102" into every TextBox of the dialog and presses its
            ' AcceptButton.
            Ui.OnDialog = Sub(f)
                              For Each c As Control In f.Controls
                                  If TypeOf c Is TextBox Then c.Text = "102"
                              Next
                              f.AcceptButton.PerformClick()
                          End Sub
            Ui.Run(Sub()
                       main.ViewSalesReceiptByRefMenu.PerformClick()
                       Pump(300)
                   End Sub)
            ' The message must show the cashier and the total 11.10 of receipt 102.
            Assert.Contains(Messages, Function(m) m.Contains("Cashier: Sam") And m.Contains("Total: 11.10"))

            ' Only the receipt paid by card in the last minutes is taken, without asking.
            Enter("QBPOSCompanyInbox", "<SalesReceiptRet><Cashier>Lee</Cashier><CustomerListID>-6002</CustomerListID><SalesReceiptNumber>104</SalesReceiptNumber>" &
                  "<Total>9.00</Total><TenderCreditCardRet><CardName>Visa</CardName><TenderAmount>9.00</TenderAmount></TenderCreditCardRet></SalesReceiptRet>")
            Enter("QBPOSCompanyInbox", "<SalesReceiptRet><Cashier>Lee</Cashier><SalesReceiptNumber>105</SalesReceiptNumber>" &
                  "<Total>3.00</Total><TenderCashRet><TenderAmount>3.00</TenderAmount></TenderCashRet></SalesReceiptRet>")
            Ui.Run(Sub() main.POSButton.PerformClick())
            Dim ccf As GarvoLor.CCForm = CCFormOf(main)
            Dim data As New XmlDocument
            data.Load(AppDir() & "QBPOSCompany.xml")
            Assert.Equal(data.SelectSingleNode("//SalesReceiptRet[SalesReceiptNumber='104']/TxnID").InnerText, ccf.qbTxId)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MissingCompanyFileGivesQuickBooksError()
        Dim main = StartMain("SalesReceipt", "Visa")
        Try
            ' The company file is removed after StartMain copied it, so only the connection
            ' attempt fails.
            File.Delete(AppDir() & "QBCompany.xml")
            SelectQB(main, "Pro, Premier, Enterprise")
            Assert.Contains(Messages, Function(m) m.StartsWith("Could not start QuickBooks."))
            Assert.Contains(Messages, Function(m) m.Contains("Cannot access QuickBooks"))
            Assert.Contains("QuickBooks exception. Could not start QuickBooks.", LogText())
            ' The raw error code must appear in the log alongside the message.
            Assert.Contains("-2147220472", LogText())
            ' A failed connection leaves QBInfo as Nothing and the POS button text unchanged.
            Assert.Null(main.qbAccess.QBInfo)
            Assert.NotEqual("Wait for payment", main.POSButton.Text)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingStopsEventTrackingAndTheConnection()
        ' The program closes right after connecting, without initializing.
        Dim main = StartDesktop("Visa", False)
        main.Close()
        Assert.Contains("QuickBooks disconnected. Application Finish", LogText())
        ' QuickBooks' next callback is no longer queued for the program.
        Dim handler As Object = CreateObject("QBAMerchantHandler.EventHandler")
        handler.inform("<QBXML><QBXMLEvents><TxnEvent><TxnEventType>SalesReceipt</TxnEventType></TxnEvent></QBXMLEvents></QBXML>")
        Assert.Equal("", handler.GetEvent())
    End Sub
End Class
