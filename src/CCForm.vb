' SHELL - to be filled by issue 4.
Public Class CCForm
    Inherits System.Windows.Forms.Form
    Public Event ccfMessage(ByVal message As String)
    Public Event aNetTxComplete(ByVal qbTxID As String)
    Public Event aNetTxFailed(ByVal qbTxID As String)
    Public myparent As MainForm
    Public Settings As Collections.Specialized.ListDictionary
    Public qbTxId As String
    Public Sub setEventOP(ByVal op As String)
    End Sub
    Public Sub initSalesReceipt(ByVal txDoc As Xml.XmlDocument, ByVal customerDoc As Xml.XmlDocument)
    End Sub
    Public Sub initPayment(ByVal txDoc As Xml.XmlDocument, ByVal customerDoc As Xml.XmlDocument)
    End Sub
    Public Sub initCreditMemo(ByVal txDoc As Xml.XmlDocument, ByVal customerDoc As Xml.XmlDocument)
    End Sub
    Public Sub initInvoice(ByVal txDoc As Xml.XmlDocument, ByVal customerDoc As Xml.XmlDocument)
    End Sub
    Public Sub initPOSSalesReceipt(ByVal txDoc As Xml.XmlDocument, ByVal customerDoc As Xml.XmlDocument)
    End Sub
    Public Sub initManual()
    End Sub
    Public Sub enableMSR()
    End Sub
    Public Sub enableRecurringBilling()
    End Sub
End Class
