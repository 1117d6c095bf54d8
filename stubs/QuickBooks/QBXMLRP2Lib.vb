' Stand-in for QuickBooks desktop's request processor (QBXMLRP2Lib): the company data is QBCompany.xml in the program's folder.
Namespace QBXMLRP2Lib
    Public Enum QBFileMode
        qbFileOpenSingleUser = 0
        qbFileOpenMultiUser = 1
        qbFileOpenDoNotCare = 2
    End Enum

    Public Class RequestProcessor2Class
        Inherits QuickBooksStandIn.Processor

        Public Sub New()
            MyBase.New("QBCompany.xml", False)
        End Sub

        ''' <summary>Opens the company file (the one open in QuickBooks when fileName is "").</summary>
        Public Function BeginSession(ByVal fileName As String, ByVal mode As QBFileMode) As String
            Return Begin(fileName)
        End Function

        Public Function QBXMLVersionsForSession(ByVal t As String) As String()
            CheckTicket(t)
            Return company.HostValues("SupportedQBXMLVersion")
        End Function

        Public ReadOnly Property QBXMLVersionsForSubscription() As String()
            Get
                Return CurrentCompany().HostValues("SupportedQBXMLVersion")
            End Get
        End Property

        ''' <summary>Records event subscriptions; needs a connection, not a session.</summary>
        Public Function ProcessSubscription(ByVal requestXml As String) As String
            Return CurrentCompany().ProcessSubscription(requestXml)
        End Function
    End Class
End Namespace
