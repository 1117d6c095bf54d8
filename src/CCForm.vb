Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security.Cryptography

''' <summary>
''' The card form: filled from a QuickBooks transaction, or empty as the virtual terminal, it charges
''' (or for a credit memo refunds) the card through the payment provider of the settings, or stores
''' the request for Process Payment.
''' </summary>
Public Class CCForm

    ''' <summary>
    ''' Raised with a one-line text for each approval, decline, stored request and subscription
    ''' result, and for a QuickBooks update that failed after an approval.
    ''' </summary>
    Public Event ccfMessage(ByVal message As String)
    ''' <summary>
    ''' Raised at the end of every approval, whichever provider charged, with qbTxId exactly as the
    ''' caller set it.
    ''' </summary>
    Public Event aNetTxComplete(ByVal qbTxID As String)
    ''' <summary>
    ''' Raised by txFailed, both for a decline and for any exception thrown while charging.
    ''' </summary>
    Public Event aNetTxFailed(ByVal qbTxID As String)

    ''' <summary>
    ''' Its qbAccess updates QuickBooks after an approval and after a subscription, and its
    ''' checkBatchPayments is called once a request is stored.
    ''' </summary>
    Public myparent As MainForm
    ''' <summary>
    ''' Read by key each time it is needed. PaymentProvider chooses among "Authorize.Net", "HPS" and
    ''' "PayPal", and any other value makes Charge ask for the settings instead.
    ''' </summary>
    Public Settings As ListDictionary
    ''' <summary>
    ''' Only handed back in aNetTxComplete and aNetTxFailed; nothing else in the form reads it.
    ''' </summary>
    Public qbTxId As String

    ''' <summary>
    ''' Passed on to the QuickBooks updates and stored with a saved request. "MANUAL", set by
    ''' initManual, skips the QuickBooks update after an approval.
    ''' </summary>
    Private eventOP As String = String.Empty
    ''' <summary>"SalesReceipt", "ReceivePayment", "CreditMemo", "Invoice", or empty for the virtual terminal.</summary>
    Private txtype As String = String.Empty
    ''' <summary>The QuickBooks document behind the form, Nothing for the virtual terminal.</summary>
    Private txDoc As XmlDocument
    ''' <summary>
    ''' Set only by enableRecurringBilling. It makes checkFields demand the recurring fields and
    ''' txApproved create a subscription.
    ''' </summary>
    Private recurring As Boolean = False

    ' Card reader: 0 = typing, 1 = reading track 1, 2 = track 1 read (track 2 and Enter follow), 3 = reading track 2.
    Private msrEnabled As Boolean = False
    Private msrState As Integer = 0
    ''' <summary>
    ''' Holds track 1 from its "%" through its closing "?", and is emptied at each new "%".
    ''' </summary>
    Private msrBuffer As New StringBuilder
    ''' <summary>The swiped track 1 with its sentinels, empty when the card was typed in.</summary>
    Private track1 As String = String.Empty

    Public Sub setEventOP(ByVal op As String)
        eventOP = op
    End Sub

    Public Sub initSalesReceipt(ByVal txDoc As XmlDocument, ByVal customerDoc As XmlDocument)
        initQBTransaction(txDoc, customerDoc, "SalesReceipt", "TotalAmount")
    End Sub

    Public Sub initPayment(ByVal txDoc As XmlDocument, ByVal customerDoc As XmlDocument)
        initQBTransaction(txDoc, customerDoc, "ReceivePayment", "TotalAmount")
    End Sub

    Public Sub initCreditMemo(ByVal txDoc As XmlDocument, ByVal customerDoc As XmlDocument)
        initQBTransaction(txDoc, customerDoc, "CreditMemo", "TotalAmount")
        ' A refund needs the original transaction ID, so its box is shown here, perhaps already
        ' filled by fillRefundID.
        TransIDLabel.Visible = True
        TransIDBox.Visible = True
        ChargeButton.Text = "Refund"
    End Sub

    Public Sub initInvoice(ByVal txDoc As XmlDocument, ByVal customerDoc As XmlDocument)
        ' BalanceRemaining rather than the total, so a partly paid invoice is charged only what is
        ' still owed.
        initQBTransaction(txDoc, customerDoc, "Invoice", "BalanceRemaining")
    End Sub

    ''' <summary>
    ''' A Point of Sale receipt: Total, SalesReceiptNumber and Cashier; the name and address come from
    ''' the POS customer.
    ''' </summary>
    Public Sub initPOSSalesReceipt(ByVal txDoc As XmlDocument, ByVal customerDoc As XmlDocument)
        Me.txDoc = txDoc
        txtype = "SalesReceipt"
        Dim ret As XmlNode = txDoc.SelectSingleNode("//SalesReceiptRet")
        ' Point of Sale names the amount Total and the number SalesReceiptNumber, where the
        ' desktop documents use TotalAmount and RefNumber.
        AmountBox.Text = childText(ret, "Total")
        InvoiceNumBox.Text = childText(ret, "SalesReceiptNumber")
        If childText(ret, "Cashier") <> String.Empty Then DescriptionBox.Text = "Cashier: " & childText(ret, "Cashier")
        ' No BillAddress and no full name are passed, so the address comes from the customer's
        ' BillAddress and the name only from its FirstName and LastName.
        fillCustomer(Nothing, customerDoc, String.Empty)
        fillRefundID(ret)
    End Sub

    Public Sub initManual()
        ' Marks the virtual terminal: with txDoc Nothing, an approval updates nothing in
        ' QuickBooks and a stored request carries no transaction XML.
        eventOP = "MANUAL"
        txtype = String.Empty
        txDoc = Nothing
        Text = "Virtual Terminal"
    End Sub

    Public Sub enableMSR()
        msrEnabled = True
        ' KeyPreview lets the form's KeyPress handler see each key before the focused box does, so
        ' swiped characters can be swallowed.
        KeyPreview = True
    End Sub

    Public Sub enableRecurringBilling()
        recurring = True
        RecurringGroup.Visible = True
        ' Copies AmountBox as it stands, so this must be called after the init method that filled
        ' it. The interval starts at one month.
        RBAmountBox.Text = AmountBox.Text
        RBIntervalBox.Text = "1"
    End Sub

    ''' <summary>
    ''' Fills the form from a QuickBooks desktop document: the Ret element of txType, alone or inside
    ''' a full query response.
    ''' </summary>
    Private Sub initQBTransaction(ByVal doc As XmlDocument, ByVal customerDoc As XmlDocument, ByVal type As String, ByVal amountName As String)
        txDoc = doc
        txtype = type
        ' "//" finds the Ret element at any depth, so both a lone Ret and one inside a full query
        ' response work.
        Dim ret As XmlNode = doc.SelectSingleNode("//" & type & "Ret")
        ' Without that element the boxes stay empty, but txDoc and txtype are already set and are
        ' still handed to the QuickBooks update on approval.
        If ret Is Nothing Then Exit Sub
        AmountBox.Text = childText(ret, amountName)
        InvoiceNumBox.Text = childText(ret, "RefNumber")
        DescriptionBox.Text = childText(ret, "Memo")
        ' The transaction's BillAddress comes first; fillCustomer falls back to the customer's own
        ' address when it is missing.
        fillCustomer(ret.SelectSingleNode("BillAddress"), customerDoc, childText(ret, "CustomerRef/FullName"))
        fillRefundID(ret)
    End Sub

    ''' <summary>
    ''' Name from the customer (FirstName, LastName; else the transaction's customer name), address
    ''' from the transaction's BillAddress, else the customer's.
    ''' </summary>
    Private Sub fillCustomer(ByVal bill As XmlNode, ByVal customerDoc As XmlDocument, ByVal fullName As String)
        Dim cust As XmlNode = Nothing
        ' A Nothing customerDoc leaves cust Nothing, and childText then returns empty strings for
        ' both names.
        If customerDoc IsNot Nothing Then cust = customerDoc.SelectSingleNode("//CustomerRet")
        If bill Is Nothing AndAlso cust IsNot Nothing Then bill = cust.SelectSingleNode("BillAddress")
        FirstNameBox.Text = childText(cust, "FirstName")
        LastNameBox.Text = childText(cust, "LastName")
        ' Only when the customer record has neither name is the transaction's full name split at
        ' its last space: "Mary Ann Lee" gives first "Mary Ann" and last "Lee". With no space, i
        ' is -1 and the whole name becomes the last name.
        If FirstNameBox.Text = String.Empty AndAlso LastNameBox.Text = String.Empty AndAlso fullName.Trim <> String.Empty Then
            Dim i As Integer = fullName.Trim.LastIndexOf(" "c)
            FirstNameBox.Text = If(i > 0, fullName.Trim.Substring(0, i), String.Empty)
            LastNameBox.Text = fullName.Trim.Substring(i + 1)
        End If
        ' The "|" union returns whichever of Addr1 or Street comes first in the document.
        AddressBox.Text = childText(bill, "Addr1|Street") ' Street in a Point of Sale address
        CityBox.Text = childText(bill, "City")
        StateBox.Text = childText(bill, "State")
        ZipBox.Text = childText(bill, "PostalCode")
    End Sub

    ''' <summary>The original transaction ID for a refund: the first part of Q_Authorization (transID/authcode/amount).</summary>
    Private Sub fillRefundID(ByVal ret As XmlNode)
        ' ".//" searches ret's descendants for the extension named Q_Authorization. When there is
        ' none, the box keeps its text.
        Dim auth As String = childText(ret, ".//DataExtRet[DataExtName='Q_Authorization']/DataExtValue")
        ' "123/AB7/10.00" gives "123"; a value with no slash is taken whole.
        If auth <> String.Empty Then TransIDBox.Text = auth.Split("/"c)(0)
    End Sub

    ''' <summary>
    ''' Returns "" for a Nothing node or for no match, so callers can chain lookups without checks.
    ''' When several nodes match, only the first one's text is used.
    ''' </summary>
    Private Function childText(ByVal node As XmlNode, ByVal path As String) As String
        If node Is Nothing Then Return String.Empty
        Dim n As XmlNode = node.SelectSingleNode(path)
        If n Is Nothing Then Return String.Empty
        Return n.InnerText
    End Function

    Private Sub CCForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim provider As String = CStr(Settings("PaymentProvider"))
        ' Storing is offered only for the two providers StoreButton_Click can serialize; for any
        ' other provider the button stays disabled.
        StoreButton.Enabled = (provider = "Authorize.Net" OrElse provider = "HPS")
    End Sub

    ' ---- card reader ----

    ''' <summary>
    ''' A card reader types "%B number ^ LAST/FIRST ^ YYMM ...?" (track 1), often followed by track 2
    ''' (";...?") and Enter. The track is kept from the form's fields and fills card number, name and
    ''' expiry. A "%" not followed by "B" is typed where it was meant.
    ''' </summary>
    Private Sub CCForm_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        ' Does nothing unless enableMSR ran; after that, every key passes through this state
        ' machine.
        If Not msrEnabled Then Exit Sub
        Dim c As Char = e.KeyChar
        Select Case msrState
            Case 0
                ' Only "%" leaves typing mode. It is swallowed until the next key shows whether a
                ' card is being read.
                If c = "%"c Then
                    msrBuffer.Length = 0
                    msrBuffer.Append(c)
                    msrState = 1
                    e.Handled = True
                End If
            Case 1
                msrBuffer.Append(c)
                e.Handled = True
                ' A second character other than B means the "%" was typed by hand, so both
                ' swallowed characters are put back into the focused text box and reading stops.
                If msrBuffer.Length = 2 AndAlso Char.ToUpper(c) <> "B"c Then
                    msrState = 0
                    If TypeOf ActiveControl Is TextBox Then DirectCast(ActiveControl, TextBox).SelectedText = msrBuffer.ToString
                ElseIf c = "?"c Then
                    msrState = 2
                    readTrack1(msrBuffer.ToString)
                End If
            Case 2
                ' A ";" after track 1 starts track 2, which is swallowed up to its own "?".
                If c = ";"c Then
                    msrState = 3
                    e.Handled = True
                ElseIf c = ChrW(13) OrElse c = ChrW(10) Then
                    msrState = 0
                    e.Handled = True
                Else
                    ' Any other key ends card mode and reaches the focused control unhandled, so
                    ' typing straight after a swipe still works.
                    msrState = 0
                End If
            Case 3
                e.Handled = True
                ' The closing "?" of track 2 returns to state 2, where the Enter that follows is
                ' swallowed.
                If c = "?"c Then msrState = 2
        End Select
    End Sub

    Private Sub readTrack1(ByVal track As String)
        ' Trace: "%B1234^DOE/JANE^2703101?" is trimmed of its sentinels and split into "B1234",
        ' "DOE/JANE" and "2703101".
        Dim parts() As String = track.Trim("%"c, "?"c).Split("^"c)
        ' Fewer than three fields, or a first field holding only the format letter, counts as a
        ' bad read; the boxes keep what they had.
        If parts.Length < 3 OrElse parts(0).Length < 2 Then
            ResultLabel.Text = "The card could not be read. Please swipe again or type the card number."
            Exit Sub
        End If
        ' Substring(1) drops the format letter B.
        CardNumBox.Text = parts(0).Substring(1).Trim
        Dim names() As String = parts(1).Split("/"c)
        LastNameBox.Text = names(0).Trim
        FirstNameBox.Text = If(names.Length > 1, names(1).Trim, String.Empty)
        ' The track gives YYMM, so "2703" becomes "0327", the MMYY that the requests use. A
        ' shorter date leaves the box as it was.
        If parts(2).Length >= 4 Then ExpDateBox.Text = parts(2).Substring(2, 2) & parts(2).Substring(0, 2)
        ' Assigned after CardNumBox.Text because setting the number fires CardNumBox_TextChanged,
        ' which empties track1; in the other order the track would be lost.
        track1 = track
        ResultLabel.Text = String.Empty
    End Sub

    Private Sub CardNumBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CardNumBox.TextChanged
        ' A card number typed over a swiped one is no longer card-present.
        track1 = String.Empty
    End Sub

    ' ---- request fields ----

    Private Function isRefund() As Boolean
        ' Only a credit memo is a refund; every other type, and the virtual terminal, is a charge.
        Return txtype = "CreditMemo"
    End Function

    Private Function amount() As String
        ' CDec reads the text in the current culture, and the invariant format always writes two
        ' decimals with a point, so "12.5" gives "12.50". checkFields must run first, because a
        ' non-numeric text makes CDec throw.
        Return CDec(AmountBox.Text.Trim).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The expiry as MMYY.</summary>
    Private Function expDate() As String
        ' "03/27" and "0327" both give "0327"; the length is not checked.
        Return ExpDateBox.Text.Replace("/", String.Empty).Trim
    End Function

    ''' <summary>Tells what is missing before anything is sent.</summary>
    Private Function checkFields() As Boolean
        ' Each check shows one message and stops, so only the first missing field is reported.
        If CardNumBox.Text.Trim = String.Empty Then
            MsgBox("Please enter the card number.", MsgBoxStyle.Exclamation)
            Return False
        End If
        If Not IsNumeric(AmountBox.Text.Trim) Then
            MsgBox("Please enter the amount.", MsgBoxStyle.Exclamation)
            Return False
        End If
        If isRefund() AndAlso TransIDBox.Text.Trim = String.Empty Then
            MsgBox("Please enter the original transaction ID of the sale to refund.", MsgBoxStyle.Exclamation)
            Return False
        End If
        ' Val reads leading digits, so "3 months" counts as 3 and an empty box as 0, which fails
        ' the check.
        If recurring AndAlso Not (IsNumeric(RBAmountBox.Text.Trim) AndAlso Val(RBIntervalBox.Text) >= 1 AndAlso Val(RBOccurrencesBox.Text) >= 1) Then
            MsgBox("Please enter the recurring amount, the interval in months and the number of occurrences.", MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function

    Private Function anetFields() As NameValueCollection
        Dim f As New NameValueCollection
        f("x_login") = CStr(Settings("AuthNetLogin"))
        f("x_tran_key") = CStr(Settings("AuthNetTransKey"))
        ' Asks for a delimited reply whose fields are separated by "," and each wrapped in "|";
        ' chargeAnet splits and unwraps them that way.
        f("x_version") = "3.1"
        f("x_delim_data") = "TRUE"
        f("x_delim_char") = ","
        f("x_encap_char") = "|"
        f("x_relay_response") = "FALSE"
        ' A credit names the original transaction, and the card number and amount are sent with
        ' it.
        If isRefund() Then
            f("x_type") = "CREDIT"
            f("x_trans_id") = TransIDBox.Text.Trim
        Else
            f("x_type") = "AUTH_CAPTURE"
        End If
        f("x_method") = "CC"
        f("x_amount") = amount()
        f("x_card_num") = CardNumBox.Text.Trim
        f("x_exp_date") = expDate()
        f("x_card_code") = CardCodeBox.Text.Trim
        f("x_first_name") = FirstNameBox.Text.Trim
        f("x_last_name") = LastNameBox.Text.Trim
        f("x_address") = AddressBox.Text.Trim
        f("x_city") = CityBox.Text.Trim
        f("x_state") = StateBox.Text.Trim
        f("x_zip") = ZipBox.Text.Trim
        f("x_invoice_num") = InvoiceNumBox.Text.Trim
        f("x_description") = DescriptionBox.Text.Trim
        f("x_test_request") = CStr(Settings("TestCheck"))
        ' A card-present account adds the card-present fields. When the card was swiped in this
        ' form, track 1 is also sent, without its "%" and "?" sentinels.
        If CBool(Settings("CPAccount")) Then
            f("x_cpversion") = "1.0"
            f("x_market_type") = "2"
            f("x_device_type") = "5" ' personal computer based terminal
            If track1 <> String.Empty Then f("x_track1") = track1.Trim("%"c, "?"c)
        End If
        Return f
    End Function

    Private Function hpsFields() As NameValueCollection
        Dim f As New NameValueCollection
        f("UserName") = CStr(Settings("HPSUserName"))
        f("Password") = CStr(Settings("HPSPassword"))
        ' Sales and returns use the same fields; for a return, PNRef carries the original
        ' transaction ID.
        f("TransType") = If(isRefund(), "Return", "Sale")
        If isRefund() Then f("PNRef") = TransIDBox.Text.Trim
        f("NameOnCard") = customerName()
        f("CardNum") = CardNumBox.Text.Trim
        f("ExpDate") = expDate()
        f("CVNum") = CardCodeBox.Text.Trim
        f("Street") = AddressBox.Text.Trim
        f("Zip") = ZipBox.Text.Trim
        f("InvNum") = InvoiceNumBox.Text.Trim
        f("Amount") = amount()
        ' HPS receives the track with its sentinels, unlike the Authorize.Net request.
        If track1 <> String.Empty Then f("MagData") = track1
        Return f
    End Function

    ' ---- charging ----

    Private Sub ChargeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChargeButton.Click
        If Not checkFields() Then Exit Sub
        ResultLabel.Text = My.Resources.SendingRequest
        Cursor = Cursors.WaitCursor
        ' Any exception from building, posting or parsing, including an error status from the
        ' gateway, becomes a failed transaction carrying the exception's message.
        Try
            Select Case CStr(Settings("PaymentProvider"))
                Case "Authorize.Net"
                    chargeAnet()
                Case "HPS"
                    chargeHPS()
                Case "PayPal"
                    chargePayPal()
                ' An unknown provider sends nothing and raises no event.
                Case Else
                    ResultLabel.Text = String.Empty
                    MsgBox(My.Resources.PleaseCreateYourSettingsUnderToolsSettings, MsgBoxStyle.Exclamation)
            End Select
        Catch ex As Exception
            txFailed("Error: " & ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub chargeAnet()
        Dim f As NameValueCollection = anetFields()
        Dim resp As String = post(CStr(Settings("AuthNetServer")), formData(f), "application/x-www-form-urlencoded")
        ' The raw reply is appended to the day's file before it is parsed, so even an unreadable
        ' reply is kept.
        common.writeResult(DateTime.Now.ToString & " " & resp & vbCrLf, DateTime.Now.ToString("yyyyMMdd") & "authorize.txt", False, True)
        Dim vals() As String = resp.Split(","c)
        common.writeAnetLogFile(vals, f, Settings("CPAccount"), DateTime.Now.ToString("yyyyMMdd") & "transactionlog.xml")
        Dim cp As Boolean = CBool(Settings("CPAccount"))
        ' Returns field i without its "|" wrapper, or "" past the end, so a short reply reads as a
        ' decline instead of throwing.
        Dim v = Function(i As Integer) As String
                    If i < vals.Length Then Return vals(i).Trim("|"c)
                    Return String.Empty
                End Function
        ' Card-present replies place the fields differently: the response code is at 1 instead of
        ' 0, the transaction ID at 7 instead of 6, and the card-code result at 6 instead of 38. A
        ' response code of "1" is an approval.
        If v(If(cp, 1, 0)) = "1" Then
            txApproved(v(4), v(If(cp, 7, 6)))
        Else
            ' The decline text is the reason text followed by the reason code in brackets; reason
            ' 44 adds the card-code explanation and reason 45 the address one.
            Dim err As String = v(3) & " (" & v(2) & ")"
            If v(2) = "44" Then err &= My.Resources.TheCardCodeVerificationCCVReturnedTheFollowingError & common.getCVVExplain(v(If(cp, 6, 38)))
            If v(2) = "45" Then err &= My.Resources.TheAddressVerificationSystemAVSReturnedTheFollowingError & common.getAVSExplain(v(5))
            txFailed("Transaction declined. " & err)
        End If
    End Sub

    Private Sub chargeHPS()
        Dim f As NameValueCollection = hpsFields()
        Dim resp As String = post(CStr(Settings("HPSServer")), formData(f), "application/x-www-form-urlencoded")
        Dim hpsResp As New common.HPSResponse
        hpsResp.amount = f("Amount")
        hpsResp.txtype = txtype
        ' An empty reply becomes an error with reason -9999, so it is logged and reported like any
        ' other decline.
        If resp.Length = 0 Then
            hpsResp.hpsReason = "-9999"
            hpsResp.hpsError = "The response from HPS was null."
        Else
            Dim xmlResp As New XmlDocument
            ' LoadXml throws on a reply that is not XML, and ChargeButton_Click's handler reports
            ' that as a failure.
            xmlResp.LoadXml(resp)
            hpsResp.hpsxml = xmlResp
        End If
        common.writeHPSLogFile(hpsResp, DateTime.Now.ToString("yyyyMMdd") & "transactionlog.xml")
        ' Approval is decided only by whether hpsError is still Nothing once the reply has been
        ' set.
        If hpsResp.hpsError Is Nothing Then
            txApproved(hpsResp.hpsAuthCode, hpsResp.hpsPNRef)
        Else
            Dim mesg As String = "Transaction declined. " & hpsResp.hpsError & " (" & hpsResp.hpsResponseMessage & "/" & hpsResp.hpsReason & ")"
            mesg &= avsCvvText(hpsResp.hpsAVS, hpsResp.hpsCVV)
            txFailed(mesg)
        End If
    End Sub

    ''' <summary>
    ''' PayPal: DoDirectPayment for a sale, DoRefund of the original transaction for a credit memo.
    ''' The reply is logged as the other providers' are.
    ''' </summary>
    Private Sub chargePayPal()
        Dim pp As New PayPalAPI(CStr(Settings("PayPalUserName")), CStr(Settings("PayPalPassword")), CStr(Settings("PayPalSignature")), CStr(Settings("PayPalServer")))
        Dim resp As com.paypal.soap.api.AbstractResponseType
        Dim transid As String
        Dim avs As String = String.Empty
        Dim cvv As String = String.Empty
        If isRefund() Then
            Dim r As com.paypal.soap.api.RefundTransactionResponseType = pp.DoRefund(TransIDBox.Text.Trim, CSng(amount()))
            resp = r
            transid = r.RefundTransactionID
        Else
            Dim exp As String = expDate()
            ' The expiry "0327" gives month 3 and year 2000 + 27 = 2027. The country is fixed as
            ' US and the optional trailing fields are left empty.
            Dim r As com.paypal.soap.api.DoDirectPaymentResponseType = pp.DoDirectPayment(InvoiceNumBox.Text.Trim, amount(), _
                LastNameBox.Text.Trim, FirstNameBox.Text.Trim, AddressBox.Text.Trim, String.Empty, CityBox.Text.Trim, StateBox.Text.Trim, ZipBox.Text.Trim, "US", _
                cardType(CardNumBox.Text.Trim), CardNumBox.Text.Trim, CardCodeBox.Text.Trim, CInt(Val(Mid(exp, 1, 2))), 2000 + CInt(Val(Mid(exp, 3, 2))), _
                com.paypal.soap.api.PaymentActionCodeType.Sale, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
            resp = r
            transid = r.TransactionID
            avs = r.AVSCode
            cvv = r.CVV2Code
        End If
        ' Only Success counts as an approval; every other Ack value is treated as a decline.
        Dim approved As Boolean = (resp.Ack = com.paypal.soap.api.AckCodeType.Success)
        Dim v As New NameValueCollection
        v("Provider") = "PayPal"
        v("Type") = If(isRefund(), "Refund", "Sale")
        v("Result") = If(approved, "Approved", "Declined")
        v("AuthCode") = String.Empty
        v("TransID") = transid
        v("AVS") = avs
        v("CVV") = cvv
        v("Amount") = amount()
        v("InvoiceNum") = InvoiceNumBox.Text.Trim
        v("Customer") = customerName()
        ' Both outcomes go to the same day's log as the other providers', with an empty AuthCode
        ' because no auth code is read from the reply.
        common.appendLogEntry(DateTime.Now.ToString("yyyyMMdd") & "transactionlog.xml", "Transactions", "Transaction", v)
        If approved Then
            txApproved(String.Empty, transid)
        ElseIf resp.Errors IsNot Nothing AndAlso resp.Errors.Length > 0 Then
            txFailed("Transaction declined. " & resp.Errors(0).LongMessage & avsCvvText(avs, cvv))
        Else
            txFailed("Transaction declined. " & resp.Ack.ToString & avsCvvText(avs, cvv))
        End If
    End Sub

    ''' <summary>The card type PayPal asks for, from the card number's first digit.</summary>
    Private Function cardType(ByVal number As String) As String
        ' Only the first digit decides; an empty number or any other first digit gives "".
        Select Case Mid(number, 1, 1)
            Case "4" : Return "Visa"
            Case "5" : Return "MasterCard"
            Case "6" : Return "Discover"
            Case "3" : Return "Amex"
            Case Else : Return String.Empty
        End Select
    End Function

    Private Function customerName() As String
        ' The outer Trim removes the space when one half is empty, so "" and "Lee" give "Lee".
        Return (FirstNameBox.Text.Trim & " " & LastNameBox.Text.Trim).Trim
    End Function

    Private Function avsCvvText(ByVal avs As String, ByVal cvv As String) As String
        Dim s As String = String.Empty
        ' Each code is added on its own line with its explanation, and only when it is non-empty;
        ' "" comes back when the provider gave neither.
        If avs <> String.Empty Then s &= vbCrLf & "AVSCode: " & avs & " " & common.getAVSExplain(avs)
        If cvv <> String.Empty Then s &= vbCrLf & "CVV2Code: " & cvv & " " & common.getCVVExplain(cvv)
        Return s
    End Function

    ''' <summary>
    ''' An approved charge: the day's sales log, the QuickBooks transaction (an invoice gets its
    ''' payment, the other types their custom fields), the recurring subscription, then the callers.
    ''' </summary>
    Private Sub txApproved(ByVal authcode As String, ByVal transid As String)
        ' Refunds are not written to the sales log.
        If Not isRefund() Then
            Dim sale As New NameValueCollection
            sale("Customer") = customerName()
            sale("InvoiceNum") = InvoiceNumBox.Text.Trim
            sale("Amount") = amount()
            sale("Provider") = CStr(Settings("PaymentProvider"))
            sale("TransID") = transid
            common.appendLogEntry(DateTime.Now.ToString("yyyyMMdd") & "saleslog.xml", "Sales", "Sale", sale)
        End If
        ResultLabel.Text = "Approved. AuthCode: " & authcode & " TransID: " & transid
        ' Both buttons are disabled so the same card cannot be charged or stored a second time
        ' from this form.
        ChargeButton.Enabled = False
        StoreButton.Enabled = False
        ' A virtual terminal charge has no QuickBooks transaction to update.
        If txDoc IsNot Nothing AndAlso eventOP <> "MANUAL" Then
            ' The card is charged whatever QuickBooks answers; a failed update is told, not a failed charge.
            Try
                ' An invoice gets a payment for the charged amount; the other types get the
                ' authorization written into their fields.
                If txtype = "Invoice" Then
                    myparent.qbAccess.createReceivePaymentForInvoice(txDoc, amount(), authcode, transid, txtype, eventOP)
                Else
                    myparent.qbAccess.updateTransactionField(txDoc, authcode, transid, txtype, eventOP)
                End If
            Catch ex As Exception
                ResultLabel.Text &= vbCrLf & "QuickBooks was not updated: " & ex.Message
                RaiseEvent ccfMessage("QuickBooks not updated " & txtype & " " & InvoiceNumBox.Text & ": " & ex.Message)
            End Try
        End If
        ' Runs after the QuickBooks update, so a failed subscription undoes neither the charge nor
        ' the update.
        If recurring Then createSubscription()
        RaiseEvent ccfMessage("Transaction approved " & txtype & " " & InvoiceNumBox.Text & " AuthCode: " & authcode & " TransID: " & transid)
        ' Raised last, after every result has been shown.
        RaiseEvent aNetTxComplete(qbTxId)
    End Sub

    Private Sub txFailed(ByVal message As String)
        ' The buttons stay enabled, so the charge can be tried again.
        ResultLabel.Text = message
        RaiseEvent ccfMessage("Transaction failed " & txtype & " " & InvoiceNumBox.Text & ": " & message)
        RaiseEvent aNetTxFailed(qbTxId)
    End Sub

    ''' <summary>
    ''' The Authorize.Net ARB subscription of a recurring-billing invoice: the first payment is the
    ''' charge just made, so the subscription starts one interval later.
    ''' </summary>
    Private Sub createSubscription()
        ' Subscriptions are made only through Authorize.Net; for any other provider the approved
        ' charge stands and the user is told.
        If CStr(Settings("PaymentProvider")) <> "Authorize.Net" Then
            ResultLabel.Text &= vbCrLf & "Recurring billing needs Authorize.Net; no subscription was made."
            Exit Sub
        End If
        Dim rbAmount As String = CDec(RBAmountBox.Text.Trim).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)
        ' Val and then CInt, so "2" gives "2"; checkFields has already required at least 1.
        Dim interval As String = CInt(Val(RBIntervalBox.Text)).ToString
        Dim occurrences As String = CInt(Val(RBOccurrencesBox.Text)).ToString
        ' Escape replaces XML special characters, so a name or number holding "&" or "<" cannot
        ' break the request.
        Dim el = Function(name As String, value As String) "<" & name & ">" & System.Security.SecurityElement.Escape(value) & "</" & name & ">"
        Dim x As New StringBuilder
        x.Append("<?xml version=""1.0"" encoding=""utf-8""?>")
        x.Append("<ARBCreateSubscriptionRequest xmlns=""AnetApi/xml/v1/schema/AnetApiSchema.xsd"">")
        x.Append("<merchantAuthentication>" & el("name", CStr(Settings("AuthNetLogin"))) & el("transactionKey", CStr(Settings("AuthNetTransKey"))) & "</merchantAuthentication>")
        x.Append("<subscription>" & el("name", "Invoice " & InvoiceNumBox.Text.Trim))
        x.Append("<paymentSchedule><interval>" & el("length", interval) & el("unit", "months") & "</interval>")
        ' Starts one interval after today, so with an interval of 2 the first subscription payment
        ' falls two months after the charge just made.
        x.Append(el("startDate", DateTime.Today.AddMonths(CInt(interval)).ToString("yyyy-MM-dd")) & el("totalOccurrences", occurrences) & "</paymentSchedule>")
        x.Append(el("amount", rbAmount))
        ' The MMYY "0327" becomes "2027-03".
        x.Append("<payment><creditCard>" & el("cardNumber", CardNumBox.Text.Trim) & el("expirationDate", "20" & Mid(expDate(), 3, 2) & "-" & Mid(expDate(), 1, 2)) & "</creditCard></payment>")
        x.Append("<billTo>" & el("firstName", FirstNameBox.Text.Trim) & el("lastName", LastNameBox.Text.Trim) & "</billTo>")
        x.Append("</subscription></ARBCreateSubscriptionRequest>")
        Try
            Dim doc As New XmlDocument
            ' Sent as text/xml to the server named in its own setting; a transport failure or a
            ' reply that is not XML lands in the Catch.
            doc.LoadXml(post(CStr(Settings("AuthNetARBServer")), x.ToString, "text/xml"))
            ' local-name() matches elements whatever their namespace, so the reply's default
            ' namespace needs no namespace manager.
            Dim node = Function(name As String) childText(doc, "//*[local-name()='" & name & "']")
            ' Any result other than "Ok" is reported with the reply's text element.
            If node("resultCode") = "Ok" Then
                myparent.qbAccess.updateARBField(txDoc, rbAmount, interval, occurrences, node("subscriptionId"), txtype, eventOP)
                ResultLabel.Text &= vbCrLf & "Recurring billing subscription ID: " & node("subscriptionId")
                RaiseEvent ccfMessage("Subscription created " & node("subscriptionId") & " " & InvoiceNumBox.Text)
            Else
                ResultLabel.Text &= vbCrLf & "Recurring billing not created: " & node("text")
                RaiseEvent ccfMessage("Subscription failed " & InvoiceNumBox.Text & ": " & node("text"))
            End If
        Catch ex As Exception
            ResultLabel.Text &= vbCrLf & "Recurring billing not created: " & ex.Message
            RaiseEvent ccfMessage("Subscription failed " & InvoiceNumBox.Text & ": " & ex.Message)
        End Try
    End Sub

    ' ---- storing ----

    ''' <summary>
    ''' Stores the request instead of sending it, in the form ProcessBatchPayments reads: a
    ''' NameValueCollection serialized with SoapFormatter through Rijndael (common.bkey, common.biv).
    ''' </summary>
    Private Sub StoreButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StoreButton.Click
        ' The same checks as for charging, so a stored request is complete.
        If Not checkFields() Then Exit Sub
        Dim prefix As String
        Dim f As NameValueCollection
        Select Case CStr(Settings("PaymentProvider"))
            Case "Authorize.Net"
                prefix = "ANETSTORE"
                f = anetFields()
            Case "HPS"
                prefix = "HPSSTORE"
                f = hpsFields()
            Case Else
                ' PayPal and any other provider store nothing; Load already leaves the button
                ' disabled for them.
                Exit Sub
        End Select
        ' Keys beginning with "__" store the QuickBooks document, its type and eventOP alongside
        ' the provider fields.
        If txDoc IsNot Nothing Then f("__objxml") = txDoc.OuterXml
        f("__txtype") = txtype
        f("__eventop") = eventOP
        ' The prefix followed by the time down to milliseconds, which keeps names distinct and
        ' sorted by time.
        Dim fileName As String = prefix & DateTime.Now.ToString("yyyyMMddHHmmssfff")
        Dim rijndael As New RijndaelManaged
        ' Using disposes the CryptoStream before the file stream, so the final padded block is
        ' written before the file closes.
        Using fileStrm As New FileStream(common.getAppDirectory() & fileName, FileMode.Create), _
              cryptStrm As New CryptoStream(fileStrm, rijndael.CreateEncryptor(common.bkey, common.biv), CryptoStreamMode.Write)
            Dim formatter As New SoapFormatter
            formatter.Serialize(cryptStrm, f)
        End Using
        ResultLabel.Text = "Stored as " & fileName & " for Process Payment."
        ChargeButton.Enabled = False
        StoreButton.Enabled = False
        RaiseEvent ccfMessage("Transaction stored " & fileName & " " & txtype & " " & InvoiceNumBox.Text)
        ' Called only once the file is closed.
        myparent.checkBatchPayments()
    End Sub

    ' ---- gateway ----

    ''' <summary>Posts data to a gateway and returns its reply.</summary>
    Private Function post(ByVal url As String, ByVal data As String, ByVal contentType As String) As String
        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = contentType
        request.UserAgent = "QBAM"
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(data)
        ' ContentLength counts UTF-8 bytes, not characters, so it matches what is written.
        request.ContentLength = bytes.Length
        Using dataStream As Stream = request.GetRequestStream()
            dataStream.Write(bytes, 0, bytes.Length)
        End Using
        ' GetResponse throws a WebException for an error status, so callers see a failed request
        ' as an exception.
        Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse), _
              reader As New StreamReader(response.GetResponseStream, Encoding.GetEncoding(1252))
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Function formData(ByVal f As NameValueCollection) As String
        Dim pairs As New List(Of String)
        ' Only the values are URL-encoded; the keys go out as written, in the order the collection
        ' holds them.
        For Each k As String In f
            pairs.Add(k & "=" & HttpUtility.UrlEncode(f(k)))
        Next
        Return String.Join("&", pairs)
    End Function

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
End Class
