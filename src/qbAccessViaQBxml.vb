' Wraps the QuickBooks desktop and point-of-sale request processors in one class. It opens a
' session, sends qbXML or qbposXML text and turns replies into status strings or XmlDocument
' objects. Each query or update builds its request body as a string and hands it to sendQBRequest.
' That method first calls openConnection so a session exists, prefixes the version header chosen
' at connect time, and the reply usually then passes through ParseResponseXML and into a document.
' The processor object, the session ticket and the header are the shared state, and
' closeConnection clears the ticket so the next send opens a fresh session. A timer retries a
' failed desktop connect every ten seconds when the program was started with an AUTOLOGIN argument
' and the error is one of three listed numbers.
Imports QBXMLRP2Lib
Imports QBPOSXMLRPLib
Imports System.Web.HttpUtility
Imports System.Xml
Imports System.IO

''' <summary>
''' One instance holds at most one open session at a time. ticket, qbXMLRP and requestHeader are
''' replaced together by openConnectionPOS or openConnectionQBD, and every request method reads them
''' through sendQBRequest. Both open methods return early while a ticket is set, so switching
''' product type means closing the session first.
''' </summary>
Public Class qbAccessViaQBxml
    ''' <summary>
    ''' Built at connect time. It starts with the product type, and for desktop the chosen version
    ''' directly after it (for example "QBD13.0"). Then come "V" with the processor's major and
    ''' minor numbers and "R" with its release level and number. subscribe appends it to its error
    ''' messages.
    ''' </summary>
    Public QBInfo As String 'Info about Quickbooks, for testing
    Public QBVersion As String ' set to any QBD version (e.g. 2004.0) and subsequent API will use this version to format its requests.
    Public qbXMLRP As Object ' will be either QBPOSXMLRPLib.RequestProcessorClass() or QBXMLRP2Lib.RequestProcessor2Class()
    ''' <summary>
    ''' Empty means no session. Both open methods return True at once while it is non-empty, and
    ''' closeConnection resets it to empty, so this field alone decides whether sendQBRequest reuses
    ''' a session or starts one.
    ''' </summary>
    Public ticket As String ' a session ticket returned by QBPOS or QBD
    ''' <summary>
    ''' Set only by the open methods. It holds an XML declaration plus either a version processing
    ''' instruction or a DOCTYPE line naming the chosen version, each followed by a line break.
    ''' </summary>
    Public requestHeader As String
    Public SupportedQBXMLVersion As String ' Actually the version of QBD that is used to talk to QBD
    Public qbPOSWorkstation As Integer = 0 ' Indicates the qbPOS station. Usually set to 0 for standalone version

    Public companyFileName As String
    ''' <summary>
    ''' Taken as the last entry of VersionSupportedArray. For desktop, "4.1" is rewritten to "4.0"
    ''' before it goes into the header.
    ''' </summary>
    Public highversion As String ' the highest version supported by Quickbooks
    ''' <summary>
    ''' The constructor sets it, and each open method overwrites it with its own literal.
    ''' ParseResponseXML uses it to pick the response root, and updateTransactionField,
    ''' updateARBField and InitMerchantApplication branch on it. With any value other than the two,
    ''' openConnection connects nothing.
    ''' </summary>
    Public qbType As String ' Either "QBPOS" or "QBD"
    Public VersionSupportedArray() As String
    ''' <summary>
    ''' Raised with the status message when QuickBooks reports a non-zero status, with the raw
    ''' response when the message set is missing, with "QBDConnected" after a desktop connect, and
    ''' from subscribe when subscription versions cannot be read.
    ''' </summary>
    Public Event QBEvent(ByVal message As String)

    ''' <summary>
    ''' Only records the product type. No connection is opened until the first request or an
    ''' explicit open call.
    ''' </summary>
    Sub New(ByVal qbtypeinfo As String)
        qbType = qbtypeinfo
    End Sub

    ''' <summary>
    ''' Returns the raw response text of one request. Any failure in ProcessRequest ends in a thrown
    ''' common.QBException. It carries the full request, the message-box text (empty unless
    ''' showMessage is set) and the error description, so callers that want to continue must catch
    ''' it. Most request methods here do, and then fall back to an empty document.
    ''' </summary>
    Public Function sendQBRequest(ByVal requestxml As String, Optional ByVal qbfilename As String = "", Optional ByVal showMessage As Boolean = False) As String
        ' The Boolean result is ignored here. After a failed connect the ticket is still empty
        ' when ProcessRequest is called below, and any exception it throws takes the Catch path.
        openConnection() ' Make sure connection is stablished

        ' requestHeader is set by the openConnection methods and holds the XML and version header for
        ' the current product. The request body must start at its root element.
        requestxml = requestHeader & requestxml ' Add the beginning of the request to the XML

        ' Writes the full request, header included, under a name that starts with today's date in
        ' yyyyMMdd form, so requests made on the same day share one file name.
        common.writeResult(requestxml, DateTime.Now.ToString("yyyyMMdd") & "QBXMLReq.txt", False, True)

        Dim qbresponse As String = "" ' set the response empty. If message box is set, this is the message from quickbooks
        Try
            ' The ticket names the session opened by BeginSession. The same late-bound call serves
            ' both products because qbXMLRP holds whichever processor the last open method
            ' created.
            qbresponse = qbXMLRP.ProcessRequest(ticket, requestxml) ' Requests to Quickbooks
            common.writeResult(qbresponse, DateTime.Now.ToString("yyyyMMdd") & "QBXMLResult.txt", False, True)
        Catch e As Exception
            If showMessage Then ' if ShowMessage if true, show Messag
                ' This one error number gets a fixed prompt instead of the error text. qbresponse
                ' is filled with the error text right after, in either case.
                If Err.Number = -2147220458 Then
                    MsgBox(My.Resources.PleaseOpenQuickbooksAndSelectTheAppropriateCompanyFile) ' Issue closing the connection to POS
                Else
                    qbresponse = My.Resources.QuickBooksAccessError + vbCrLf & Err.Description & "(" & Err.Number & ")" ' Any other error
                    MsgBox(qbresponse)
                End If
                qbresponse = My.Resources.QuickBooksAccessError + vbCrLf & Err.Description & "(" & Err.Number & ")"

            End If
            ' The exception message goes to the same dated result file as successful responses, so
            ' failures appear in sequence with normal results.
            common.writeResult(e.Message.ToString(), DateTime.Now.ToString("yyyyMMdd") & "QBXMLResult.txt", False, True)

            ' Beyond the msg box, the below catch throws a QBException
            Dim qbe As New common.QBException
            qbe.QBRequest = requestxml
            qbe.QBResponse = qbresponse
            qbe.QBMessage = Err.Description

            ' Because of this Throw, the Return below runs only on success.
            Throw qbe ' stop executing
        End Try

        Return qbresponse ' return the response

    End Function

    ''' <summary>
    ''' Turns a raw response into a status string. It returns the status message when the first
    ''' response's statusCode is "0", and an empty string when it is not. A response that is not XML
    ''' gives the parser's error text, and a missing message-set root or first child gives a fixed
    ''' invalid-request text. Callers compare the result with "Status OK".
    ''' </summary>
    Public Function ParseResponseXML(ByVal responseXML As String, Optional ByVal viewMsgBox As Boolean = False) As String

        Dim dom As New XmlDocument ' Parse the response to XML doc
        Try
            dom.LoadXml(responseXML)
        Catch e As Exception
            If (viewMsgBox) Then ' if viewMsgBox if true, show message box
                MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Error")
            End If
            ' Inside this Catch, Err mirrors the exception just caught, so Err.Description is the
            ' XmlException message.
            Return Err.Description
        End Try
        Dim respnode As XmlElement

        Dim msgsRsPath As String = "//QBXMLMsgsRs" ' Response of Quickbooks to QBD Requests
        If qbType = "QBPOS" Then ' If QBPOS, the response will be "QBPOSXMLMsgsRs"
            msgsRsPath = "//QBPOSXMLMsgsRs" ' Response of Quickbooks to QBPOS Requests
        End If

        ' The // path finds the message-set element at any depth, so the QBXML or QBPOSXML wrapper
        ' around it does not have to be named.
        respnode = dom.SelectSingleNode(msgsRsPath)
        If respnode Is Nothing Then ' invalid request. Maybe customer sets limited permission preventing request processing ?
            RaiseEvent QBEvent("InvalidQBXML Request: " & responseXML)
            Return "Somehow invalid QXBML request"
        End If

        ' Only the first child is read. In a batch such as GetLastTransactions or
        ' addAnetAuthField, the first response alone decides the returned status.
        Dim retnode As XmlNode = respnode.FirstChild

        If retnode Is Nothing Then
            RaiseEvent QBEvent("InvalidQBXML Request: " & responseXML)
            Return "Somehow invalid QXBML request" ' invalid request. Maybe customer sets limited permission preventing request processing ?
        End If

        Dim attriblist As XmlNamedNodeMap ' attributes of the response
        Dim status, severity, msg As String

        attriblist = retnode.Attributes 'Bring attributes
        ' If the response element lacks any of the three attributes, GetNamedItem returns Nothing
        ' and .Value throws a NullReferenceException. This method does not catch it, so it reaches
        ' the caller.
        status = attriblist.GetNamedItem("statusCode").Value 'Status code (0= ok)
        severity = attriblist.GetNamedItem("statusSeverity").Value 'severity of response
        msg = attriblist.GetNamedItem("statusMessage").Value 'msg associated with response

        ' Example: statusCode "0" with statusMessage "Status OK" returns "Status OK". Any other
        ' code, such as "1", raises QBEvent with its message and returns an empty string, which
        ' callers then see as not equal to "Status OK".
        If status <> "0" Then  ' if status code is not 0, something went wrong as reported  
            RaiseEvent QBEvent(msg)
            Return ""
        End If

        Return msg ' Good, return the msg

    End Function

    ''' <summary>
    ''' Opens a point-of-sale session and sets up requestHeader, qbType and QBInfo for it. It
    ''' returns True at once when a ticket already exists, so the processor object is replaced only
    ''' when no session is open. On failure it shows the error, returns False and closes whatever
    ''' was opened.
    ''' </summary>
    Public Function openConnectionPOS(Optional ByVal qbfilename As String = "") As Boolean
        If Len(ticket) > 0 Then Return True
        ' Existing QAutomator Code
        Dim myticket As String
        qbXMLRP = New QBPOSXMLRPLib.RequestProcessorClass ' This will be set to QBD at some point in code
        Try

            qbXMLRP.OpenConnection("QMerchant", "QMerchant 2 POS")
            myticket = ""
            ' BeginSession receives an empty string. The ticket it returns is what every later
            ' ProcessRequest and EndSession call uses.
            ticket = qbXMLRP.BeginSession(myticket)

            ' Please find out the highest compatible version with Quickbooks
            VersionSupportedArray = qbXMLRP.QBPOSXMLVersionsForSession(ticket)

            ' UBound gives the last index, so the last entry of the list becomes the version
            ' written into the header.
            highversion = VersionSupportedArray(UBound(VersionSupportedArray))

            ' here we get the additional first line of the request after the query
            requestHeader = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf
            requestHeader &= "<?qbposxml version=""" & highversion & """?>" & vbCrLf

            qbType = "QBPOS" '05/07/2008
            QBInfo = qbType & "V" & qbXMLRP.MajorVersion & "." & qbXMLRP.MinorVersion
            QBInfo &= "R" & qbXMLRP.ReleaseLevel & "." & qbXMLRP.ReleaseNumber
            ' Assigning to the function name sets the return value. Execution still runs to End
            ' Function, so the result stays True unless the Catch runs.
            openConnectionPOS = True
        Catch e As Exception
            MsgBox(e.Message.ToString, MsgBoxStyle.OkOnly, My.Resources.QuickBooksAccessError)
            openConnectionPOS = False
            ' Len of an empty or Nothing ticket is 0. This branch covers failures before
            ' BeginSession returned, where there is no session to end, so only the connection is
            ' closed.
            If Len(ticket) = 0 Then
                qbXMLRP.CloseConnection()
            Else
                closeConnection("POS Problem " & e.Message.ToString)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Routes to the open method for the current qbType. For any other value neither branch runs,
    ''' and the function returns its default, False, without connecting.
    ''' </summary>
    Public Function openConnection(Optional ByVal qbfilename As String = "") As Boolean
        ' determine which way to go
        If qbType = "QBPOS" Then
            Return openConnectionPOS(qbfilename)
        ElseIf qbType = "QBD" Then
            Return openConnectionQBD(qbfilename)
        End If

    End Function

    ''' <summary>
    ''' Opens a desktop session, passing qbfilename to BeginSession with the do-not-care file mode.
    ''' On success it builds the header and QBInfo, stops any pending retry timer, raises QBEvent
    ''' and logs. On failure it either arms the ten-second retry or shows the error and closes, then
    ''' logs and returns False.
    ''' </summary>
    Public Function openConnectionQBD(Optional ByVal qbfilename As String = "") As Boolean
        If Len(ticket) > 0 Then Return True
        ' Existing QAutomator Code

        qbXMLRP = New QBXMLRP2Lib.RequestProcessor2Class ' This will be set to QBD at some point in code
        Try
            qbXMLRP.OpenConnection("QAutomationM", "QMerchant 2") ' Still need to do this even though BeginSession is blank
            ticket = qbXMLRP.BeginSession(qbfilename, QBXMLRP2Lib.QBFileMode.qbFileOpenDoNotCare)  ' WarkAround Code or just ""
            ' Changed the method from ConnectionString to "BeginSession" with (ApplicationID, AppName, FileName or ticket:String, QBFileMode FileMode: enum )

            ' Please find out the highest compatible version with Quickbooks
            VersionSupportedArray = qbXMLRP.QBXMLVersionsForSession(ticket)
            highversion = VersionSupportedArray(UBound(VersionSupportedArray))

            ' here we get the additional first line of the request after the query
            requestHeader = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf
            If highversion = "4.1" Then highversion = "4.0" ' fix up as there is no 4.1 DTD
            ' Val reads only the leading number, which decides the header form. "1.1" gives 1.1
            ' and takes the DOCTYPE line, while "2.0" and "13.0" take the qbxml processing
            ' instruction. A prefixed string such as "CA3.0" gives 0 and also takes the processing
            ' instruction.
            If Val(highversion) < 2 And Val(highversion) > 0 Then
                requestHeader += "<!DOCTYPE QBXML PUBLIC '-//INTUIT//DTD QBXML QBD " & highversion & "//EN' 'http://developer.intuit.com'>" & vbCrLf
            Else
                requestHeader += "<?qbxml version=""" & highversion & """ ?>" & vbCrLf
            End If

            ' Overwrites qbType so that ParseResponseXML and the other branches match the product
            ' actually connected.
            qbType = "QBD"

            QBInfo = qbType & highversion & "V" & qbXMLRP.MajorVersion & "." & qbXMLRP.MinorVersion
            QBInfo &= "R" & qbXMLRP.ReleaseLevel & "." & qbXMLRP.ReleaseNumber

            ' disable the timer
            qbtimer.Enabled = False
            ' Listeners receive the fixed text "QBDConnected" rather than QBInfo. The details go
            ' to the log on the next line.
            RaiseEvent QBEvent("QBDConnected")
            common.writeCommentToCurrentLog("QuickBooks connected. " & QBInfo)
            Return True
        Catch e As Exception
            Dim lastArg As String ' noauto login
            Dim cmd() As String ' noauto login

            ' Sets the result early. Both branches below still end in Return False.
            openConnectionQBD = False

            lastArg = String.Empty

            cmd = Environment.GetCommandLineArgs()
            ' If no argument matches, lastArg ends up holding the last argument, which then fails the
            ' test below. The first entry is the program path itself.
            For Each arg As String In cmd
                lastArg = arg
                ' Example: arguments {program path, "autologin"} stop the loop at the second entry
                ' and match after ToUpper. Arguments {program path, "x"} leave lastArg as "x" and
                ' lead to the message-box branch.
                If lastArg.ToUpper = "AUTOLOGIN" Then Exit For
            Next

            ' The retry path needs both the AUTOLOGIN argument and one of these three error
            ' numbers. Any other error, or no such argument, shows the message box and stops the
            ' timer, so retrying ends at the first error outside this set.
            If lastArg.ToUpper = "AUTOLOGIN" And (Err.Number = -2147220472 Or Err.Number = -2147220457 Or Err.Number = -2147220458) Then
                ' What was opened is closed; the retry opens a new connection.
                If Len(ticket) = 0 Then qbXMLRP.CloseConnection() Else closeConnection("QBD Retry " & e.Message.ToString)
                ' Interval is in milliseconds, so the retry runs ten seconds later. Tag carries
                ' the company file name to qbtimer_Tick, which passes it back into this method.
                qbtimer.Interval = 10000
                qbtimer.Enabled = True
                qbtimer.Tag = qbfilename
                ' A public flag other code can read to know a retry is pending. qbtimer_Tick
                ' resets it before each attempt.
                qbTimerStarted = True
            Else ' changed generic condition to normal
                MsgBox(e.Message.ToString, MsgBoxStyle.OkOnly, My.Resources.QuickBooksAccessError)
                qbtimer.Enabled = False
                If Len(ticket) = 0 Then
                    qbXMLRP.CloseConnection()
                Else
                    closeConnection("QBD Problem " & e.Message.ToString)
                End If
            End If

            ' Written for both branches, with the error number appended straight after the message
            ' and no separator.
            common.writeCommentToCurrentLog("QuickBooks exception. " & e.Message.ToString & Err.Number.ToString)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Ends the session, then the connection, and ignores any error. If EndSession throws, the
    ''' CloseConnection call in the same Try is skipped. The timer is disabled and the ticket
    ''' emptied afterwards in every case, which makes the next open call start over. reason only
    ''' goes to the log.
    ''' </summary>
    Public Sub closeConnection(ByVal reason As String) ' QBXMLRP2 version. Remember to use the correct CloseConnection method that came with your RQMultiProcessor object.
        Try
            qbXMLRP.EndSession(ticket)
            ' Added for QBD
            qbXMLRP.CloseConnection()
        Catch ex As Exception
        End Try
        qbtimer.Enabled = False
        ticket = ""
        common.writeCommentToCurrentLog("QuickBooks disconnected. " & reason)
    End Sub

    ''' <summary>
    ''' Asks the current processor for its server list. Any exception, including a call on Nothing
    ''' or on a processor without this member, yields an empty string.
    ''' </summary>
    Public Function getPOSServers() As String
        Dim servers As String = String.Empty
        Try
            servers = qbXMLRP.POSServers(False)
        Catch ex As Exception
            ' ignore possible error, most common because Revolution is missing
        End Try
        Return servers
    End Function

    ' Subscription for event notefication
    Public Sub subscribe()
        ' Registers this application for data events and for the company-file close event. The
        ' data events are adds, modifications and deletions of sales receipts, payments, credit
        ' memos and invoices, delivered to a COM handler by ProgID. qbXMLRP must already be a
        ' desktop processor, because the subscription versions are read from it. The request is
        ' sent outside any session, and addAnetAuthField then opens a new session.
        Dim doc As New XmlDocument
        Dim rootnode As XmlElement, qbxmlsubscription As XmlElement, docsubscriptionadd As XmlElement
        rootnode = doc.CreateElement("QBXML")
        doc.AppendChild(rootnode)
        Dim subscribeNode As XmlElement = doc.CreateElement("QBXMLSubscriptionMsgsRq")
        rootnode.AppendChild(subscribeNode)
        docsubscriptionadd = doc.CreateElement("DataEventSubscriptionAddRq")
        subscribeNode.AppendChild(docsubscriptionadd)

        qbxmlsubscription = doc.CreateElement("DataEventSubscriptionAdd")
        docsubscriptionadd.AppendChild(qbxmlsubscription)

        ' The same subscriber ID is used in the UI subscription below, and as the OwnerID of the
        ' application's custom fields and of the owner-filtered queries in this class.
        common.AddSimpleElement(doc, qbxmlsubscription, "SubscriberID", "{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}")

        Dim docCOMCallbackInfo As XmlElement = doc.CreateElement("COMCallbackInfo")
        qbxmlsubscription.AppendChild(docCOMCallbackInfo)

        common.AddSimpleElement(doc, docCOMCallbackInfo, "AppName", "QBAMerchant")
        common.AddSimpleElement(doc, docCOMCallbackInfo, "ProgID", "QBAMerchantHandler.EventHandler")

        common.AddSimpleElement(doc, qbxmlsubscription, "DeliveryPolicy", "DeliverAlways")

        Dim supportedVersions() As String
        Try
            ' Read as a property of the late-bound processor. An error here ends the method before
            ' anything is sent.
            supportedVersions = qbXMLRP.QBXMLVersionsForSubscription
        Catch ex As Exception
            MsgBox(My.Resources.YourQuickbooksVersionDoesNotSupportGarvoLor + vbCrLf + ex.Message.ToString + vbCrLf + Me.QBInfo)
            RaiseEvent QBEvent("Your Quickbooks version does not support QMerchant." + vbCrLf + ex.Message.ToString + vbCrLf + Me.QBInfo)
            Exit Sub
        End Try

        ' The last entry of the list becomes the version in the header built below.
        Dim subscriptionVersion As String = supportedVersions(UBound(supportedVersions))

        Dim i As Integer
        Dim ownEventsSupported As Boolean = False
        For i = LBound(supportedVersions) To UBound(supportedVersions)

            ' An exact string match. The flag is set when any entry equals one of these three
            ' strings, and the loop visits every entry, so the entry's position in the list does
            ' not matter.
            If supportedVersions(i) = "4.0" Or supportedVersions(i) = "CA4.0" Or supportedVersions(i) = "UK4.0" Then
                ownEventsSupported = True
            End If
        Next
        If ownEventsSupported Then ' version 4.0 or higher
            ' Appended after DeliveryPolicy and before TxnEventSubscription. qbXML checks child
            ' order against its schema, so the position of each append matters.
            common.AddSimpleElement(doc, qbxmlsubscription, "DeliverOwnEvents", "false")
        End If

        Dim docTxnEventSubscription As XmlElement = doc.CreateElement("TxnEventSubscription")
        qbxmlsubscription.AppendChild(docTxnEventSubscription)

        ' Repeating TxnEventType adds one element per type. The three operations below apply to
        ' all four types.
        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventType", "SalesReceipt")
        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventType", "ReceivePayment")
        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventType", "CreditMemo")
        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventType", "Invoice")

        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventOperation", "Add")
        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventOperation", "Modify")
        common.AddSimpleElement(doc, docTxnEventSubscription, "TxnEventOperation", "Delete")

        'CompanyFileEventsubscription
        Dim docUIeventsubscriptionadd As XmlElement = doc.CreateElement("UIEventSubscriptionAddRq")
        ' This second request sits in the same QBXMLSubscriptionMsgsRq as the data-event request,
        ' so one ProcessSubscription call registers both.
        subscribeNode.AppendChild(docUIeventsubscriptionadd)
        Dim docCompanyFileEventsubscriptionadd As XmlElement = doc.CreateElement("UIEventSubscriptionAdd")
        docUIeventsubscriptionadd.AppendChild(docCompanyFileEventsubscriptionadd)

        common.AddSimpleElement(doc, docCompanyFileEventsubscriptionadd, "SubscriberID", "{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}")
        Dim docCOMCallbackInfoCF As XmlElement = doc.CreateElement("COMCallbackInfo")
        docCompanyFileEventsubscriptionadd.AppendChild(docCOMCallbackInfoCF)
        common.AddSimpleElement(doc, docCOMCallbackInfoCF, "AppName", "QBAMerchant")
        common.AddSimpleElement(doc, docCOMCallbackInfoCF, "ProgID", "QBAMerchantHandler.EventHandler")
        common.AddSimpleElement(doc, docCompanyFileEventsubscriptionadd, "DeliveryPolicy", "DeliverAlways")
        Dim docCompanyFileEventSubs As XmlElement = doc.CreateElement("CompanyFileEventSubscription")
        docCompanyFileEventsubscriptionadd.AppendChild(docCompanyFileEventSubs)

        ' Only the Close operation on the company file is subscribed.
        common.AddSimpleElement(doc, docCompanyFileEventSubs, "CompanyFileEventOperation", "Close")

        ' Built by hand instead of with requestHeader, because ProcessSubscription is called directly
        ' and never goes through sendQBRequest. The version is the last entry of
        ' QBXMLVersionsForSubscription.
        Dim s As String = "<?xml version=""1.0""?>" + vbCrLf + "<?qbxml version=""" + subscriptionVersion + """?>" + vbCrLf + doc.InnerXml

        Try
            ' Ends the current session and clears the ticket, so the later addAnetAuthField call
            ' has to open a fresh session through sendQBRequest.
            closeConnection("Close before subscription")
            ' We should check supported versions. If the XML exceeds the current version supported, this will throw an exception
            qbXMLRP.OpenConnection("", "QMerchant")

            ' ProcessSubscription takes the XML alone with no ticket, so no BeginSession is
            ' needed. Its result text is shown and written to Subscription.txt.
            Dim tmp As String = qbXMLRP.ProcessSubscription(s)


            MsgBox(tmp, MsgBoxStyle.OkOnly, My.Resources.SubscribeComplete)
            ' the variable tmp has the result of subscription
            common.writeResult(tmp, "Subscription.txt", False, True)
        Catch ex As Exception
            MsgBox(My.Resources.UnexpectedErrorFromQuickBooks & ex.Message.ToString)
        Finally
            ' Runs after success and failure alike, closing the connection opened above. The
            ' ticket is already empty from closeConnection.
            qbXMLRP.CloseConnection()
        End Try

        Try ' Add the Authorization.net fields
            ' Any exception is swallowed. The call goes through sendQBRequest, which opens a new
            ' session because the ticket was cleared above.
            addAnetAuthField()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Looks up one sales receipt by TxnID, with its line items and the custom-field values of
    ''' owner 0 and of the application's owner ID. A thrown QBException leaves resp empty,
    ''' LoadXml("") then throws and is caught too, and the caller receives an XmlDocument with no
    ''' DocumentElement. txid is concatenated without escaping, so it must contain no XML markup
    ''' characters.
    ''' </summary>
    Public Function getSalesReceipt(ByVal txid As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<SalesReceiptQueryRq requestID='1'><TxnID>" & txid & "</TxnID>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>" ' ID
        req &= "<OwnerID>0</OwnerID>"
        req &= "</SalesReceiptQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            ' The status string goes no further. The call still raises QBEvent when QuickBooks
            ' reports an error.
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function

    ''' <summary>
    ''' Same pattern as getSalesReceipt for an invoice. On any failure an empty XmlDocument comes
    ''' back.
    ''' </summary>
    Public Function getInvoice(ByVal txid As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<InvoiceQueryRq requestID='1'><TxnID>" & txid & "</TxnID>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>" ' ID
        req &= "<OwnerID>0</OwnerID>"
        req &= "</InvoiceQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function


    ''' <summary>
    ''' Returns every invoice that is not fully paid, with line items and linked transactions such
    ''' as applied payments. No OwnerID is requested, so custom-field values are not included.
    ''' </summary>
    Public Function queryInvoices() As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<InvoiceQueryRq requestID='1'>"
        req &= "<PaidStatus>NotPaidOnly</PaidStatus>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"

        req &= "<IncludeLinkedTxns>1</IncludeLinkedTxns>"

        req &= "</InvoiceQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function

    ''' <summary>
    ''' Same pattern as getSalesReceipt for a credit memo, with custom fields of both owners.
    ''' </summary>
    Public Function getCreditMemo(ByVal txid As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<CreditMemoQueryRq requestID='1'><TxnID>" & txid & "</TxnID>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>" ' ID
        req &= "<OwnerID>0</OwnerID>"
        req &= "</CreditMemoQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function
    ''' <summary>
    ''' Trims the ID before use, unlike getSalesReceipt, getInvoice and getCreditMemo, so
    ''' surrounding spaces in txid do not reach the request.
    ''' </summary>
    Public Function getReceivePayment(ByVal txid As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<ReceivePaymentQueryRq requestID='1'>"
        req &= "<TxnID>" & txid.Trim & "</TxnID>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>" ' ID
        req &= "<OwnerID>0</OwnerID>"
        req &= "</ReceivePaymentQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function

    ''' <summary>
    ''' TransactionQueryRq takes only the trimmed TxnID, with no line items or custom fields, and
    ''' answers with a transaction summary of whatever type the ID belongs to.
    ''' </summary>
    Public Function getTransaction(ByVal txid As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<TransactionQueryRq requestID='1'><TxnID>" & txid.Trim & "</TxnID>"
        req &= "</TransactionQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function
    ''' <summary>
    ''' Returns the payment method names as one comma-joined string, or an empty string when the
    ''' request throws.
    ''' </summary>
    Public Function getPaymentMethods() As String

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<PaymentMethodQueryRq requestID='1'>"
        req &= "</PaymentMethodQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String
        Dim msg As String

        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
            ' A thrown send or status parse ends here with an empty list rather than parsing an
            ' empty response.
            Return ""
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Dim node As XmlElement
        ' //Name matches every Name element in the response at any depth.
        Dim list As XmlNodeList = doc.SelectNodes("//Name")
        Dim final As String = ""
        For Each node In list
            ' Example: names "Cash" and "Check" produce "Cash,Check," with a trailing comma. No
            ' names produce an empty string.
            final &= node.InnerText & ","
        Next

        Return final

    End Function
    ''' <summary>
    ''' Asks QuickBooks to open a transaction form in its own window. "MOD" shows the existing
    ''' transaction txid of type txtype for editing, and "ADD" opens a blank form of that type. Any
    ''' other mode sends an empty message set.
    ''' </summary>
    Public Function showTransaction(ByVal txid As String, ByVal txtype As String, ByVal mode As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        If mode = "MOD" Then
            req &= "<TxnDisplayModRq requestID='1'><TxnDisplayModType>" & txtype & "</TxnDisplayModType>" ' ID
            req &= "<TxnID>" & txid & "</TxnID>"
            req &= "</TxnDisplayModRq>"
        ElseIf mode = "ADD" Then
            req &= "<TxnDisplayAddRq requestID='1'><TxnDisplayAddType>" & txtype & "</TxnDisplayAddType>" ' ID
            req &= "</TxnDisplayAddRq>"
        End If
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try
        Return doc
    End Function

    ''' <summary>
    ''' The two catches, QBException first and Exception second, both do nothing. The result is the
    ''' same as in the single-catch methods: an empty document on failure.
    ''' </summary>
    Public Function getCompany() As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<CompanyQueryRq requestID='1'>"
        req &= "</CompanyQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function


    ''' <summary>
    ''' The same host query that InitMerchantApplication sends, returned here as a document instead
    ''' of being examined.
    ''' </summary>
    Public Function getHost() As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"

        req &= "<HostQueryRq requestID='1'></HostQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function

    ''' <summary>
    ''' Looks up a customer by ListID with owner-0 custom fields only. Fields owned by the
    ''' application's owner ID, such as Q_CCNumber, are not returned.
    ''' </summary>
    Public Function getCustomer(ByVal id As String) As XmlDocument

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<CustomerQueryRq requestID='1'><ListID>" & id & "</ListID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</CustomerQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function
    ''' <summary>
    ''' Modifies a customer using the ListID and EditSequence from an earlier query result and the
    ''' caller's element. QuickBooks accepts a modification only with the current EditSequence, so
    ''' custXml must be up to date. Both lookups run outside any Try, so a missing node throws on
    ''' .InnerText to the caller.
    ''' </summary>
    Public Function updateCustomerPayment(ByVal custXml As XmlDocument, ByVal payXml As XmlElement) As XmlDocument
        Dim listid As String
        Dim edit As String
        Dim node As XmlNode = custXml.SelectSingleNode("//ListID")
        listid = node.InnerText
        node = custXml.SelectSingleNode("//EditSequence")
        edit = node.InnerText

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<CustomerModRq requestID='1'><CustomerMod>"
        req &= "<ListID>" & listid & "</ListID>"
        req &= "<EditSequence>" & edit & "</EditSequence>"
        ' payXml is serialized with its own tag, so it must be an element that CustomerMod accepts
        ' directly after EditSequence.
        req &= payXml.OuterXml
        req &= "</CustomerMod>"
        req &= "</CustomerModRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc


    End Function

    Public Sub createReceivePayment(ByVal objXml As XmlDocument, ByVal authcode As String, ByVal transid As String)


    End Sub

    ''' <summary>
    ''' Deletes the transaction described in objXml, but only when it contains a SalesReceiptRet.
    ''' For any other document it returns Nothing without sending. The TxnID, the first in document
    ''' order, is read before the type check, so a document without one throws there.
    ''' </summary>
    Public Function deleteTransaction(ByVal objXml As XmlDocument) As XmlDocument
        Dim xmlnode As XmlNode = objXml.SelectSingleNode("//TxnID")
        Dim txid As String
        Dim txtype As String
        txid = xmlnode.InnerText
        xmlnode = objXml.SelectSingleNode("//SalesReceiptRet")
        If Not xmlnode Is Nothing Then
            txtype = "SalesReceipt"
        Else
            Return Nothing
        End If

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<TxnDelRq requestID='1'>"
        req &= "<TxnDelType>" & txtype & "</TxnDelType>"
        req &= "<TxnID>" & txid & "</TxnID>"
        req &= "</TxnDelRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
            ' ParseResponseXML returns an empty string for a QuickBooks error status, and that
            ' empty string also reaches this message box.
            If msg <> "Status OK" Then
                MsgBox(msg, MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function



    ''' <summary>
    ''' Stores the transaction ID, authorization code and amount in custom fields of the transaction
    ''' in objxml. For point of sale the amount is the first Total. For desktop it is
    ''' BalanceRemaining on invoices and TotalAmount otherwise, and each invoice listed under
    ''' AppliedToTxnRet gets the same fields and amount. Any exception, such as a missing amount
    ''' node, is logged and the remaining calls are skipped.
    ''' </summary>
    Public Sub updateTransactionField(ByVal objxml As XmlDocument, ByVal authcode As String, ByVal transid As String, ByVal txtype As String, ByVal eventOP As String)

        Dim xmlnode As XmlNode = objxml.SelectSingleNode("//TxnID")
        Dim amount As String = String.Empty

        Try
            Select Case qbType
                Case "QBPOS"

                    amount = objxml.SelectSingleNode("//Total").InnerText
                    modPOSAnetAuthField(transid, authcode, txtype, xmlnode.InnerText, eventOP, amount)

                Case "QBD"
                    If txtype = "Invoice" Then
                        amount = objxml.SelectSingleNode("//BalanceRemaining").InnerText
                    Else
                        amount = objxml.SelectSingleNode("//TotalAmount").InnerText
                    End If

                    modAnetAuthField(transid, authcode, txtype, xmlnode.InnerText, eventOP, amount)

                    ' Example: a ReceivePayment applied to two invoices stamps the payment under
                    ' the caller's txtype, then each of the two invoice TxnIDs under type Invoice.
                    ' All three carry the payment's TotalAmount.
                    Dim xnList As XmlNodeList = objxml.SelectNodes("//AppliedToTxnRet/TxnID")

                    ' xmlnode is reused as the loop variable. The main transaction's ID was
                    ' already passed in the call above.
                    For Each xmlnode In xnList
                        modAnetAuthField(transid, authcode, "Invoice", xmlnode.InnerText, eventOP, amount)
                    Next
            End Select
        Catch ex As Exception
            common.writeCommentToCurrentLog(ex.Message.ToString & " " & ex.StackTrace.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Writes recurring-billing values into a desktop transaction's custom fields. The amount comes
    ''' from the first BalanceRemaining, so objxml needs that element, and without it the
    ''' NullReferenceException is logged. Point of sale does nothing.
    ''' </summary>
    Public Sub updateARBField(ByVal objxml As XmlDocument, ByVal arbRate As String, ByVal arbIntv As String, ByVal arbMaxOcc As String, ByVal subscrID As String, ByVal txtype As String, ByVal eventOP As String)

        Dim xmlnode As XmlNode = objxml.SelectSingleNode("//TxnID")
        Dim amount As String = String.Empty

        Try
            Select Case qbType
                Case "QBPOS"
                    ' no ARB field for now

                Case "QBD"
                    amount = objxml.SelectSingleNode("//BalanceRemaining").InnerText
                    modAnetARBField(arbRate, arbIntv, arbMaxOcc, subscrID, txtype, xmlnode.InnerText, eventOP, amount)

            End Select
        Catch ex As Exception
            common.writeCommentToCurrentLog(ex.Message.ToString & " " & ex.StackTrace.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on txtype. Types other than the two listed do nothing.
    ''' </summary>
    Public Sub modTransaction(ByVal objxml As XmlDocument, ByVal authcode As String, ByVal transid As String, ByVal txtype As String)

        Select Case txtype

            Case "SalesReceipt"
                updateSalesReceipt(objxml)
            Case "ReceivePayment"
                updateReceivePayment(objxml)
        End Select

    End Sub


    Public Sub updateReceivePayment(ByVal srXml As XmlDocument)

    End Sub

    ' Create ReceivePayment for invoice
    Public Sub createReceivePaymentForInvoice(ByVal invoice As XmlDocument, ByVal amount As String, ByVal authcode As String, ByVal transID As String, ByVal txtype As String, ByVal eventOP As String)

        ' Records a payment for the invoice in the given document, dated today and for the given
        ' amount, then stamps the new payment and the invoice with the payment custom fields. The
        ' three lookups run outside any Try. An invoice document missing RefNumber,
        ' CustomerRef/ListID or InvoiceRet/TxnID throws to the caller before anything is sent.
        Dim refnumberxml As XmlNode = invoice.SelectSingleNode("//InvoiceRet/RefNumber")
        Dim customerxml As XmlNode = invoice.SelectSingleNode("//CustomerRef/ListID")
        Dim txIDxml As XmlNode = invoice.SelectSingleNode("//InvoiceRet/TxnID")

        Dim request As String = String.Empty
        request &= "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        request &= "<ReceivePaymentAddRq requestID='1'><ReceivePaymentAdd>"
        request &= "<CustomerRef><ListID>" & customerxml.InnerText & "</ListID></CustomerRef>"
        ' Today's local date in yyyy-MM-dd form, the date format qbXML uses.
        request &= "<TxnDate>" & DateTime.Today.ToString("yyyy-MM-dd") & "</TxnDate>"
        ' The payment takes the invoice's RefNumber rather than a number of its own.
        request &= "<RefNumber>" & refnumberxml.InnerText & "</RefNumber>"

        ' Two decimals with a leading zero and no thousands separator: "12.5" becomes "12.50",
        ' ".5" becomes "0.50" and "1250" becomes "1250.00". The Memo below keeps the amount
        ' exactly as passed.
        request &= "<TotalAmount>" & FormatNumber(amount, 2, TriState.True, TriState.UseDefault, TriState.False) & "</TotalAmount>"
        ' Example: transID "123", authcode "AB1" and amount "10.5" give the memo "123/AB1/10.5".
        ' This is the same slash-joined layout that modAnetAuthField writes into Q_Authorization.
        request &= "<Memo>" & transID & "/" & authcode & "/" & amount & "</Memo>"

        request &= "<AppliedToTxnAdd>"
        request &= "<TxnID>" & txIDxml.InnerText & "</TxnID>"
        request &= "<PaymentAmount>" & FormatNumber(amount, 2, TriState.True, TriState.UseDefault, TriState.False) & "</PaymentAmount>"
        request &= "</AppliedToTxnAdd>"

        request &= "</ReceivePaymentAdd></ReceivePaymentAddRq>"
        request &= "</QBXMLMsgsRq></QBXML>"

        Dim response As String = String.Empty
        Dim msg As String = String.Empty
        Try
            response = sendQBRequest(request)
            msg = ParseResponseXML(response)
        Catch ex As Exception
        End Try

        ' Also reached when sendQBRequest threw, because msg is then still empty. In that case
        ' nothing further is attempted.
        If msg <> "Status OK" Then
            MsgBox(msg, MsgBoxStyle.Critical)
            Exit Sub
        End If

        Try
            Dim rcpayXml As New XmlDocument
            rcpayXml.LoadXml(response)
            ' The add response holds a ReceivePaymentRet whose AppliedToTxnRet lists the invoice.
            ' updateTransactionField therefore stamps the payment with the response's TotalAmount
            ' and, through that list, the invoice too.
            updateTransactionField(rcpayXml, authcode, transID, "ReceivePayment", eventOP)
        Catch ex As Exception
            common.writeCommentToCurrentLog("Cannot create custom fields to rpm " & ex.Message.ToString)
        End Try

    End Sub
    ' no need to update invoice
    Public Sub modifyARBInvoice(ByVal invoice As XmlDocument)

    End Sub

    ' Not used at the moment. Originally designed to update SR if it goes into AR
    Public Sub updateSalesReceipt(ByVal srXml As XmlDocument)
        ' Recreates a sales receipt from its query result, then deletes the original. The clone
        ' drops the fields QuickBooks fills in itself (IDs, times, edit sequence, number and
        ' computed totals) and its line IDs. Ret element names become Add names so the text fits a
        ' SalesReceiptAdd request. The delete runs only after the add reports "Status OK", so on
        ' failure the original stays in place.
        Dim clonenode As XmlElement
        clonenode = CType(srXml.SelectSingleNode("//SalesReceiptRet").CloneNode(True), XmlElement)
        clonenode.RemoveChild(clonenode.SelectSingleNode("//TxnID"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//TimeCreated"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//TimeModified"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//EditSequence"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//TxnNumber"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//Subtotal"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//SalesTaxPercentage"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//SalesTaxTotal"))
        clonenode.RemoveChild(clonenode.SelectSingleNode("//TotalAmount"))

        Dim node As XmlElement
        ' Line IDs identify existing lines, and an add request creates new lines, so every
        ' TxnLineID found is removed.
        Dim list As XmlNodeList = clonenode.SelectNodes("//TxnLineID")
        For Each node In list
            node.ParentNode.RemoveChild(node)
        Next

        Dim req As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        req &= "<SalesReceiptAddRq requestID='1'><SalesReceiptAdd>" & clonenode.InnerXml
        req &= "</SalesReceiptAdd></SalesReceiptAddRq>"
        req &= "</QBXMLMsgsRq></QBXML>"
        ' String replacement renames both opening and closing tags. The line-group name needs its
        ' own Replace because "SalesReceiptLineRet" does not occur inside
        ' "SalesReceiptLineGroupRet".
        req = req.Replace("SalesReceiptLineRet", "SalesReceiptLineAdd")
        req = req.Replace("SalesReceiptLineGroupRet", "SalesReceiptLineGroupAdd")

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        If msg <> "Status OK" Then
            MsgBox(msg, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' deleteTransaction reads the original document, which still has its TxnID and
        ' SalesReceiptRet because only the clone was edited.
        deleteTransaction(srXml)
    End Sub

    ''' <summary>
    ''' Defines three point-of-sale custom fields in one request. Q_Authorization is defined under
    ''' owner 0 for customers and sales receipts, and Q_AuthCode and Q_TransID under the
    ''' application's owner ID for sales receipts. With continueOnError, a definition that already
    ''' exists fails on its own and the others are still processed.
    ''' </summary>
    Public Sub addPOSAnetAuthField()
        Dim request As String = "<QBPOSXML><QBPOSXMLMsgsRq onError=""continueOnError"">"
        request &= "<DataExtDefAddRq requestID=""1"">"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_Authorization</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>Customer</AssignToObject>"
        request &= "<AssignToObject>SalesReceipt</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID=""2"">"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_AuthCode</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>SalesReceipt</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID=""3"">"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_TransID</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>SalesReceipt</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"
        request &= "</QBPOSXMLMsgsRq></QBPOSXML>"

        Dim resp As String
        Dim msg As String
        Try
            resp = sendQBRequest(request)
            msg = ParseResponseXML(resp)
            ' The response goes to the same Subscription.txt used by subscribe. Exceptions,
            ' including QBException, are ignored.
            common.writeResult(resp, "Subscription.txt", False, True)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Defines the desktop custom fields and list entries in one batch of nine requests. Four
    ''' owner-0 customer fields come first: Q_Authorization and three recurring-billing fields.
    ''' Q_CCNumber for customers, and Q_AuthCode and Q_TransID for four transaction types, go under
    ''' the application's owner ID. A standard term and a payment method, both named "Recurring
    ''' Billing", complete the batch. Request IDs are out of order, but each response echoes its own
    ''' requestID.
    ''' </summary>
    Public Sub addAnetAuthField()

        Dim request As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        request &= "<DataExtDefAddRq requestID='1'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_Authorization</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>Customer</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID='4'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_RB_Rate</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>Customer</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID='5'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_RB_Intv</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>Customer</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID='6'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_RB_Occ</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>Customer</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID='2'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_CCNumber</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>Customer</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID='3'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_AuthCode</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>SalesReceipt</AssignToObject>"
        request &= "<AssignToObject>ReceivePayment</AssignToObject>"
        request &= "<AssignToObject>CreditMemo</AssignToObject>"
        request &= "<AssignToObject>Invoice</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        request &= "<DataExtDefAddRq requestID='7'>"
        request &= "<DataExtDefAdd>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_TransID</DataExtName>"
        request &= "<DataExtType>STR255TYPE</DataExtType>"
        request &= "<AssignToObject>SalesReceipt</AssignToObject>"
        request &= "<AssignToObject>ReceivePayment</AssignToObject>"
        request &= "<AssignToObject>CreditMemo</AssignToObject>"
        request &= "<AssignToObject>Invoice</AssignToObject>"
        request &= "</DataExtDefAdd>"
        request &= "</DataExtDefAddRq>"

        ' Add Standard Terms
        request &= "<StandardTermsAddRq requestID='8'>"
        request &= "<StandardTermsAdd>"
        request &= "<Name>Recurring Billing</Name>"
        request &= "</StandardTermsAdd>"
        request &= "</StandardTermsAddRq>"

        ' Add PaymentMethod
        request &= "<PaymentMethodAddRq requestID='9'>"
        request &= "<PaymentMethodAdd>"
        request &= "<Name>Recurring Billing</Name>"
        request &= "</PaymentMethodAdd>"
        request &= "</PaymentMethodAddRq>"


        request &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String
        Dim msg As String
        Try
            resp = sendQBRequest(request)
            msg = ParseResponseXML(resp)
            common.writeResult(resp, "Subscription.txt", False, True)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

    End Sub



    ''' <summary>
    ''' Writes three point-of-sale custom field values for the record txnid: Q_Authorization as
    ''' "transID/authcode/amount", plus Q_AuthCode and Q_TransID. The record is addressed through
    ''' ListObjRef, with exttype as its list type.
    ''' </summary>
    Public Sub modPOSAnetAuthField(ByVal transID As String, ByVal authcode As String, ByVal exttype As String, ByVal txnid As String, ByVal eventOP As String, ByVal amount As String)

        Dim request As String = "<QBPOSXML><QBPOSXMLMsgsRq onError=""continueOnError"">"
        request &= "<DataExtModRq requestID=""1"">"
        request &= "<DataExtMod>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_Authorization</DataExtName>"
        request &= "<ListDataExtType>" & exttype & "</ListDataExtType>"
        request &= "<ListObjRef><ListID>" & txnid & "</ListID></ListObjRef>"

        ' Example: transID "123", authcode "AB1" and amount "10.00" store "123/AB1/10.00".
        request &= "<DataExtValue>" & transID & "/" & authcode & "/" & amount & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID=""2"">"
        request &= "<DataExtMod>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_AuthCode</DataExtName>"
        request &= "<ListDataExtType>" & exttype & "</ListDataExtType>"
        request &= "<ListObjRef><ListID>" & txnid & "</ListID></ListObjRef>"
        request &= "<DataExtValue>" & authcode & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID=""3"">"
        request &= "<DataExtMod>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_TransID</DataExtName>"
        request &= "<ListDataExtType>" & exttype & "</ListDataExtType>"
        request &= "<ListObjRef><ListID>" & txnid & "</ListID></ListObjRef>"
        request &= "<DataExtValue>" & transID & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "</QBPOSXMLMsgsRq></QBPOSXML>"

        Dim resp As String
        Dim msg As String

        ' Replacing every "DataExtMod" also turns DataExtModRq into DataExtAddRq, giving a
        ' matching add request. The add runs first and creates the values where none exist, and
        ' the mod then sets the same values again. Where values already exist, QuickBooks rejects
        ' the add under continueOnError and the mod overwrites them.
        Dim newrequest As String = request.Replace("DataExtMod", "DataExtAdd")
        ' Both sends share one Try, so an exception from the add send skips the mod send.
        Try
            resp = sendQBRequest(newrequest)
            msg = ParseResponseXML(resp)
            resp = sendQBRequest(request)
            msg = ParseResponseXML(resp)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

    End Sub

    ' Modify QBD fields
    Public Sub modAnetAuthField(ByVal transID As String, ByVal authcode As String, ByVal exttype As String, ByVal txnid As String, ByVal eventOP As String, ByVal amount As String)

        ' The desktop version of modPOSAnetAuthField. It writes the same three fields, addresses
        ' them by TxnDataExtType and TxnID, and uses the same add-then-modify pair.
        Dim request As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        request &= "<DataExtModRq requestID='1'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>0</OwnerID>"
        ' XML allows whitespace before > in an end tag, so these closing tags still match
        ' <DataExtName>.
        request &= "<DataExtName>Q_Authorization</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"

        request &= "<DataExtValue>" & transID & "/" & authcode & "/" & amount & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID='2'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_AuthCode</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"

        request &= "<DataExtValue>" & authcode & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID='3'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        request &= "<DataExtName>Q_TransID</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"
        request &= "<DataExtValue>" & transID & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String
        Dim msg As String

        ' The add request creates whichever values are missing on this transaction. The mod
        ' request that follows then sets all three, whatever state the add left.
        Dim newrequest As String = request.Replace("DataExtMod", "DataExtAdd")

        Try
            resp = sendQBRequest(newrequest)
            msg = ParseResponseXML(resp)
            resp = sendQBRequest(request)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

    End Sub

    ' Modify QBD fields
    Public Sub modAnetARBField(ByVal arbrate As String, ByVal arbIntv As String, ByVal arbMaxOcc As String, ByVal subscrid As String, ByVal exttype As String, ByVal txnid As String, ByVal eventOP As String, ByVal amount As String)

        ' Writes four values to a desktop transaction's custom fields, all under owner 0, using
        ' the add-then-modify pair. The subscription ID goes into Q_Authorization, and rate,
        ' interval and occurrence count go into the three Q_RB fields. The subscription ID
        ' replaces any "transID/authcode/amount" value that modAnetAuthField stored in
        ' Q_Authorization for the same transaction.
        Dim request As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        request &= "<DataExtModRq requestID='1'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_Authorization</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"

        request &= "<DataExtValue>" & subscrid & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID='2'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_RB_Rate</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"

        request &= "<DataExtValue>" & arbrate & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID='3'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_RB_Intv</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"

        request &= "<DataExtValue>" & arbIntv & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "<DataExtModRq requestID='4'>"
        request &= "<DataExtMod>"
        request &= "<OwnerID>0</OwnerID>"
        request &= "<DataExtName>Q_RB_Occ</DataExtName >"
        request &= "<TxnDataExtType>" & exttype & "</TxnDataExtType>"
        request &= "<TxnID>" & txnid & "</TxnID>"

        request &= "<DataExtValue>" & arbMaxOcc & "</DataExtValue>"
        request &= "</DataExtMod>"
        request &= "</DataExtModRq>"

        request &= "</QBXMLMsgsRq></QBXML>"

        ' Sent as add first and modify second. An exception from the add send skips the modify
        ' send.
        Dim newrequest As String = request.Replace("DataExtMod", "DataExtAdd")

        Try
            Dim resp As String = sendQBRequest(newrequest)
            Dim msg As String = ParseResponseXML(resp)
            resp = sendQBRequest(request)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Prepares QuickBooks for the application and returns a message for the user. Point of sale
    ''' only defines its custom fields. Desktop first queries the host, and subscribe, which also
    ''' defines the custom fields, runs only when QBFileMode is SingleUser. Any other mode returns a
    ''' request to switch, with nothing changed.
    ''' </summary>
    Public Function InitMerchantApplication() As String

        ' Add custom fields depending on Quickbooks Version
        If qbType = "QBPOS" Then
            addPOSAnetAuthField()
            Return "POS Initialization Done"
        End If

        ' We must be using QBD. Are we in Single User Mode? Only ask if we are adding some custom field. Otherwise, doesn't matter.
        Dim request As String = "<QBXML><QBXMLMsgsRq onError='continueOnError'>"
        request &= "<HostQueryRq />"
        request &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String
        Dim msg As String

        Try
            resp = sendQBRequest(request)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
            ' A QBException thrown by the host query ends here with a support message.
            Return "Cannot access QuickBooks Host. Please contact support."
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
            Return "Cannot interpret HostQuery. Please contact support."
        End Try

        Dim svrMode As XmlElement
        ' If the response has no QBFileMode element, svrMode is Nothing and .InnerText throws to
        ' the caller.
        svrMode = doc.SelectSingleNode("//QBFileMode")
        If svrMode.InnerText = "SingleUser" Then '2007-10-08 
            subscribe()
        Else
            Return "Please switch QuickBooks to Single-User Mode (File|switch ...) to initialize this application"
        End If

        ' Returned after subscribe whether or not the subscription succeeded, because subscribe
        ' reports its own errors by message box.
        Return "To switch back to Multi-User Mode, close QMerchant and switch in QuickBooks."

    End Function


    ''' <summary>
    ''' Point-of-sale customer lookup by ListID. The body uses the QBPOSXML wrapper, which matches
    ''' requestHeader only while the session is a point-of-sale one.
    ''' </summary>
    Public Function getPOSCustomer(ByVal id As String) As XmlDocument

        Dim req As String = "<QBPOSXML><QBPOSXMLMsgsRq onError=""continueOnError"">"
        req &= "<CustomerQueryRq requestID=""1""><ListID>" & id & "</ListID>"
        req &= "</CustomerQueryRq>"
        req &= "</QBPOSXMLMsgsRq></QBPOSXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As common.QBException
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function

    ''' <summary>
    ''' Finds point-of-sale sales receipts paid by credit card and modified at or after now minus
    ''' minutesBack, with custom fields of both owners.
    ''' </summary>
    Public Function GetPOSSalesreceipt(ByVal minutesBack As Integer) As XmlDocument
        Dim lookbackTime As DateTime = DateAndTime.Now.Subtract(TimeSpan.FromMinutes(minutesBack))

        ' The start time is built by hand in local time, to minute precision, with no seconds or
        ' time-zone offset. Example: run at 00:10 with minutesBack 30, lookbackTime falls on the
        ' previous day, so the date part is that day and lookbackHour is "T23:40".
        Dim lookbackdate As String = lookbackTime.Year.ToString & "-" & Format(lookbackTime.Month, "00") & "-" & Format(lookbackTime.Day, "00")
        Dim lookbackHour As String = "T" & Format(lookbackTime.Hour, "00") & ":" & Format(lookbackTime.Minute, "00")

        Dim req As String = "<QBPOSXML><QBPOSXMLMsgsRq onError=""continueOnError"">"
        req &= "<SalesReceiptQueryRq requestID=""99"">"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"

        req &= "<TimeModifiedFilter>"
        req &= "<MatchNumericCriterion>GreaterThanEqual</MatchNumericCriterion>"
        ' Date and hour are concatenated directly, giving the form yyyy-MM-ddTHH:mm.
        req &= "<TimeModified>" & lookbackdate & lookbackHour & "</TimeModified>"
        req &= "</TimeModifiedFilter>"

        req &= "<TenderType>CreditCard</TenderType>"

        req &= "</SalesReceiptQueryRq>"
        req &= "</QBPOSXMLMsgsRq></QBPOSXML>"


        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc
    End Function

    ''' <summary>
    ''' Matches a single sales receipt number through an Equal numeric filter and returns the result
    ''' with custom fields of both owners.
    ''' </summary>
    Public Function GetPOSSalesreceiptbyRefNumber(ByVal refnumber As String) As XmlDocument
        Dim req As String = "<QBPOSXML><QBPOSXMLMsgsRq onError=""continueOnError"">"
        req &= "<SalesReceiptQueryRq requestID=""99"">"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"

        req &= "<SalesReceiptNumberFilter>"
        req &= "<MatchNumericCriterion>Equal</MatchNumericCriterion>"
        req &= "<SalesReceiptNumber>" & refnumber & "</SalesReceiptNumber>"
        req &= "</SalesReceiptNumberFilter>"
        req &= "</SalesReceiptQueryRq>"
        req &= "</QBPOSXMLMsgsRq></QBPOSXML>"


        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc
    End Function

    ''' <summary>
    ''' Desktop sales receipts modified since now minus minutesBack, with line items and custom
    ''' fields of both owners. The range ends at a fixed literal upper bound rather than the current
    ''' time.
    ''' </summary>
    Public Function GetLastSalesreceipt(ByVal minutesBack As Integer) As XmlDocument

        Dim lookbackTime As DateTime = DateAndTime.Now.Subtract(TimeSpan.FromMinutes(minutesBack))

        Dim lookbackdate As String = lookbackTime.Year.ToString & "-" & Format(lookbackTime.Month, "00") & "-" & Format(lookbackTime.Day, "00")
        Dim lookbackHour As String = "T" & Format(lookbackTime.Hour, "00") & ":" & Format(lookbackTime.Minute, "00")
        ' Uses the same minute-precision start time as GetPOSSalesreceipt. The doubled quotes
        ' produce double-quoted attribute values, which XML accepts just like the single quotes
        ' used elsewhere.
        Dim req As String = "<QBXML><QBXMLMsgsRq onError=""continueOnError"">"
        req &= "<SalesReceiptQueryRq requestID=""99"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</SalesReceiptQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function

    ''' <summary>
    ''' Same time filter and owner IDs as GetLastSalesreceipt, applied to received payments.
    ''' </summary>
    Public Function GetLastReceivePayment(ByVal minutesBack As Integer) As XmlDocument

        Dim lookbackTime As DateTime = DateAndTime.Now.Subtract(TimeSpan.FromMinutes(minutesBack))

        Dim lookbackdate As String = lookbackTime.Year.ToString & "-" & Format(lookbackTime.Month, "00") & "-" & Format(lookbackTime.Day, "00")
        Dim lookbackHour As String = "T" & Format(lookbackTime.Hour, "00") & ":" & Format(lookbackTime.Minute, "00")
        Dim req As String = "<QBXML><QBXMLMsgsRq onError=""continueOnError"">"
        req &= "<ReceivePaymentQueryRq requestID=""98"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</ReceivePaymentQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc

    End Function


    ''' <summary>
    ''' Same time filter and owner IDs as GetLastSalesreceipt, applied to credit memos.
    ''' </summary>
    Public Function GetLastCreditMemo(ByVal minutesBack As Integer) As XmlDocument
        Dim lookbackTime As DateTime = DateAndTime.Now.Subtract(TimeSpan.FromMinutes(minutesBack))

        Dim lookbackdate As String = lookbackTime.Year.ToString & "-" & Format(lookbackTime.Month, "00") & "-" & Format(lookbackTime.Day, "00")
        Dim lookbackHour As String = "T" & Format(lookbackTime.Hour, "00") & ":" & Format(lookbackTime.Minute, "00")
        Dim req As String = "<QBXML><QBXMLMsgsRq onError=""continueOnError"">"
        req &= "<CreditMemoQueryRq requestID=""97"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</CreditMemoQueryRq>"
        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc
    End Function

    ''' <summary>
    ''' Combines the sales receipt, payment, credit memo and invoice queries into one batch with a
    ''' shared start time. The response holds one query-result element per query, and callers tell
    ''' them apart by element name. The status check in ParseResponseXML sees only the sales receipt
    ''' response.
    ''' </summary>
    Public Function GetLastTransactions(ByVal minutesBack As Integer) As XmlDocument
        Dim lookbackTime As DateTime = DateAndTime.Now.Subtract(TimeSpan.FromMinutes(minutesBack))

        Dim lookbackdate As String = lookbackTime.Year.ToString & "-" & Format(lookbackTime.Month, "00") & "-" & Format(lookbackTime.Day, "00")
        Dim lookbackHour As String = "T" & Format(lookbackTime.Hour, "00") & ":" & Format(lookbackTime.Minute, "00")


        Dim req As String = "<QBXML><QBXMLMsgsRq onError=""continueOnError"">"
        req &= "<SalesReceiptQueryRq requestID=""99"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</SalesReceiptQueryRq>"

        req &= "<ReceivePaymentQueryRq requestID=""98"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</ReceivePaymentQueryRq>"

        req &= "<CreditMemoQueryRq requestID=""97"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</CreditMemoQueryRq>"

        req &= "<InvoiceQueryRq requestID=""97"">"
        req &= "<ModifiedDateRangeFilter>"
        req &= "<FromModifiedDate>" & lookbackdate & lookbackHour & "</FromModifiedDate>"
        req &= "<ToModifiedDate>2038-01-18T19:14:07-08:00 PST</ToModifiedDate>"
        req &= "</ModifiedDateRangeFilter>"
        req &= "<IncludeLineItems>1</IncludeLineItems>"
        req &= "<OwnerID>{4814A1F1-EFEF-4FE6-9DAB-278F8E27355E}</OwnerID>"
        req &= "<OwnerID>0</OwnerID>"
        req &= "</InvoiceQueryRq>"

        req &= "</QBXMLMsgsRq></QBXML>"

        Dim resp As String = String.Empty
        Dim msg As String = String.Empty
        Try
            resp = sendQBRequest(req)
            msg = ParseResponseXML(resp)
        Catch ex As Exception
        End Try

        Dim doc As New XmlDocument
        Try
            doc.LoadXml(resp)
        Catch ex As Exception
        End Try

        Return doc
    End Function

    ' If Quickbooks is closed, reopen it

    Private WithEvents qbtimer As New Timer
    ''' <summary>
    ''' True from the moment openConnectionQBD arms a retry until the next tick starts the attempt.
    ''' </summary>
    Public qbTimerStarted As Boolean = False

    ''' <summary>
    ''' Each tick first disarms the timer, so each arming produces exactly one attempt. A failed
    ''' attempt that again meets the AUTOLOGIN conditions re-arms it for another ten seconds. A
    ''' success or any other error leaves it off.
    ''' </summary>
    Private Sub qbtimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles qbtimer.Tick
        qbTimerStarted = False
        qbtimer.Enabled = False
        ' Tag holds the company file name stored when the retry was armed. It is an Object
        ' converted to the String parameter by late conversion.
        openConnectionQBD(qbtimer.Tag)
    End Sub

End Class
