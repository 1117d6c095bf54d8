' Stand-in for the Authorize.Net (AIM form posts, ARB recurring billing XML) and HPS card gateways:
' an HTTP server on 127.0.0.1 at the port given on its command line (any path), that decides each
' request from its fields. A card goes through when its number passes the Luhn check, its expiry
' month has not passed and the amount is above zero; refunds accept only sales it approved itself.
Public Module Gateway
    Private ReadOnly rnd As New Random()
    Private lastId As Long = CLng((Date.UtcNow - New Date(2000, 1, 1)).TotalSeconds) * 10
    Private lastSubscription As Long = rnd.Next(1000000, 5000000)
    ' What each approved sale (key "AIM:id" or "HPS:id") still has to refund.
    Private ReadOnly refundable As New Dictionary(Of String, Decimal)

    Public Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & Integer.Parse(args(0)) & "/")
        listener.Start()
        Console.WriteLine("Gateway stand-in listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Console.WriteLine("Request failed: " & ex.Message)
            Finally
                ctx.Response.Close()
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal ctx As HttpListenerContext)
        Dim body As String
        Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            body = r.ReadToEnd()
        End Using
        Dim reply As String
        Dim contentType As String = "text/xml"
        If body.TrimStart().StartsWith("<") Then
            reply = Arb(body)
        Else
            Dim f As NameValueCollection = HttpUtility.ParseQueryString(body)
            If f("x_login") IsNot Nothing Then
                reply = Aim(f)
                contentType = "text/plain"
            ElseIf f("UserName") IsNot Nothing Then
                reply = Hps(f)
            Else
                ctx.Response.StatusCode = 400
                reply = "Send an ARB XML document, or a form with x_login (Authorize.Net) or UserName (HPS)."
                contentType = "text/plain"
            End If
        End If
        Console.WriteLine(Date.Now.ToString("HH:mm:ss") & " " & reply)
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(reply)
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    ' ---- rules shared by every gateway ----

    ' Card number and expiry (MMYY) read from a magnetic track 1 (%B number ^ name ^ YYMM...) or 2 (;number=YYMM...).
    Private Sub ReadTrack(ByVal track As String, ByRef number As String, ByRef expiry As String)
        If String.IsNullOrEmpty(track) Then Exit Sub
        Dim t As String = track.Trim("%"c, ";"c, "?"c)
        Dim parts() As String
        Dim d As String
        If t.StartsWith("B") AndAlso t.Split("^"c).Length >= 3 Then
            parts = t.Substring(1).Split("^"c)
            d = parts(2)
        ElseIf t.Contains("=") Then
            parts = t.Split("="c)
            d = parts(1)
        Else
            Exit Sub
        End If
        number = parts(0)
        If d.Length >= 4 Then expiry = d.Substring(2, 2) & d.Substring(0, 2)
    End Sub

    ' Why a sale cannot go through: "" when it can, else "login" or what SaleFault says.
    Private Function SaleFault(ByVal login As String, ByVal key As String, ByVal number As String, ByVal expiry As String, ByVal amount As String) As String
        ' Any non-empty login and key pass this check, both here and in RefundFault. Authorize.Net
        ' and HPS instead reject credentials that do not belong to an account.
        If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(key) Then Return "login"
        Dim month, year As Integer
        ReadExpiry(expiry, month, year)
        Return CardFault(number, month, year, amount)
    End Function

    ' Why a refund cannot go through: "" when it can, else "login", "unknown", "amount" or "over".
    Private Function RefundFault(ByVal login As String, ByVal key As String, ByVal original As String, ByVal amount As String) As String
        If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(key) Then Return "login"
        ' A refund is found only by its transaction ID, among the sales this process has approved
        ' since it started. For an Authorize.Net CREDIT, the card number the real gateway also
        ' asks for is not compared.
        If original Is Nothing OrElse Not refundable.ContainsKey(original) Then Return "unknown"
        If Money(amount) <= 0 Then Return "amount"
        If Money(amount) > refundable(original) Then Return "over"
        Return ""
    End Function

    Private Function NewTransactionId() As String
        lastId += 1
        Return lastId.ToString()
    End Function

    Private Function NewAuthCode() As String
        Const chars As String = "ABCDEFGHJKLMNPQRSTUVWXYZ0123456789"
        Dim sb As New StringBuilder
        For i As Integer = 1 To 6
            sb.Append(chars(rnd.Next(chars.Length)))
        Next
        Return sb.ToString()
    End Function

    ' Approves: a new transaction ID, refundable up to amount when it is a sale.
    Private Function Approve(ByVal gateway As String, ByVal sale As Boolean, ByVal original As String, ByVal amount As Decimal) As String
        Dim id As String = NewTransactionId()
        If sale Then
            refundable(gateway & ":" & id) = amount
        Else
            refundable(original) -= amount
        End If
        Return id
    End Function

    ' ---- Authorize.Net AIM ----

    Private ReadOnly aimReasons As New Dictionary(Of String, String()) From {
        {"", {"1", "1", "This transaction has been approved."}},
        {"login", {"3", "13", "The merchant login ID or password is invalid or the account is inactive."}},
        {"number", {"3", "6", "The credit card number is invalid."}},
        {"date", {"3", "7", "The credit card expiration date is invalid."}},
        {"expired", {"3", "8", "The credit card has expired."}},
        {"amount", {"3", "5", "A valid amount is required."}},
        {"unknown", {"3", "54", "The referenced transaction does not meet the criteria for issuing a credit."}},
        {"over", {"3", "55", "The sum of credits against the referenced transaction would exceed the original debit amount."}},
        {"type", {"3", "3", "This gateway accepts only the transaction types AUTH_CAPTURE and CREDIT."}}}

    Private Function Aim(ByVal f As NameValueCollection) As String
        Dim number As String = f("x_card_num")
        Dim expiry As String = f("x_exp_date")
        If String.IsNullOrEmpty(number) Then ReadTrack(If(f("x_track1"), f("x_track2")), number, expiry)
        Dim type As String = If(String.IsNullOrEmpty(f("x_type")), "AUTH_CAPTURE", f("x_type").ToUpper())
        Dim fault As String
        If type = "AUTH_CAPTURE" Then
            fault = SaleFault(f("x_login"), f("x_tran_key"), number, expiry, f("x_amount"))
        ElseIf type = "CREDIT" Then
            fault = RefundFault(f("x_login"), f("x_tran_key"), "AIM:" & f("x_trans_id"), f("x_amount"))
        Else
            fault = "type"
        End If
        Dim r() As String = aimReasons(fault)
        Dim auth As String = String.Empty, transId As String = "0", avs As String = "P", cvv As String = String.Empty
        If fault = String.Empty Then
            transId = Approve("AIM", type = "AUTH_CAPTURE", "AIM:" & f("x_trans_id"), Money(f("x_amount")))
            auth = NewAuthCode()
            avs = AvsResult(f("x_address"), f("x_zip"))
            cvv = CardCodeResult(f("x_card_code"))
        End If
        Dim amount As String = If(Money(f("x_amount")) > 0, Money(f("x_amount")).ToString("0.00", CultureInfo.InvariantCulture), f("x_amount"))
        Dim masked As String = If(number IsNot Nothing AndAlso number.Length > 4, "XXXX" & number.Substring(number.Length - 4), String.Empty)
        Dim md5 As String = String.Empty
        Using h As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            ' The hash covers only the login, transaction ID and amount. Authorize.Net puts the
            ' merchant's MD5 hash value in front of these, so this hash differs from the one the
            ' real gateway sends for the same values.
            For Each b As Byte In h.ComputeHash(Encoding.ASCII.GetBytes(f("x_login") & transId & amount))
                md5 &= b.ToString("X2")
            Next
        End Using
        Dim vals As New List(Of String)
        If f("x_cpversion") IsNot Nothing Then
            vals.AddRange({If(f("x_cpversion") = String.Empty, "1.0", f("x_cpversion")), r(0), r(1), r(2), auth, avs, cvv, transId,
                           f("x_invoice_num"), amount, md5, masked})
        Else
            vals.AddRange({r(0), "1", r(1), r(2), auth, avs, transId, f("x_invoice_num"), f("x_description"), amount, "CC",
                           type.ToLower(), f("x_cust_id"), f("x_first_name"), f("x_last_name")})
            For Each k As String In {"company", "address", "city", "state", "zip", "country", "phone", "fax", "email",
                                     "ship_to_first_name", "ship_to_last_name", "ship_to_company", "ship_to_address", "ship_to_city",
                                     "ship_to_state", "ship_to_zip", "ship_to_country", "tax", "duty", "freight", "tax_exempt", "po_num"}
                vals.Add(f("x_" & k))
            Next
            vals.AddRange({md5, cvv})
        End If
        Dim delim As String = If(String.IsNullOrEmpty(f("x_delim_char")), ",", f("x_delim_char"))
        Dim encap As String = If(f("x_encap_char"), String.Empty)
        Dim sb As New StringBuilder
        For i As Integer = 0 To vals.Count - 1
            Dim v As String = If(vals(i), String.Empty).Replace(delim, " ")
            If encap <> String.Empty Then v = v.Replace(encap, "")
            If i > 0 Then sb.Append(delim)
            sb.Append(encap & v & encap)
        Next
        Return sb.ToString()
    End Function

    ' ---- Authorize.Net ARB ----

    Private Function Arb(ByVal body As String) As String
        Dim doc As New XmlDocument
        Try
            doc.LoadXml(body)
        Catch ex As XmlException
            Return ArbReply("ErrorResponse", String.Empty, Nothing, "E00003", "An error occurred while parsing the XML request.", Nothing)
        End Try
        Dim root As XmlElement = doc.DocumentElement
        Dim ns As String = root.NamespaceURI
        Dim refId As String = Node(root, "refId")
        ' Only a create request is served here. ARBUpdateSubscriptionRequest and
        ' ARBCancelSubscriptionRequest, which Authorize.Net supports, get E00004.
        If root.LocalName <> "ARBCreateSubscriptionRequest" Then
            Return ArbReply("ErrorResponse", ns, refId, "E00004", "The name of the requested API method is invalid.", Nothing)
        End If
        ' Only the credentials, card and amount are checked. The payment schedule, which
        ' Authorize.Net requires in a create request, is ignored.
        Dim fault As String = SaleFault(Node(root, "merchantAuthentication/name"), Node(root, "merchantAuthentication/transactionKey"),
                                        Node(root, "subscription/payment/creditCard/cardNumber"),
                                        Node(root, "subscription/payment/creditCard/expirationDate"), Node(root, "subscription/amount"))
        Dim reply As String = "ARBCreateSubscriptionResponse"
        Select Case fault
            Case "login" : Return ArbReply(reply, ns, refId, "E00007", "User authentication failed due to invalid authentication values.", Nothing)
            Case "number" : Return ArbReply(reply, ns, refId, "E00013", "The credit card number is invalid.", Nothing)
            Case "date" : Return ArbReply(reply, ns, refId, "E00013", "The credit card expiration date is invalid.", Nothing)
            Case "expired" : Return ArbReply(reply, ns, refId, "E00013", "The credit card has expired.", Nothing)
            Case "amount" : Return ArbReply(reply, ns, refId, "E00013", "A valid amount is required.", Nothing)
        End Select
        lastSubscription += 1
        Return ArbReply(reply, ns, refId, "I00001", "Successful.", lastSubscription.ToString())
    End Function

    ' The text of the element at a path of local names under root, or Nothing.
    Private Function Node(ByVal root As XmlElement, ByVal path As String) As String
        Dim steps As New List(Of String)
        For Each s As String In path.Split("/"c)
            steps.Add("*[local-name()='" & s & "']")
        Next
        Dim n As XmlNode = root.SelectSingleNode(String.Join("/", steps))
        Return If(n Is Nothing, Nothing, n.InnerText)
    End Function

    Private Function ArbReply(ByVal name As String, ByVal ns As String, ByVal refId As String, ByVal code As String, ByVal text As String, ByVal subscriptionId As String) As String
        Dim doc As New XmlDocument
        doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        Dim root As XmlElement = doc.AppendChild(doc.CreateElement(name, ns))
        Dim add = Function(parent As XmlElement, n As String, v As String) As XmlElement
                      Dim e As XmlElement = parent.AppendChild(doc.CreateElement(n, ns))
                      If v IsNot Nothing Then e.InnerText = v
                      Return e
                  End Function
        If refId IsNot Nothing Then add(root, "refId", refId)
        Dim messages As XmlElement = add(root, "messages", Nothing)
        add(messages, "resultCode", If(subscriptionId Is Nothing, "Error", "Ok"))
        Dim message As XmlElement = add(messages, "message", Nothing)
        add(message, "code", code)
        add(message, "text", text)
        If subscriptionId IsNot Nothing Then add(root, "subscriptionId", subscriptionId)
        Return doc.OuterXml
    End Function

    ' ---- HPS ----

    Private ReadOnly hpsResults As New Dictionary(Of String, String()) From {
        {"", {"0", "Approved", "Approved"}},
        {"login", {"1", "User authentication failed", "The user name or password is missing or wrong."}},
        {"number", {"23", "Invalid account number", "The card number failed the check digit test."}},
        {"date", {"24", "Invalid expiration date", "The expiration date must be MMYY."}},
        {"expired", {"24", "Invalid expiration date", "The card has expired."}},
        {"amount", {"4", "Invalid amount", "The amount must be above zero."}},
        {"over", {"4", "Invalid amount", "The amount is more than the original transaction has left to return."}},
        {"unknown", {"19", "Original transaction ID not found", "No approved sale has this PNRef."}},
        {"type", {"3", "Invalid transaction type", "TransType must be Sale or Return."}}}

    Private Function Hps(ByVal f As NameValueCollection) As String
        Dim number As String = f("CardNum")
        Dim expiry As String = f("ExpDate")
        If String.IsNullOrEmpty(number) Then ReadTrack(f("MagData"), number, expiry)
        Dim type As String = If(f("TransType"), String.Empty).ToLower()
        Dim fault As String
        If type = "sale" Then
            fault = SaleFault(f("UserName"), f("Password"), number, expiry, f("Amount"))
        ElseIf type = "return" Then
            fault = RefundFault(f("UserName"), f("Password"), "HPS:" & f("PNRef"), f("Amount"))
        Else
            fault = "type"
        End If
        Dim r() As String = hpsResults(fault)
        Dim doc As New XmlDocument
        Dim root As XmlElement = doc.AppendChild(doc.CreateElement("Response"))
        Dim values As New List(Of String) From {r(0), r(1), r(2), String.Empty, String.Empty, String.Empty, String.Empty}
        If fault = String.Empty Then
            values(3) = NewAuthCode()
            values(4) = Approve("HPS", type = "sale", "HPS:" & f("PNRef"), Money(f("Amount")))
            values(5) = AvsResult(f("Street"), f("Zip"))
            values(6) = CardCodeResult(f("CVNum"))
        End If
        Dim names() As String = {"Result", "RespMSG", "Message", "AuthCode", "PNRef", "GetAVSResult", "GetCVResult"}
        For i As Integer = 0 To names.Length - 1
            root.AppendChild(doc.CreateElement(names(i))).InnerText = values(i)
        Next
        Return doc.OuterXml
    End Function
End Module
