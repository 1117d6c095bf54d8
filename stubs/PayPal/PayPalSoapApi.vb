' Stand-in for PayPal's SOAP API (namespace com.paypal.soap.api): the types and members that PayPalAPI
' and the card form use. The two bindings answer in process by the rules of the gateway stand-in
' (stubs/Gateway/CardRules.vb: Luhn check, expiry not passed, amount above zero), after checking that
' the credentials carry a user name, password and signature. DoCapture, DoVoid and RefundTransaction
' accept only IDs issued here, kept in PayPalStandIn.txt beside the program so that they outlive a restart.
Namespace com.paypal.soap.api
    Public Enum CurrencyCodeType
        USD
    End Enum
    Public Enum CompleteCodeType
        Complete
        NotComplete
    End Enum
    Public Enum CreditCardTypeType
        Visa
        MasterCard
        Discover
        Amex
    End Enum
    Public Enum PayPalUserStatusCodeType
        verified
        unverified
    End Enum
    Public Enum CountryCodeType
        US
    End Enum
    Public Enum PaymentActionCodeType
        Authorization
        Sale
    End Enum
    Public Enum RefundType
        Other
        Full
        [Partial]
    End Enum
    Public Enum AckCodeType
        Success
        Failure
    End Enum

    Public Class BasicAmountType
        Public Value As String
        Public currencyID As CurrencyCodeType
    End Class
    Public Class UserIdPasswordType
        Public Username As String
        Public Password As String
        Public Signature As String
    End Class
    Public Class CustomSecurityHeaderType
        Public Credentials As UserIdPasswordType
    End Class
    Public Class PersonNameType
        Public FirstName As String
        Public LastName As String
    End Class
    Public Class AddressType
        Public Name As String
        Public Street1 As String
        Public Street2 As String
        Public CityName As String
        Public StateOrProvince As String
        Public PostalCode As String
        Public Country As CountryCodeType
        Public CountrySpecified As Boolean
    End Class
    Public Class PayerInfoType
        Public Payer As String
        Public PayerID As String
        Public PayerStatus As PayPalUserStatusCodeType
        Public PayerCountry As CountryCodeType
        Public Address As AddressType
        Public PayerName As PersonNameType
    End Class
    Public Class CreditCardDetailsType
        Public CreditCardNumber As String
        Public CreditCardType As CreditCardTypeType
        Public CVV2 As String
        Public ExpMonth As Integer
        Public ExpYear As Integer
        Public CardOwner As PayerInfoType
    End Class
    Public Class PaymentDetailsType
        Public OrderTotal As BasicAmountType
        Public ShipToAddress As AddressType
        Public ButtonSource As String
        Public Custom As String
    End Class
    Public Class DoDirectPaymentRequestDetailsType
        Public IPAddress As String
        Public MerchantSessionId As String
        Public PaymentAction As PaymentActionCodeType
        Public CreditCard As CreditCardDetailsType
        Public PaymentDetails As PaymentDetailsType
    End Class
    Public Class AbstractRequestType
        Public Version As String
    End Class
    Public Class DoDirectPaymentRequestType
        Inherits AbstractRequestType
        Public DoDirectPaymentRequestDetails As DoDirectPaymentRequestDetailsType
    End Class
    Public Class DoDirectPaymentReq
        Public DoDirectPaymentRequest As DoDirectPaymentRequestType
    End Class
    Public Class DoCaptureRequestType
        Inherits AbstractRequestType
        Public AuthorizationID As String
        Public Amount As BasicAmountType
        Public CompleteType As CompleteCodeType
    End Class
    Public Class DoCaptureReq
        Public DoCaptureRequest As DoCaptureRequestType
    End Class
    Public Class DoVoidRequestType
        Inherits AbstractRequestType
        Public AuthorizationID As String
    End Class
    Public Class DoVoidReq
        Public DoVoidRequest As DoVoidRequestType
    End Class
    Public Class RefundTransactionRequestType
        Inherits AbstractRequestType
        Public TransactionID As String
        Public RefundType As RefundType
        Public RefundTypeSpecified As Boolean
        Public Amount As BasicAmountType
    End Class
    Public Class RefundTransactionReq
        Public RefundTransactionRequest As RefundTransactionRequestType
    End Class
    Public Class ErrorType
        Public ShortMessage As String
        Public LongMessage As String
        Public ErrorCode As String
    End Class
    Public Class AbstractResponseType
        Public Ack As AckCodeType
        Public Errors As ErrorType()
    End Class
    Public Class DoDirectPaymentResponseType
        Inherits AbstractResponseType
        Public Amount As BasicAmountType
        Public AVSCode As String
        Public CVV2Code As String
        Public TransactionID As String
    End Class
    Public Class PaymentInfoType
        Public TransactionID As String
    End Class
    Public Class DoCaptureResponseDetailsType
        Public AuthorizationID As String
        Public PaymentInfo As PaymentInfoType
    End Class
    Public Class DoCaptureResponseType
        Inherits AbstractResponseType
        Public DoCaptureResponseDetails As DoCaptureResponseDetailsType
    End Class
    Public Class DoVoidResponseType
        Inherits AbstractResponseType
        Public AuthorizationID As String
    End Class
    Public Class RefundTransactionResponseType
        Inherits AbstractResponseType
        Public RefundTransactionID As String
        Public GrossRefundAmount As BasicAmountType
    End Class

    Public Class PayPalAPIAASoapBinding
        ''' <summary>
        ''' Url is never read in this stub, so no call leaves the process, whereas the real binding
        ''' posts each SOAP call to this endpoint.
        ''' </summary>
        Public Url As String
        ''' <summary>
        ''' Credentials pass here whenever user name, password and signature are all non-empty,
        ''' whereas PayPal checks them against the API account they belong to.
        ''' </summary>
        Public RequesterCredentials As CustomSecurityHeaderType

        Public Function DoDirectPayment(ByVal req As DoDirectPaymentReq) As DoDirectPaymentResponseType
            Dim d As DoDirectPaymentRequestDetailsType = req.DoDirectPaymentRequest.DoDirectPaymentRequestDetails
            If Not Ledger.Authenticated(RequesterCredentials) Then Return Ledger.Failed(Of DoDirectPaymentResponseType)("login")
            Dim card As CreditCardDetailsType = d.CreditCard
            Dim fault As String = CardFault(card.CreditCardNumber, card.ExpMonth, card.ExpYear, d.PaymentDetails.OrderTotal.Value)
            If fault <> String.Empty Then Return Ledger.Failed(Of DoDirectPaymentResponseType)(fault)
            Dim amount As Decimal = Money(d.PaymentDetails.OrderTotal.Value)
            Dim r As New DoDirectPaymentResponseType
            r.Ack = AckCodeType.Success
            r.TransactionID = Ledger.Issue(If(d.PaymentAction = PaymentActionCodeType.Sale, "Sale", "Authorization"), amount)
            r.Amount = Ledger.Amount(amount)
            Dim address As AddressType = If(card.CardOwner Is Nothing, Nothing, card.CardOwner.Address)
            r.AVSCode = If(address Is Nothing, "B", AvsResult(address.Street1, address.PostalCode))
            r.CVV2Code = CardCodeResult(card.CVV2)
            Return r
        End Function

        Public Function DoCapture(ByVal req As DoCaptureReq) As DoCaptureResponseType
            Dim c As DoCaptureRequestType = req.DoCaptureRequest
            If Not Ledger.Authenticated(RequesterCredentials) Then Return Ledger.Failed(Of DoCaptureResponseType)("login")
            Dim amount As Decimal = Money(c.Amount.Value)
            Dim fault As String = Ledger.Take(c.AuthorizationID, amount, c.CompleteType = CompleteCodeType.Complete, "Authorization")
            If fault <> String.Empty Then Return Ledger.Failed(Of DoCaptureResponseType)(fault)
            Dim r As New DoCaptureResponseType
            r.Ack = AckCodeType.Success
            r.DoCaptureResponseDetails = New DoCaptureResponseDetailsType
            r.DoCaptureResponseDetails.AuthorizationID = c.AuthorizationID
            r.DoCaptureResponseDetails.PaymentInfo = New PaymentInfoType
            r.DoCaptureResponseDetails.PaymentInfo.TransactionID = Ledger.Issue("Capture", amount)
            Return r
        End Function

        Public Function DoVoid(ByVal req As DoVoidReq) As DoVoidResponseType
            If Not Ledger.Authenticated(RequesterCredentials) Then Return Ledger.Failed(Of DoVoidResponseType)("login")
            Dim fault As String = Ledger.Take(req.DoVoidRequest.AuthorizationID, Nothing, True, "Authorization")
            If fault <> String.Empty Then Return Ledger.Failed(Of DoVoidResponseType)(fault)
            Dim r As New DoVoidResponseType
            r.Ack = AckCodeType.Success
            r.AuthorizationID = req.DoVoidRequest.AuthorizationID
            Return r
        End Function
    End Class

    Public Class PayPalAPISoapBinding
        Public Url As String
        ''' <summary>
        ''' Url is ignored and the credentials are only checked for being non-empty here too, unlike
        ''' the real binding, which sends the call to Url and has PayPal verify the credentials.
        ''' </summary>
        Public RequesterCredentials As CustomSecurityHeaderType

        ' Refunds the amount of a partial refund, else what is left, of a sale or capture issued here.
        Public Function RefundTransaction(ByVal req As RefundTransactionReq) As RefundTransactionResponseType
            If Not Ledger.Authenticated(RequesterCredentials) Then Return Ledger.Failed(Of RefundTransactionResponseType)("login")
            Dim rq As RefundTransactionRequestType = req.RefundTransactionRequest
            Dim id As String = rq.TransactionID
            Dim part As Boolean = rq.RefundTypeSpecified And rq.RefundType = RefundType.Partial
            Dim refunded As Decimal = If(part, Money(rq.Amount.Value), Ledger.Left(id, "Sale", "Capture"))
            Dim fault As String = Ledger.Take(id, refunded, Not part, "Sale", "Capture")
            If fault <> String.Empty Then Return Ledger.Failed(Of RefundTransactionResponseType)(fault)
            Dim r As New RefundTransactionResponseType
            r.Ack = AckCodeType.Success
            r.RefundTransactionID = Ledger.Issue("Refund", refunded)
            r.GrossRefundAmount = Ledger.Amount(refunded)
            Return r
        End Function
    End Class

    ' The IDs this stand-in issued, one a line in PayPalStandIn.txt: ID, kind (Sale, Authorization, Capture,
    ' Refund), amount, and what is left to capture or refund.
    Friend Module Ledger
        Private ReadOnly gate As New Object
        Private ReadOnly rnd As New Random()
        Private ReadOnly errors As New Dictionary(Of String, String()) From {
            {"login", {"10002", "Security error", "Security header is not valid: the API user name, password and signature are required."}},
            {"number", {"10527", "Invalid Data", "This transaction cannot be processed. Please enter a valid credit card number and type."}},
            {"date", {"10508", "Invalid Data", "This transaction cannot be processed. Please enter a valid credit card expiration date."}},
            {"expired", {"10502", "Invalid Data", "This transaction cannot be processed. The credit card has expired."}},
            {"amount", {"10525", "Invalid Data", "This transaction cannot be processed. The amount to be charged is zero."}},
            {"unknown", {"10609", "Transaction refused", "Transaction id is invalid."}},
            {"done", {"10009", "Transaction refused", "This transaction has already been fully refunded, captured or voided."}},
            {"over", {"10610", "Amount limit exceeded", "The amount is more than the authorization has left to capture."}}}

        Private Function FileName() As String
            Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PayPalStandIn.txt")
        End Function

        Private Function Load() As Dictionary(Of String, String())
            Dim d As New Dictionary(Of String, String())
            If IO.File.Exists(FileName()) Then
                For Each line As String In IO.File.ReadAllLines(FileName())
                    Dim f() As String = line.Split(ControlChars.Tab)
                    If f.Length = 4 Then d(f(0)) = f
                Next
            End If
            Return d
        End Function

        Private Sub Save(ByVal d As Dictionary(Of String, String()))
            Dim lines As New List(Of String)
            For Each f As String() In d.Values
                lines.Add(String.Join(ControlChars.Tab, f))
            Next
            IO.File.WriteAllLines(FileName(), lines)
        End Sub

        Friend Function Authenticated(ByVal h As CustomSecurityHeaderType) As Boolean
            If h Is Nothing OrElse h.Credentials Is Nothing Then Return False
            Dim c As UserIdPasswordType = h.Credentials
            Return Not (String.IsNullOrEmpty(c.Username) OrElse String.IsNullOrEmpty(c.Password) OrElse String.IsNullOrEmpty(c.Signature))
        End Function

        Friend Function Failed(Of T As {AbstractResponseType, New})(ByVal fault As String) As T
            Dim r As New T
            Dim e() As String = errors(fault)
            r.Ack = AckCodeType.Failure
            r.Errors = New ErrorType() {New ErrorType With {.ErrorCode = e(0), .ShortMessage = e(1), .LongMessage = e(2)}}
            Return r
        End Function

        Friend Function Amount(ByVal value As Decimal) As BasicAmountType
            Return New BasicAmountType With {.Value = value.ToString("0.00", Globalization.CultureInfo.InvariantCulture), .currencyID = CurrencyCodeType.USD}
        End Function

        ' A new 17-character transaction ID of this kind, recorded with its amount.
        Friend Function Issue(ByVal kind As String, ByVal value As Decimal) As String
            SyncLock gate
                Dim d As Dictionary(Of String, String()) = Load()
                Dim id As String
                Do
                    Dim sb As New Text.StringBuilder
                    For i As Integer = 1 To 17
                        sb.Append("0123456789ABCDEFGHJKLMNPRSTUVWXY"(rnd.Next(32)))
                    Next
                    id = sb.ToString()
                Loop While d.ContainsKey(id)
                Dim amt As String = value.ToString(Globalization.CultureInfo.InvariantCulture)
                d(id) = {id, kind, amt, If(kind = "Refund", "0", amt)}
                Save(d)
                Return id
            End SyncLock
        End Function

        ' What is left on an ID of one of these kinds; 0 when it has none or is not one of them.
        Friend Function Left(ByVal id As String, ByVal ParamArray kinds() As String) As Decimal
            SyncLock gate
                Dim d As Dictionary(Of String, String()) = Load()
                If id Is Nothing OrElse Not d.ContainsKey(id) OrElse Array.IndexOf(kinds, d(id)(1)) < 0 Then Return 0
                Return Money(d(id)(3))
            End SyncLock
        End Function

        ' Takes value (all that is left when Nothing) from an ID of one of these kinds, leaving nothing when
        ' all is True: "" when done, else "unknown", "done", "amount" or "over".
        Friend Function Take(ByVal id As String, ByVal value As Decimal?, ByVal all As Boolean, ByVal ParamArray kinds() As String) As String
            SyncLock gate
                Dim d As Dictionary(Of String, String()) = Load()
                If id Is Nothing OrElse Not d.ContainsKey(id) OrElse Array.IndexOf(kinds, d(id)(1)) < 0 Then Return "unknown"
                Dim have As Decimal = Money(d(id)(3))
                If have <= 0 Then Return "done"
                If Not value.HasValue Then value = have
                If value.Value <= 0 Then Return "amount"
                If value.Value > have Then Return "over"
                d(id)(3) = If(all, 0D, have - value.Value).ToString(Globalization.CultureInfo.InvariantCulture)
                Save(d)
                Return ""
            End SyncLock
        End Function
    End Module
End Namespace
