' Stand-in for QuickBooks Point of Sale's request processor (QBPOSXMLRPLib): the data is QBPOSCompany.xml in the program's folder.
Namespace QBPOSXMLRPLib
    Public Class RequestProcessorClass
        Inherits QuickBooksStandIn.Processor

        Public Sub New()
            MyBase.New("QBPOSCompany.xml", True)
        End Sub

        Public Function BeginSession(ByVal connectionString As String) As String
            Return Begin("")
        End Function

        Public Function QBPOSXMLVersionsForSession(ByVal t As String) As String()
            CheckTicket(t)
            Return company.HostValues("SupportedQBPOSXMLVersion")
        End Function

        ''' <summary>The Point of Sale servers, as XML with a Version element each.</summary>
        Public Function POSServers(ByVal refresh As Boolean) As String
            Return CurrentCompany().POSServers()
        End Function
    End Class
End Namespace
