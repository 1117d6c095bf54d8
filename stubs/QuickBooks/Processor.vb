' Stand-in for QuickBooks' request processors (desktop and Point of Sale): what both have in common.
Namespace QuickBooksStandIn
    ''' <summary>
    ''' A connection to the stand-in. While it is open, the company file's inbox is looked at every
    ''' second, so a transaction entered there reaches the subscribers within seconds.
    ''' </summary>
    Public MustInherit Class Processor
        Friend company As CompanyFile
        Private ticket As String = ""
        Private connected As Boolean
        Private WithEvents inboxTimer As Timers.Timer

        ''' <summary>The company file used when none is named.</summary>
        Protected ReadOnly DefaultFile As String
        Protected ReadOnly IsPos As Boolean

        Protected Sub New(ByVal defaultFileName As String, ByVal pointOfSale As Boolean)
            DefaultFile = defaultFileName
            IsPos = pointOfSale
        End Sub

        Public ReadOnly Property MajorVersion() As Short
            Get
                Return 7
            End Get
        End Property
        Public ReadOnly Property MinorVersion() As Short
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property ReleaseLevel() As Short
            Get
                Return 3
            End Get
        End Property
        Public ReadOnly Property ReleaseNumber() As Short
            Get
                Return 1
            End Get
        End Property

        Public Sub OpenConnection(ByVal appID As String, ByVal appName As String)
            connected = True
            If inboxTimer Is Nothing Then inboxTimer = New Timers.Timer(1000)
            inboxTimer.Start()
        End Sub

        Private Sub inboxTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles inboxTimer.Elapsed
            Try
                CurrentCompany().TakeInbox()
            Catch ex As Exception
                ' No company file yet: nothing to look at.
            End Try
        End Sub

        ''' <summary>The session's company file, or the one open in QuickBooks before a session begins.</summary>
        Friend Function CurrentCompany() As CompanyFile
            If company Is Nothing Then company = CompanyFile.Open("", DefaultFile, IsPos)
            Return company
        End Function

        Protected Function Begin(ByVal fileName As String) As String
            If Not connected Then Throw New COMException("OpenConnection must be called before BeginSession.", -2147220472)
            company = CompanyFile.Open(fileName, DefaultFile, IsPos)
            ticket = Guid.NewGuid.ToString("B")
            Return ticket
        End Function

        Protected Sub CheckTicket(ByVal t As String)
            If ticket = "" Or t <> ticket Then Throw New COMException("There is no QuickBooks session for this ticket. Open a company file and begin a session first.", -2147220458)
        End Sub

        Public Function ProcessRequest(ByVal t As String, ByVal requestXml As String) As String
            CheckTicket(t)
            Return company.ProcessRequest(requestXml)
        End Function

        Public Sub EndSession(ByVal t As String)
            CheckTicket(t)
            ticket = ""
        End Sub

        Public Sub CloseConnection()
            ticket = ""
            connected = False
            If inboxTimer IsNot Nothing Then inboxTimer.Dispose()
            inboxTimer = Nothing
        End Sub
    End Class
End Namespace
