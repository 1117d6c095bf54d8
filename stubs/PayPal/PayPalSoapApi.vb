' SHELL - PayPal SOAP API stand-in (to be filled by issue 6).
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
    End Class
    Public Class RefundTransactionReq
        Public RefundTransactionRequest As RefundTransactionRequestType
    End Class
    Public Class DoDirectPaymentResponseType
    End Class
    Public Class DoCaptureResponseType
    End Class
    Public Class DoVoidResponseType
    End Class
    Public Class RefundTransactionResponseType
    End Class

    Public Class PayPalAPIAASoapBinding
        Public Url As String
        Public RequesterCredentials As CustomSecurityHeaderType
        Public Function DoDirectPayment(ByVal req As DoDirectPaymentReq) As DoDirectPaymentResponseType
            Throw New NotImplementedException()
        End Function
        Public Function DoCapture(ByVal req As DoCaptureReq) As DoCaptureResponseType
            Throw New NotImplementedException()
        End Function
        Public Function DoVoid(ByVal req As DoVoidReq) As DoVoidResponseType
            Throw New NotImplementedException()
        End Function
    End Class
    Public Class PayPalAPISoapBinding
        Public Url As String
        Public RequesterCredentials As CustomSecurityHeaderType
        Public Function RefundTransaction(ByVal req As RefundTransactionReq) As RefundTransactionResponseType
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
