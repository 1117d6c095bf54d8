' Stand-in for QuickBooks (desktop and Point of Sale): a company's data, kept as qbXML Ret elements in
' one XML file, the requests answered from it, an inbox folder for transactions entered "in QuickBooks",
' and the event callbacks to subscribed programs.
Namespace QuickBooksStandIn
    Friend Class CompanyFile
        ' One lock for every company file, so requests, inbox and timers never interleave.
        Private Shared ReadOnly fileLock As New Object
        Public ReadOnly FileName As String
        Public ReadOnly Pos As Boolean
        Private doc As XmlDocument
        Private pendingEvents As New List(Of XmlElement)

        ''' <summary>Opens name (relative to the program's folder; "" means defaultName) or fails as QuickBooks does with no company file.</summary>
        Public Shared Function Open(ByVal name As String, ByVal defaultName As String, ByVal pos As Boolean) As CompanyFile
            If String.IsNullOrEmpty(name) Then name = defaultName
            name = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
            If Not File.Exists(name) Then
                Throw New COMException("Could not start QuickBooks. The company file " & name & " is not there.", -2147220472)
            End If
            Return New CompanyFile(name, pos)
        End Function

        Private Sub New(ByVal name As String, ByVal isPos As Boolean)
            FileName = name
            Pos = isPos
        End Sub

        ''' <summary>The folder beside the company file where entered transactions are dropped.</summary>
        Public ReadOnly Property InboxFolder() As String
            Get
                Return Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName) & "Inbox")
            End Get
        End Property

        Private ReadOnly Property Root() As XmlElement
            Get
                Return doc.DocumentElement
            End Get
        End Property

        Public Function HostValues(ByVal name As String) As String()
            SyncLock fileLock
                Load()
                Dim list As New List(Of String)
                For Each n As XmlNode In Root.SelectNodes("HostRet/" & name)
                    list.Add(n.InnerText)
                Next
                Return list.ToArray()
            End SyncLock
        End Function

        Public Function POSServers() As String
            SyncLock fileLock
                Load()
                Dim n As XmlNode = Root.SelectSingleNode("POSServers")
                If n Is Nothing Then Return ""
                Return n.OuterXml
            End SyncLock
        End Function

        Private Sub Load()
            doc = New XmlDocument
            doc.Load(FileName)
        End Sub

        Private Sub Save()
            doc.Save(FileName)
        End Sub

        ' ---------------------------------------------------------------- requests

        ''' <summary>Answers a qbXML (or qbposXML) request message set from the company data.</summary>
        Public Function ProcessRequest(ByVal requestXml As String) As String
            Dim rq As New XmlDocument
            Try
                rq.LoadXml(requestXml)
            Catch ex As XmlException
                Throw New COMException("QuickBooks found an error when parsing the provided XML text stream. " & ex.Message, -2147220480)
            End Try
            Dim rs As New XmlDocument
            Dim events As List(Of XmlElement)
            SyncLock fileLock
                TakeInboxLocked()
                Load()
                Dim msgsRq As XmlElement = rq.DocumentElement.FirstChild
                rs.AppendChild(rs.CreateXmlDeclaration("1.0", Nothing, Nothing))
                Dim msgsRs As XmlElement = rs.AppendChild(rs.CreateElement(rq.DocumentElement.Name)).AppendChild(rs.CreateElement(msgsRq.Name.Replace("Rq", "Rs")))
                ' Here rollbackOnError is handled as stopOnError: requests answered before the
                ' error keep their changes, and those changes are saved. QuickBooks would undo
                ' them.
                Dim stopOnError As Boolean = msgsRq.GetAttribute("onError") <> "continueOnError"
                Dim changed As Boolean = False
                For Each one As XmlNode In msgsRq.ChildNodes
                    If one.NodeType <> XmlNodeType.Element Then Continue For
                    Dim r As XmlElement = rs.CreateElement(one.Name.Substring(0, one.Name.Length - 2) & "Rs")
                    If CType(one, XmlElement).HasAttribute("requestID") Then r.SetAttribute("requestID", CType(one, XmlElement).GetAttribute("requestID"))
                    msgsRs.AppendChild(r)
                    changed = Answer(CType(one, XmlElement), r) Or changed
                    If stopOnError And r.GetAttribute("statusSeverity") = "Error" Then Exit For
                Next
                If changed Then Save()
                events = TakeEvents()
            End SyncLock
            DeliverEvents(events)
            Return rs.OuterXml
        End Function

        Private Shared Sub Status(ByVal r As XmlElement, ByVal code As Integer, ByVal severity As String, ByVal message As String)
            r.SetAttribute("statusCode", code.ToString)
            r.SetAttribute("statusSeverity", severity)
            r.SetAttribute("statusMessage", message)
        End Sub

        Private Shared Sub NotFound(ByVal r As XmlElement, ByVal what As String)
            Status(r, 3120, "Error", "Object """ & what & """ specified in the request cannot be found.")
        End Sub

        Private Shared Sub Ok(ByVal r As XmlElement)
            Status(r, 0, "Info", "Status OK")
        End Sub

        Private Shared Function Text(ByVal e As XmlNode, ByVal path As String) As String
            Dim n As XmlNode = e.SelectSingleNode(path)
            If n Is Nothing Then Return ""
            Return n.InnerText
        End Function

        ''' <summary>Fills r for request q; True when the company data changed.</summary>
        Private Function Answer(ByVal q As XmlElement, ByVal r As XmlElement) As Boolean
            Dim kind As String = q.Name.Substring(0, q.Name.Length - 2)
            Select Case kind
                Case "HostQuery", "CompanyQuery", "PaymentMethodQuery"
                    Dim found As XmlNodeList = Root.SelectNodes(kind.Replace("Query", "Ret"))
                    If found.Count = 0 Then
                        Status(r, 1, "Info", "A query request did not find a matching object in QuickBooks")
                    Else
                        Ok(r)
                        For Each n As XmlNode In found
                            r.AppendChild(r.OwnerDocument.ImportNode(n, True))
                        Next
                    End If
                Case "SalesReceiptQuery", "InvoiceQuery", "CreditMemoQuery", "ReceivePaymentQuery", "CustomerQuery"
                    QueryObjects(kind.Replace("Query", ""), q, r)
                Case "TransactionQuery"
                    QueryTransaction(q, r)
                Case "DataExtDefAdd"
                    Return AddDataExtDef(q, r)
                Case "DataExtAdd", "DataExtMod"
                    Return SetDataExt(q.FirstChild, r, kind = "DataExtAdd")
                Case "StandardTermsAdd", "PaymentMethodAdd"
                    Return AddListObject(kind.Replace("Add", ""), q.FirstChild, r)
                Case "ReceivePaymentAdd"
                    Return AddPayment(q.FirstChild, r)
                Case "TxnDel"
                    Return DeleteTxn(q, r)
                ' Any request not named above, such as CustomerAdd or InvoiceAdd, gets error 3250
                ' in this stub, though QuickBooks itself answers it.
                Case Else
                    Status(r, 3250, "Error", "This feature is not enabled or not available in this version of QuickBooks.")
            End Select
            Return False
        End Function

        Private Shared Function ParseTime(ByVal s As String) As DateTimeOffset
            s = s.Trim
            If s.Contains(" ") Then s = s.Substring(0, s.IndexOf(" "))
            Return DateTimeOffset.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal)
        End Function

        ' A qbXML amount (AMTTYPE): sign, digits and a decimal point, no thousands separators.
        Private Shared Function Amount(ByVal s As String) As Decimal
            If s = "" Then Return 0
            Dim d As Decimal
            If Decimal.TryParse(s, NumberStyles.Float And Not NumberStyles.AllowExponent, CultureInfo.InvariantCulture, d) Then Return d
            Throw New COMException("QuickBooks found an error when parsing the provided XML text stream. Invalid amount: " & s, -2147220480)
        End Function

        Private Shared Function Money(ByVal d As Decimal) As String
            Return d.ToString("0.00", CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Fits(ByVal comparison As Integer, ByVal criterion As String) As Boolean
            Select Case criterion
                Case "LessThan" : Return comparison < 0
                Case "LessThanEqual" : Return comparison <= 0
                Case "GreaterThan" : Return comparison > 0
                Case "GreaterThanEqual" : Return comparison >= 0
                Case Else : Return comparison = 0
            End Select
        End Function

        ''' <summary>Whether object o passes the query's filters (desktop and Point of Sale).</summary>
        Private Function Matches(ByVal o As XmlElement, ByVal q As XmlElement) As Boolean
            Dim ids As XmlNodeList = q.SelectNodes("TxnID|ListID")
            If ids.Count > 0 Then
                Dim hit As Boolean = False
                For Each id As XmlNode In ids
                    If Text(o, id.Name) = id.InnerText Then hit = True
                Next
                If Not hit Then Return False
            End If
            ' Every FullName or RefNumber in the query must equal the object's own value. In
            ' QuickBooks, several of them in one query select objects matching any one of them,
            ' but here such a query finds nothing.
            For Each name As XmlNode In q.SelectNodes("FullName|RefNumber")
                If Text(o, name.Name) <> name.InnerText Then Return False
            Next
            Dim modified As XmlNode = q.SelectSingleNode("ModifiedDateRangeFilter")
            If modified IsNot Nothing Then
                Dim t As DateTimeOffset = ParseTime(Text(o, "TimeModified"))
                If Text(modified, "FromModifiedDate") <> "" AndAlso t < ParseTime(Text(modified, "FromModifiedDate")) Then Return False
                If Text(modified, "ToModifiedDate") <> "" AndAlso t > ParseTime(Text(modified, "ToModifiedDate")) Then Return False
            End If
            Select Case Text(q, "PaidStatus")
                Case "NotPaidOnly" : If Text(o, "IsPaid") = "true" Then Return False
                Case "PaidOnly" : If Text(o, "IsPaid") <> "true" Then Return False
            End Select
            Dim timeFilter As XmlNode = q.SelectSingleNode("TimeModifiedFilter")
            If timeFilter IsNot Nothing AndAlso Not Fits(ParseTime(Text(o, "TimeModified")).CompareTo(ParseTime(Text(timeFilter, "TimeModified"))), Text(timeFilter, "MatchNumericCriterion")) Then Return False
            Dim numberFilter As XmlNode = q.SelectSingleNode("SalesReceiptNumberFilter")
            If numberFilter IsNot Nothing AndAlso Not Fits(Amount(Text(o, "SalesReceiptNumber")).CompareTo(Amount(Text(numberFilter, "SalesReceiptNumber"))), Text(numberFilter, "MatchNumericCriterion")) Then Return False
            If Text(q, "TenderType") <> "" AndAlso o.SelectSingleNode("Tender" & Text(q, "TenderType") & "Ret") Is Nothing Then Return False
            Return True
        End Function

        ''' <summary>A copy of o as the query asks for it: line items, linked transactions and custom fields only when requested.</summary>
        Private Function Shaped(ByVal o As XmlElement, ByVal q As XmlElement, ByVal target As XmlDocument) As XmlElement
            Dim c As XmlElement = target.ImportNode(o, True)
            Dim owners As New List(Of String)
            For Each n As XmlNode In q.SelectNodes("OwnerID")
                owners.Add(n.InnerText)
            Next
            Dim lines As Boolean = Text(q, "IncludeLineItems") = "1" Or Text(q, "IncludeLineItems") = "true"
            Dim linked As Boolean = Text(q, "IncludeLinkedTxns") = "1" Or Text(q, "IncludeLinkedTxns") = "true"
            For Each child As XmlNode In New List(Of XmlNode)(c.ChildNodes.Cast(Of XmlNode)())
                Dim drop As Boolean
                If child.Name = "DataExtRet" Then
                    drop = Not owners.Contains(Text(child, "OwnerID"))
                ElseIf Not Pos AndAlso (child.Name.EndsWith("LineRet") Or child.Name.EndsWith("LineGroupRet")) Then
                    drop = Not lines
                ElseIf child.Name = "LinkedTxn" Then
                    drop = Not linked
                Else
                    drop = False
                End If
                If drop Then c.RemoveChild(child)
            Next
            Return c
        End Function

        ''' <summary>
        ''' MaxReturned and iterator attributes are not read, so every matching object is returned
        ''' in one response. QuickBooks limits or pages the results when they are given.
        ''' </summary>
        Private Sub QueryObjects(ByVal type As String, ByVal q As XmlElement, ByVal r As XmlElement)
            Dim found As New List(Of XmlElement)
            For Each o As XmlElement In Root.SelectNodes(type & "Ret")
                If Matches(o, q) Then found.Add(o)
            Next
            If found.Count = 0 Then
                Dim id As XmlNode = q.SelectSingleNode("TxnID|ListID|FullName|RefNumber")
                If id IsNot Nothing Then
                    Status(r, 500, "Warn", "The query request has not been fully completed. There was a required element (""" & id.InnerText & """) that could not be found in QuickBooks.")
                Else
                    Status(r, 1, "Info", "A query request did not find a matching object in QuickBooks")
                End If
                Return
            End If
            Ok(r)
            For Each o As XmlElement In found
                r.AppendChild(Shaped(o, q, r.OwnerDocument))
            Next
        End Sub

        Private Function FindTxn(ByVal id As String) As XmlElement
            For Each o As XmlElement In Root.ChildNodes.OfType(Of XmlElement)()
                If Text(o, "TxnID") = id Then Return o
            Next
            Return Nothing
        End Function

        Private Sub QueryTransaction(ByVal q As XmlElement, ByVal r As XmlElement)
            ' Only the TxnID of a TransactionQuery is read. The date, entity and type filters that
            ' QuickBooks applies are ignored, and a query without a TxnID ends in the 500 warning.
            Dim o As XmlElement = FindTxn(Text(q, "TxnID"))
            If o Is Nothing Then
                Status(r, 500, "Warn", "The query request has not been fully completed. There was a required element (""" & Text(q, "TxnID") & """) that could not be found in QuickBooks.")
                Return
            End If
            Ok(r)
            Dim d As XmlDocument = r.OwnerDocument
            Dim t As XmlElement = r.AppendChild(d.CreateElement("TransactionRet"))
            Add(t, "TxnType", o.Name.Substring(0, o.Name.Length - 3))
            For Each name As String In {"TxnID", "TimeCreated", "TimeModified", "CustomerRef", "TxnDate", "RefNumber"}
                Dim n As XmlNode = o.SelectSingleNode(name)
                If n Is Nothing Then Continue For
                If name = "CustomerRef" Then
                    Dim entity As XmlElement = t.AppendChild(d.CreateElement("EntityRef"))
                    entity.InnerXml = n.InnerXml
                Else
                    t.AppendChild(d.ImportNode(n, True))
                End If
            Next
            Add(t, "Amount", Text(o, "TotalAmount|Total|BalanceRemaining"))
        End Sub

        Private Shared Function Add(ByVal parent As XmlElement, ByVal name As String, ByVal value As String) As XmlElement
            Dim e As XmlElement = parent.OwnerDocument.CreateElement(name)
            e.InnerText = value
            parent.AppendChild(e)
            Return e
        End Function

        ' ---------------------------------------------------------------- changes

        Private Function NextID() As String
            Dim n As Integer = 1
            If Root.HasAttribute("nextID") Then n = CInt(Root.GetAttribute("nextID"))
            Root.SetAttribute("nextID", (n + 1).ToString)
            Return Hex(n) & "-" & DateTimeOffset.Now.ToUnixTimeSeconds.ToString
        End Function

        Private Shared Function TimeNow() As String
            Return DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Sets the fields QuickBooks keeps on a new or changed object, in qbXML's order, at its start.</summary>
        Private Sub Stamp(ByVal o As XmlElement, ByVal idName As String, ByVal id As String, ByVal created As String)
            For Each name As String In {"EditSequence", "TimeModified", "TimeCreated", idName}
                Dim old As XmlNode = o.SelectSingleNode(name)
                If old IsNot Nothing Then o.RemoveChild(old)
            Next
            Dim values As String() = {id, created, TimeNow(), DateTimeOffset.Now.ToUnixTimeSeconds.ToString}
            Dim names As String() = {idName, "TimeCreated", "TimeModified", "EditSequence"}
            For i As Integer = If(Pos, 2, 3) To 0 Step -1
                Dim e As XmlElement = o.OwnerDocument.CreateElement(names(i))
                e.InnerText = values(i)
                o.PrependChild(e)
            Next
        End Sub

        Private Function FindDef(ByVal owner As String, ByVal name As String) As XmlElement
            For Each d As XmlElement In Root.SelectNodes("DataExtDefRet")
                If Text(d, "OwnerID") = owner And Text(d, "DataExtName") = name Then Return d
            Next
            Return Nothing
        End Function

        Private Function AddDataExtDef(ByVal q As XmlElement, ByVal r As XmlElement) As Boolean
            Dim a As XmlNode = q.SelectSingleNode("DataExtDefAdd")
            If FindDef(Text(a, "OwnerID"), Text(a, "DataExtName")) IsNot Nothing Then
                Status(r, 3100, "Error", "The name """ & Text(a, "DataExtName") & """ of the list element is already in use.")
                Return False
            End If
            Dim d As XmlElement = doc.CreateElement("DataExtDefRet")
            d.InnerXml = a.InnerXml
            Dim id As XmlElement = doc.CreateElement("DataExtID")
            id.InnerText = NextID()
            d.InsertAfter(id, d.SelectSingleNode("OwnerID"))
            Root.AppendChild(d)
            Ok(r)
            r.AppendChild(r.OwnerDocument.ImportNode(d, True))
            Return True
        End Function

        ''' <summary>DataExtAdd / DataExtMod: a custom field value on a transaction (TxnID) or list object (ListObjRef).</summary>
        Private Function SetDataExt(ByVal a As XmlNode, ByVal r As XmlElement, ByVal isAdd As Boolean) As Boolean
            Dim owner As String = Text(a, "OwnerID")
            Dim name As String = Text(a, "DataExtName").Trim
            Dim def As XmlElement = FindDef(owner, name)
            If def Is Nothing Then
                NotFound(r, name)
                Return False
            End If
            Dim type As String = Text(a, "TxnDataExtType|ListDataExtType")
            Dim id As String = Text(a, "TxnID|ListObjRef/ListID")
            Dim target As XmlElement = Nothing
            For Each o As XmlElement In Root.SelectNodes(type & "Ret")
                If Text(o, "TxnID") = id Or Text(o, "ListID") = id Then target = o
            Next
            If target Is Nothing Then
                NotFound(r, id)
                Return False
            End If
            Dim existing As XmlElement = Nothing
            For Each e As XmlElement In target.SelectNodes("DataExtRet")
                If Text(e, "OwnerID") = owner And Text(e, "DataExtName") = name Then existing = e
            Next
            If isAdd And existing IsNot Nothing Then
                Status(r, 3100, "Error", "The custom field """ & name & """ of """ & id & """ already has a value.")
                Return False
            End If
            If Not isAdd And existing Is Nothing Then
                NotFound(r, name)
                Return False
            End If
            Dim value As XmlElement = doc.CreateElement("DataExtRet")
            Add(value, "OwnerID", owner)
            Add(value, "DataExtName", name)
            Add(value, "DataExtType", Text(def, "DataExtType"))
            Add(value, "DataExtValue", Text(a, "DataExtValue"))
            If existing Is Nothing Then
                target.AppendChild(value)
            Else
                target.ReplaceChild(value, existing)
            End If
            Ok(r)
            r.AppendChild(r.OwnerDocument.ImportNode(value, True))
            Return True
        End Function

        Private Function AddListObject(ByVal type As String, ByVal a As XmlNode, ByVal r As XmlElement) As Boolean
            For Each o As XmlElement In Root.SelectNodes(type & "Ret")
                If Text(o, "Name") = Text(a, "Name") Then
                    Status(r, 3100, "Error", "The name """ & Text(a, "Name") & """ of the list element is already in use.")
                    Return False
                End If
            Next
            Dim n As XmlElement = doc.CreateElement(type & "Ret")
            n.InnerXml = a.InnerXml
            If n.SelectSingleNode("IsActive") Is Nothing Then n.InsertAfter(doc.CreateElement("IsActive"), n.SelectSingleNode("Name")).InnerText = "true"
            Stamp(n, "ListID", NextID(), TimeNow())
            Root.AppendChild(n)
            Ok(r)
            r.AppendChild(r.OwnerDocument.ImportNode(n, True))
            Return True
        End Function

        ''' <summary>ReceivePaymentAdd: a new payment, applied to the invoices it names, whose balance falls.</summary>
        Private Function AddPayment(ByVal a As XmlNode, ByVal r As XmlElement) As Boolean
            Dim customer As XmlElement = Nothing
            For Each c As XmlElement In Root.SelectNodes("CustomerRet")
                If Text(c, "ListID") = Text(a, "CustomerRef/ListID") Or Text(c, "FullName") = Text(a, "CustomerRef/FullName") Then customer = c
            Next
            If customer Is Nothing Then
                NotFound(r, Text(a, "CustomerRef/ListID") & Text(a, "CustomerRef/FullName"))
                Return False
            End If
            ' Only the invoices named in AppliedToTxnAdd get the payment. IsAutoApply is not read,
            ' whereas QuickBooks with it set applies the payment to open invoices itself.
            For Each applied As XmlNode In a.SelectNodes("AppliedToTxnAdd")
                Dim inv As XmlElement = FindTxn(Text(applied, "TxnID"))
                If inv Is Nothing OrElse inv.Name <> "InvoiceRet" Then
                    NotFound(r, Text(applied, "TxnID"))
                    Return False
                End If
            Next
            Dim p As XmlElement = doc.CreateElement("ReceivePaymentRet")
            Dim cref As XmlElement = p.AppendChild(doc.CreateElement("CustomerRef"))
            Add(cref, "ListID", Text(customer, "ListID"))
            Add(cref, "FullName", Text(customer, "FullName"))
            Add(p, "TxnDate", Text(a, "TxnDate"))
            Add(p, "RefNumber", Text(a, "RefNumber"))
            Dim total As Decimal = Amount(Text(a, "TotalAmount"))
            Add(p, "TotalAmount", Money(total))
            If a.SelectSingleNode("PaymentMethodRef") IsNot Nothing Then p.AppendChild(doc.ImportNode(a.SelectSingleNode("PaymentMethodRef"), True))
            Add(p, "Memo", Text(a, "Memo"))
            Dim unused As XmlElement = Add(p, "UnusedPayment", "")
            Dim id As String = NextID()
            Stamp(p, "TxnID", id, TimeNow())
            For Each applied As XmlNode In a.SelectNodes("AppliedToTxnAdd")
                Dim inv As XmlElement = FindTxn(Text(applied, "TxnID"))
                Dim paid As Decimal = Amount(Text(applied, "PaymentAmount"))
                total -= paid
                Dim balance As Decimal = Amount(Text(inv, "BalanceRemaining")) - paid
                SetValue(inv, "AppliedAmount", Money(Amount(Text(inv, "AppliedAmount")) - paid))
                SetValue(inv, "BalanceRemaining", Money(balance))
                SetValue(inv, "IsPaid", If(balance <= 0, "true", "false"))
                Dim link As XmlElement = doc.CreateElement("LinkedTxn")
                inv.InsertBefore(link, inv.SelectSingleNode("DataExtRet"))
                For Each pair As String() In {({"TxnID", id}), ({"TxnType", "ReceivePayment"}), ({"TxnDate", Text(a, "TxnDate")}), ({"RefNumber", Text(a, "RefNumber")}), ({"LinkType", "AMTTYPE"}), ({"Amount", Money(-paid)})}
                    Add(link, pair(0), pair(1))
                Next
                Stamp(inv, "TxnID", Text(inv, "TxnID"), Text(inv, "TimeCreated"))
                Dim ret As XmlElement = p.AppendChild(doc.CreateElement("AppliedToTxnRet"))
                For Each pair As String() In {({"TxnID", Text(inv, "TxnID")}), ({"TxnType", "Invoice"}), ({"TxnDate", Text(inv, "TxnDate")}), ({"RefNumber", Text(inv, "RefNumber")}), ({"BalanceRemaining", Money(balance)}), ({"Amount", Money(paid)})}
                    Add(ret, pair(0), pair(1))
                Next
                Changed(inv, "Modify")
            Next
            unused.InnerText = Money(total)
            Root.AppendChild(p)
            Changed(p, "Add")
            Ok(r)
            r.AppendChild(r.OwnerDocument.ImportNode(p, True))
            Return True
        End Function

        Private Shared Sub SetValue(ByVal o As XmlElement, ByVal name As String, ByVal value As String)
            Dim n As XmlNode = o.SelectSingleNode(name)
            If n Is Nothing Then n = o.InsertBefore(o.OwnerDocument.CreateElement(name), o.SelectSingleNode("DataExtRet|LinkedTxn|InvoiceLineRet"))
            n.InnerText = value
        End Sub

        Private Function DeleteTxn(ByVal q As XmlElement, ByVal r As XmlElement) As Boolean
            Dim o As XmlElement = FindTxn(Text(q, "TxnID"))
            If o Is Nothing OrElse o.Name <> Text(q, "TxnDelType") & "Ret" Then
                NotFound(r, Text(q, "TxnID"))
                Return False
            End If
            ' The transaction is only removed. Invoices a deleted payment was applied to keep
            ' their lowered balance and their LinkedTxn, whereas QuickBooks restores the invoice
            ' balance when such a payment is deleted.
            Root.RemoveChild(o)
            Changed(o, "Delete")
            Ok(r)
            Add(r, "TxnDelType", Text(q, "TxnDelType"))
            Add(r, "TxnID", Text(q, "TxnID"))
            Add(r, "TimeDeleted", TimeNow())
            Return True
        End Function

        ' ---------------------------------------------------------------- inbox

        ''' <summary>Takes every transaction dropped into the inbox into the company data.</summary>
        Public Sub TakeInbox()
            Dim events As List(Of XmlElement)
            SyncLock fileLock
                TakeInboxLocked()
                events = TakeEvents()
            End SyncLock
            DeliverEvents(events)
        End Sub

        Private Sub TakeInboxLocked()
            If Not Directory.Exists(InboxFolder) Then Return
            Dim files As String() = Directory.GetFiles(InboxFolder)
            If files.Length = 0 Then Return
            Load()
            Dim changed As Boolean = False
            For Each f As String In files
                If f.EndsWith(".rejected") Then Continue For
                Dim entered As New XmlDocument
                Try
                    entered.Load(f)
                Catch ex As Exception
                    ' A file still being written is tried again on the next look.
                    If File.GetLastWriteTime(f) < Date.Now.AddSeconds(-10) Then File.Move(f, f & ".rejected")
                    Continue For
                End Try
                Dim ret As XmlElement = entered.DocumentElement
                If Not ret.Name.EndsWith("Ret") AndAlso ret.FirstChild IsNot Nothing AndAlso ret.FirstChild.Name.EndsWith("Ret") Then ret = ret.FirstChild
                Dim allowed As String() = If(Pos, {"SalesReceiptRet"}, {"SalesReceiptRet", "InvoiceRet", "CreditMemoRet", "ReceivePaymentRet"})
                If Not allowed.Contains(ret.Name) Then
                    File.Move(f, f & ".rejected")
                    Continue For
                End If
                Enter(doc.ImportNode(ret, True))
                File.Delete(f)
                changed = True
            Next
            If changed Then Save()
        End Sub

        ''' <summary>A transaction entered in QuickBooks: new, or a change of the one with its TxnID.</summary>
        Private Sub Enter(ByVal t As XmlElement)
            Dim old As XmlElement = FindTxn(Text(t, "TxnID"))
            If t.Name = "InvoiceRet" AndAlso t.SelectSingleNode("BalanceRemaining") IsNot Nothing Then
                SetValue(t, "IsPaid", If(Amount(Text(t, "BalanceRemaining")) <= 0, "true", "false"))
            End If
            If old Is Nothing OrElse old.Name <> t.Name Then
                Stamp(t, "TxnID", NextID(), TimeNow())
                Root.AppendChild(t)
                Changed(t, "Add")
            Else
                ' Custom field values stay with a changed transaction.
                For Each ext As XmlNode In old.SelectNodes("DataExtRet")
                    If t.SelectSingleNode("DataExtRet[OwnerID='" & Text(ext, "OwnerID") & "' and DataExtName='" & Text(ext, "DataExtName") & "']") Is Nothing Then t.AppendChild(ext.CloneNode(True))
                Next
                Stamp(t, "TxnID", Text(old, "TxnID"), Text(old, "TimeCreated"))
                Root.ReplaceChild(t, old)
                Changed(t, "Modify")
            End If
        End Sub

        ' ---------------------------------------------------------------- subscriptions and events

        ''' <summary>Records the event subscriptions in the message set and answers each.</summary>
        Public Function ProcessSubscription(ByVal requestXml As String) As String
            Dim rq As New XmlDocument
            rq.LoadXml(requestXml)
            Dim rs As New XmlDocument
            SyncLock fileLock
                Load()
                Dim msgsRs As XmlElement = rs.AppendChild(rs.CreateElement("QBXML")).AppendChild(rs.CreateElement("QBXMLSubscriptionMsgsRs"))
                For Each q As XmlElement In rq.DocumentElement.FirstChild.ChildNodes.OfType(Of XmlElement)()
                    Dim kind As String = q.Name.Substring(0, q.Name.Length - 2)
                    Dim r As XmlElement = msgsRs.AppendChild(rs.CreateElement(kind & "Rs"))
                    If Not kind.EndsWith("EventSubscriptionAdd") Then
                        Status(r, 3250, "Error", "This feature is not enabled or not available in this version of QuickBooks.")
                        Continue For
                    End If
                    Dim a As XmlNode = q.FirstChild
                    Dim retName As String = kind.Replace("Add", "Ret")
                    For Each old As XmlNode In New List(Of XmlNode)(Root.SelectNodes(retName & "[SubscriberID='" & Text(a, "SubscriberID") & "']").Cast(Of XmlNode)())
                        Root.RemoveChild(old)
                    Next
                    Dim s As XmlElement = doc.CreateElement(retName)
                    s.InnerXml = a.InnerXml
                    Add(s, "TimeCreated", TimeNow())
                    Root.AppendChild(s)
                    Ok(r)
                    r.AppendChild(rs.ImportNode(s, True))
                Next
                Save()
            End SyncLock
            Return rs.OuterXml
        End Function

        ''' <summary>Notes a transaction event for the subscribers, told once the data is saved.</summary>
        Private Sub Changed(ByVal t As XmlElement, ByVal operation As String)
            Dim type As String = t.Name.Substring(0, t.Name.Length - 3)
            For Each s As XmlElement In Root.SelectNodes("DataEventSubscriptionRet")
                If s.SelectSingleNode("TxnEventSubscription[TxnEventType='" & type & "' and TxnEventOperation='" & operation & "']") Is Nothing Then Continue For
                Dim ev As New XmlDocument
                ev.LoadXml("<QBXML><QBXMLEvents><TxnEvent/></QBXMLEvents></QBXML>")
                Dim e As XmlElement = ev.SelectSingleNode("//TxnEvent")
                e.SetAttribute("ProgID", Text(s, "COMCallbackInfo/ProgID"))
                Add(e, "TxnEventType", type)
                Add(e, "TxnEventOperation", operation)
                Add(e, "TxnID", Text(t, "TxnID"))
                If t.SelectSingleNode("RefNumber") IsNot Nothing Then Add(e, "RefNumber", Text(t, "RefNumber"))
                If type = "Invoice" Then Add(e, "BalanceRemaining", Text(t, "BalanceRemaining"))
                pendingEvents.Add(e)
            Next
        End Sub

        ''' <summary>The events noted so far (taken under the lock, told after it).</summary>
        Private Function TakeEvents() As List(Of XmlElement)
            Dim events As List(Of XmlElement) = pendingEvents
            pendingEvents = New List(Of XmlElement)
            Return events
        End Function

        ''' <summary>Calls each subscriber the way QuickBooks calls a COM callback: CreateObject(ProgID).inform(eventXML).</summary>
        Private Shared Sub DeliverEvents(ByVal events As List(Of XmlElement))
            For Each e As XmlElement In events
                Dim progID As String = e.GetAttribute("ProgID")
                e.RemoveAttribute("ProgID")
                Try
                    Dim handler As Object = CreateObject(progID)
                    handler.inform("<?xml version=""1.0""?>" & e.OwnerDocument.OuterXml)
                Catch ex As Exception
                    ' A subscriber that cannot be reached does not stop QuickBooks.
                End Try
            Next
        End Sub
    End Class
End Namespace
