''' <summary>
''' Wraps the PayPal SOAP API for four card operations: a direct card payment, capture and void of
''' an earlier authorization, and a partial refund of a transaction. Each public operation fills a
''' request-details object and wraps it in the matching Req envelope. It then asks one of the two
''' factory methods for a newly built SOAP binding that carries this instance's credentials and
''' endpoint, and returns the service's response object unchanged. Refunds go through the
''' PayPalAPISoapBinding, while capture, void and direct payment go through the
''' PayPalAPIAASoapBinding. Amounts are always sent in US dollars, and no response is inspected
''' here, so callers must check the returned response and handle any exceptions themselves.
''' </summary>
Public Class PayPalAPI
    ''' <summary>
    ''' The credential and endpoint fields are public and mutable. Every operation builds a new
    ''' binding from them when it is called, so a change takes effect on the next call.
    ''' </summary>
    Public API_USERNAME As String = "merchant_api1.example.com"
    Public API_PASSWORD As String = "YOUR_API_PASSWORD"
    Public API_SIGNATURE As String = "YOUR_API_SIGNATURE"
    Public Const SUBJECT As String = ""
    ''' <summary>
    ''' Both binding types get this endpoint in the factory methods.
    ''' </summary>
    Public API_URL As String = "https://api.sandbox.paypal.com/2.0/"

    ''' <summary>
    ''' Keeps the field initializer values as the credentials and endpoint.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Replaces all four settings without checking them, so an empty or Nothing argument is used as
    ''' is.
    ''' </summary>
    Public Sub New(ByVal username As String, ByVal password As String, ByVal signature As String, ByVal url As String)
        API_USERNAME = username
        API_PASSWORD = password
        API_SIGNATURE = signature
        API_URL = url
    End Sub

    ''' <summary>
    ''' Requests a partial refund of txID for the given amount. The Single is formatted with two
    ''' decimals under the invariant culture, so the separator is always a period whatever the
    ''' server locale. For example, 12.5 becomes "12.50" and 7 becomes "7.00", and any further
    ''' digits are rounded away.
    ''' </summary>
    Public Function DoRefund(ByVal txID As String, ByVal amount As Single) As com.paypal.soap.api.RefundTransactionResponseType
        Dim refund As com.paypal.soap.api.RefundTransactionRequestType = New com.paypal.soap.api.RefundTransactionRequestType
        refund.TransactionID = txID
        refund.RefundType = com.paypal.soap.api.RefundType.Partial
        ' XML serialization leaves out RefundType unless this flag is True, so without it the
        ' Partial setting would not be sent.
        refund.RefundTypeSpecified = True
        refund.Amount = New com.paypal.soap.api.BasicAmountType
        refund.Amount.Value = amount.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        refund.Amount.currencyID = com.paypal.soap.api.CurrencyCodeType.USD
        ' Every request built in this class carries this same version string.
        refund.Version = "2.0"
        Dim refundReq As com.paypal.soap.api.RefundTransactionReq = New com.paypal.soap.api.RefundTransactionReq
        refundReq.RefundTransactionRequest = refund
        ' Refunds use the PayPalAPISoapBinding, unlike the other operations in this class.
        Dim service As com.paypal.soap.api.PayPalAPISoapBinding = createPPInterface(API_USERNAME, API_PASSWORD, API_SIGNATURE)
        Return service.RefundTransaction(refundReq)
    End Function

    ''' <summary>
    ''' Captures funds against the authorization ID, formatting the amount the same two-decimal
    ''' invariant way as DoRefund.
    ''' </summary>
    Public Function DoCapture(ByVal authCode As String, ByVal amount As Single) As com.paypal.soap.api.DoCaptureResponseType
        Dim capture As com.paypal.soap.api.DoCaptureRequestType = New com.paypal.soap.api.DoCaptureRequestType
        capture.AuthorizationID = authCode
        capture.Amount = New com.paypal.soap.api.BasicAmountType
        capture.Amount.Value = amount.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        capture.Amount.currencyID = com.paypal.soap.api.CurrencyCodeType.USD
        capture.CompleteType = com.paypal.soap.api.CompleteCodeType.Complete
        capture.Version = "2.0"
        Dim captureReq As com.paypal.soap.api.DoCaptureReq = New com.paypal.soap.api.DoCaptureReq
        captureReq.DoCaptureRequest = capture
        Dim service As com.paypal.soap.api.PayPalAPIAASoapBinding = createPPAAInterface(API_USERNAME, API_PASSWORD, API_SIGNATURE)
        Return service.DoCapture(captureReq)
    End Function

    ''' <summary>
    ''' Voids an authorization; only the ID and the version are sent, with no amount.
    ''' </summary>
    Public Function DoVoid(ByVal authCode As String) As com.paypal.soap.api.DoVoidResponseType
        Dim void As com.paypal.soap.api.DoVoidRequestType = New com.paypal.soap.api.DoVoidRequestType
        void.AuthorizationID = authCode
        void.Version = "2.0"
        Dim voidReq As com.paypal.soap.api.DoVoidReq = New com.paypal.soap.api.DoVoidReq
        voidReq.DoVoidRequest = void
        Dim service As com.paypal.soap.api.PayPalAPIAASoapBinding = createPPAAInterface(API_USERNAME, API_PASSWORD, API_SIGNATURE)
        Return service.DoVoid(voidReq)
    End Function

    ''' <summary>
    ''' Builds and sends a card payment. paymentAmount goes into OrderTotal verbatim, so the caller
    ''' must supply it already formatted, unlike the Single amounts in DoRefund and DoCapture.
    ''' paymentAction is passed through unchanged into the request details.
    ''' </summary>
    Public Function DoDirectPayment(ByVal sessionID As String, ByVal paymentAmount As String, ByVal buyerLastName As String, ByVal buyerFirstName As String, ByVal buyerAddress1 As String, ByVal buyerAddress2 As String, ByVal buyerCity As String, ByVal buyerState As String, ByVal buyerZipCode As String, ByVal buyerCountry As String, ByVal creditCardType As String, ByVal creditCardNumber As String, ByVal CVV2 As String, ByVal expMonth As Integer, ByVal expYear As Integer, ByVal paymentAction As com.paypal.soap.api.PaymentActionCodeType, ByVal s_address As String, ByVal s_city As String, ByVal s_name As String, ByVal s_state As String, ByVal s_zip As String, ByVal s_country As String) As com.paypal.soap.api.DoDirectPaymentResponseType
        ' Create the Request object.
        Dim req As com.paypal.soap.api.DoDirectPaymentRequestType = New com.paypal.soap.api.DoDirectPaymentRequestType
        req.Version = "2.0"


        ' Create the DoDirectPaymentRequestDetails object and add the required
        ' child objects.
        req.DoDirectPaymentRequestDetails = New com.paypal.soap.api.DoDirectPaymentRequestDetailsType
        ' The IP address reported to the service is read from common.myOwnIPAddress rather than
        ' taken as a parameter.
        req.DoDirectPaymentRequestDetails.IPAddress = common.myOwnIPAddress
        req.DoDirectPaymentRequestDetails.MerchantSessionId = sessionID
        req.DoDirectPaymentRequestDetails.PaymentAction = paymentAction
        req.DoDirectPaymentRequestDetails.CreditCard = New com.paypal.soap.api.CreditCardDetailsType
        req.DoDirectPaymentRequestDetails.CreditCard.CreditCardNumber = creditCardNumber

        ' The card type is matched case-insensitively by upper-casing it. A value outside these
        ' four, such as "Diners", leaves CreditCardType unassigned rather than failing here.
        Select Case creditCardType.ToUpper
            Case "VISA"
                req.DoDirectPaymentRequestDetails.CreditCard.CreditCardType = com.paypal.soap.api.CreditCardTypeType.Visa
            Case "MASTERCARD"
                req.DoDirectPaymentRequestDetails.CreditCard.CreditCardType = com.paypal.soap.api.CreditCardTypeType.MasterCard
            Case "DISCOVER"
                req.DoDirectPaymentRequestDetails.CreditCard.CreditCardType = com.paypal.soap.api.CreditCardTypeType.Discover
            Case "AMEX"
                req.DoDirectPaymentRequestDetails.CreditCard.CreditCardType = com.paypal.soap.api.CreditCardTypeType.Amex
        End Select

        req.DoDirectPaymentRequestDetails.CreditCard.CVV2 = CVV2
        req.DoDirectPaymentRequestDetails.CreditCard.ExpMonth = expMonth
        req.DoDirectPaymentRequestDetails.CreditCard.ExpYear = expYear
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner = New com.paypal.soap.api.PayerInfoType
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Payer = ""
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.PayerID = ""
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.PayerStatus = com.paypal.soap.api.PayPalUserStatusCodeType.unverified
        ' Enum.Parse needs buyerCountry to match a CountryCodeType member name exactly, including
        ' case. Otherwise it throws ArgumentException, and Nothing throws ArgumentNullException,
        ' before any request is sent.
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.PayerCountry = [Enum].Parse(GetType(com.paypal.soap.api.CountryCodeType), buyerCountry)
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address = New com.paypal.soap.api.AddressType
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.Street1 = buyerAddress1
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.Street2 = buyerAddress2
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.CityName = buyerCity
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.StateOrProvince = buyerState
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.PostalCode = buyerZipCode
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.Country = [Enum].Parse(GetType(com.paypal.soap.api.CountryCodeType), buyerCountry)
        ' Without CountrySpecified set to True, the serializer would drop Country from the card
        ' owner's address.
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.Address.CountrySpecified = True
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.PayerName = New com.paypal.soap.api.PersonNameType
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.PayerName.FirstName = buyerFirstName
        req.DoDirectPaymentRequestDetails.CreditCard.CardOwner.PayerName.LastName = buyerLastName

        req.DoDirectPaymentRequestDetails.PaymentDetails = New com.paypal.soap.api.PaymentDetailsType
        req.DoDirectPaymentRequestDetails.PaymentDetails.OrderTotal = New com.paypal.soap.api.BasicAmountType
        req.DoDirectPaymentRequestDetails.PaymentDetails.OrderTotal.currencyID = com.paypal.soap.api.CurrencyCodeType.USD
        req.DoDirectPaymentRequestDetails.PaymentDetails.OrderTotal.Value = paymentAmount

        ' ShipTo address is optional
        If s_address.Trim <> String.Empty Then
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress = New com.paypal.soap.api.AddressType
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.Name = s_name
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.Street1 = s_address
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.CityName = s_city
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.StateOrProvince = s_state
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.PostalCode = s_zip
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.Country = [Enum].Parse(GetType(com.paypal.soap.api.CountryCodeType), s_country)
            req.DoDirectPaymentRequestDetails.PaymentDetails.ShipToAddress.CountrySpecified = True
        End If

        ' ButtonSource and Custom carry the same fixed prefix. Custom also appends sessionID, so a
        ' session of "A1" yields the prefix followed directly by "A1".
        req.DoDirectPaymentRequestDetails.PaymentDetails.ButtonSource = "QBAM"
        req.DoDirectPaymentRequestDetails.PaymentDetails.Custom = "QBAM" & sessionID


        ' Create the DoDirectPayment Request message.
        Dim paypalReq As com.paypal.soap.api.DoDirectPaymentReq = New com.paypal.soap.api.DoDirectPaymentReq
        paypalReq.DoDirectPaymentRequest = req
        ' Direct payments use the AA binding, as capture and void do.
        Dim service As com.paypal.soap.api.PayPalAPIAASoapBinding = createPPAAInterface(API_USERNAME, API_PASSWORD, API_SIGNATURE)
        Return service.DoDirectPayment(paypalReq)
    End Function

    ''' <summary>
    ''' Builds a new AA binding on each call, points it at API_URL and attaches the given
    ''' credentials as the requester security header. The credentials come from the parameters, but
    ''' the URL always comes from the instance field.
    ''' </summary>
    Public Function createPPAAInterface(ByVal apiUsername As String, ByVal apiPassword As String, ByVal apisignature As String) As com.paypal.soap.api.PayPalAPIAASoapBinding
        Dim service As com.paypal.soap.api.PayPalAPIAASoapBinding = New com.paypal.soap.api.PayPalAPIAASoapBinding
        Dim userIdPasswordType As New com.paypal.soap.api.UserIdPasswordType
        userIdPasswordType.Username = apiUsername
        userIdPasswordType.Password = apiPassword
        userIdPasswordType.Signature = apisignature

        service.Url = API_URL
        service.RequesterCredentials = New com.paypal.soap.api.CustomSecurityHeaderType
        service.RequesterCredentials.Credentials = userIdPasswordType
        Return service
    End Function

    ''' <summary>
    ''' Same construction as createPPAAInterface, but for the PayPalAPISoapBinding that DoRefund
    ''' uses.
    ''' </summary>
    Public Function createPPInterface(ByVal apiUsername As String, ByVal apiPassword As String, ByVal apisignature As String) As com.paypal.soap.api.PayPalAPISoapBinding
        Dim service As com.paypal.soap.api.PayPalAPISoapBinding = New com.paypal.soap.api.PayPalAPISoapBinding
        Dim userIdPasswordType As New com.paypal.soap.api.UserIdPasswordType
        userIdPasswordType.Username = apiUsername
        userIdPasswordType.Password = apiPassword
        userIdPasswordType.Signature = apisignature

        service.Url = API_URL
        service.RequesterCredentials = New com.paypal.soap.api.CustomSecurityHeaderType
        service.RequesterCredentials.Credentials = userIdPasswordType

        Return service
    End Function

End Class
