' Runs the main window of a card-payment tool that sits beside a desktop ("QBD") or point-of-sale
' ("QBPOS") accounting host. Load reads the encrypted settings, lays out the buttons and may
' connect at once through startOperation; for the desktop type, enableQBD starts event tracking
' and EventTimer, whose ticks feed processEvent. processEvent filters each host event by type,
' payment method and duplicate rules, fetches the full transaction through qbAccess and opens a
' CCForm for it. CCForm's completion events set and clear lastQBTxID, which later events are
' checked against. The other buttons and menus open a CCForm for a picked transaction or a blank
' terminal, edit settings, or show dated logs and XSL reports.
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Soap


Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created at most once, by enableQBD, then polled by processEvent and stopped in
    ''' MainForm_Closing; EventTimer is only ever enabled right after it is created, so a tick never
    ''' finds it Nothing.
    ''' </summary>
    Dim evQ As QBAMerchantHandler.EventhandlerClass
    ''' <summary>
    ''' Nothing until the first startOperation, which replaces it on every call; InitBtn and
    ''' SubscribeMenu, whose handlers call into it, are enabled only by qbFoundAndOK after a
    ''' connection succeeds.
    ''' </summary>
    Public WithEvents qbAccess As qbAccessViaQBxml
    ''' <summary>
    ''' TxnID most recently handled by processEvent or charged by CCForm; processEvent drops a new
    ''' event with this TxnID, and a payment applied to this invoice, until ResetTimer or a failure
    ''' empties it.
    ''' </summary>
    Dim lastQBTxID As String
    ''' <summary>
    ''' Declared WithEvents, so each New CCForm assigned here moves the aNetTxComplete, aNetTxFailed
    ''' and ccfMessage bindings to that form; only the form opened most recently reports back.
    ''' </summary>
    Private WithEvents ccf As New CCForm()
    ''' <summary>
    ''' Receives this form as caller before checkAppState runs, and later judges whether the product
    ''' and version reported by a new connection may be used.
    ''' </summary>
    Public pSec As New ProductSecurity()
    ''' <summary>
    ''' String-keyed options such as "qbtype", "PaymentProvider", "txAllowed" and "paymentAllowed";
    ''' a missing key reads as Nothing. The same object is handed to each CCForm and to the batch
    ''' dialog, and it is replaced when the settings dialog returns OK.
    ''' </summary>
    Public Settings As Collections.Specialized.ListDictionary
    ''' <summary>
    ''' "QBD", "QBPOS" or empty; startOperation and POSButton_Click branch on this field, and it is
    ''' passed to each new qbAccessViaQBxml.
    ''' </summary>
    Public qbType As String = String.Empty

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' EventTimer (1000 ms) handles at most one queued event per tick.
    ''' </summary>
    Private Sub EventTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventTimer.Tick
        processEvent()
    End Sub


    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The connection is closed only outside virtual-terminal mode and only when one
            ' exists; any error is swallowed so the form still closes.
            If vtName = String.Empty And Not qbAccess Is Nothing Then qbAccess.closeConnection("Application Finish")
        Catch ex As Exception

        End Try
        ' Hidden before disposal so the tray icon does not stay on screen after exit.
        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()

    End Sub
    ''' <summary>
    ''' Set by the first Load. Under Mono every change of ShowInTaskbar re-creates the window and
    ''' raises Load again (Windows raises it once), so the start-up runs only once per start.
    ''' </summary>
    Dim startedUp As Boolean

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If startedUp Then Exit Sub
        startedUp = True
        BackColor = Color.FromName(My.Resources.Main_BackColor)
        Text = My.Resources.QBAM

        ' Must come before the qbtype check and checkBatchPayments below, which both index into
        ' Settings.
        loadSettings()

        ' A qbamvt.ico file in the current working directory switches the window into
        ' virtual-terminal mode, which hides the host buttons and blocks the connection close on
        ' exit.
        Dim fi As New FileInfo("qbamvt.ico")
        If fi.Exists Then
            vtApplication("VT001")
        End If
        ' The caller reference has to be set before checkAppState so the check can reach this
        ' form.
        pSec.caller = Me
        pSec.checkAppState()

        ' Each button gets its own ToolTip holding one resource text.
        Dim InitBtnToolTip As New ToolTip()
        InitBtnToolTip.SetToolTip(InitBtn, My.Resources.FirstTimeApplicationInitialization)

        Dim HelpBtnToolTip As New ToolTip()
        HelpBtnToolTip.SetToolTip(HelpBtn, My.Resources.ShowHelpInformation)

        Dim SelectQBBtnToolTip As New ToolTip()
        SelectQBBtnToolTip.SetToolTip(SelectQBBtn, My.Resources.ChooseTheQuickBooksVersionYouAreUsing)

        Dim POSButtonToolTip As New ToolTip()
        POSButtonToolTip.SetToolTip(POSButton, My.Resources.RetrieveASalesReceiptFromQuickBooksPointOfSale)


        Dim ManualPaymentBtnToolTip As New ToolTip()
        ManualPaymentBtnToolTip.SetToolTip(ManualPaymentBtn, My.Resources.ProcessPaymentsWithoutQuickBooks)

        Dim ViewLogBtnToolTip As New ToolTip()
        ViewLogBtnToolTip.SetToolTip(ViewLogBtn, My.Resources.ViewTheTransactionLogFile)

        Dim SettingsBtnToolTip As New ToolTip()
        SettingsBtnToolTip.SetToolTip(SettingsBtn, My.Resources.ConfigureThisApplication)

        SelectQBBtn.BackColor = Color.FromName(My.Resources.Main_SelectQBBtnYellow)

        ' Host-dependent controls start disabled; startOperation, enableQBD and qbFoundAndOK
        ' enable them once a connection is accepted.
        InitBtn.Enabled = False
        POSButton.Enabled = False
        GetSalesReceiptMenu.Enabled = False
        ViewSalesReceiptByRefMenu.Visible = False
        ViewSalesReceiptByRefMenu.Text = My.Resources.ViewSRDatabyRef
        SubscribeMenu.Enabled = False
        SettingsBtn.Enabled = True
        SettingsBtn.BackColor = Color.FromName(My.Resources.Main_SettingsBtnBackColor)
        ManualPaymentBtn.Enabled = False
        ViewLogBtn.Enabled = False

        ' Manual payments and log viewing need no host connection, so they end up enabled with
        ' their colours whatever happened above.
        ManualPaymentBtn.Enabled = True
        ManualPaymentBtn.BackColor = Color.FromName(My.Resources.Main_ManualPaymentBtnBackColor1)
        ViewLogBtn.Enabled = True
        ViewLogBtn.BackColor = Color.FromName(My.Resources.Main_ViewLogBtnBackColor)

        ManualPaymentBtn.Text = My.Resources.ManPayBtnText

        NotifyIcon1.Text = My.Resources.QBAM + My.Resources.DoubleClickToOpen
        ' Opens the day's log with the signed-in user's name.
        writeCommentToCurrentLog("Login: " & My.User.Name)

        ' qbType is set before startOperation because startOperation branches on that field, not
        ' on its argument. A missing "qbtype" key reads as Nothing, which VB compares as an empty
        ' string, so neither branch runs and the user connects through SelectQBBtn.
        If Settings("qbtype") = "QBD" Then
            qbType = "QBD"
            startOperation("Autologon QBD") 'Let's start MERCHANT
        ElseIf Settings("qbtype") = "QBPOS" Then
            qbType = "QBPOS"
            startOperation("Autologon QBPOS") 'Let's start MERCHANT
        End If

        checkBatchPayments()
    End Sub

    ''' <summary>
    ''' Enables ProcessPaymentBtn only if the application directory holds a stored-payment file for
    ''' the configured provider. Each of the two recognised PaymentProvider values maps to a
    ''' file-name prefix; any other value leaves the button off. It runs at start-up and again after
    ''' the settings dialog returns OK.
    ''' </summary>
    Public Sub checkBatchPayments()
        ' The button is reset to its disabled look first, so a later call after a provider change
        ' or after the files are gone turns it back off.
        ProcessPaymentBtn.Enabled = False
        ProcessPaymentBtn.BackColor = Color.FromName(My.Resources.Main_ProcessPaymentBackColor)
        ProcessPaymentBtn.FlatStyle = FlatStyle.System

        Dim myDir As String = getAppDirectory()
        Dim prefix As String = String.Empty
        If Settings("PaymentProvider") = "Authorize.Net" Then
            prefix = "ANETSTORE"
        ElseIf Settings("PaymentProvider") = "HPS" Then
            prefix = "HPSSTORE"
        Else
            Exit Sub
        End If
        ' GetFiles returns full paths, and FileInfo.Name strips the folder, so the prefix test
        ' sees the bare name in upper case; for example "anetstore1.xml" becomes "ANETSTORE1.XML"
        ' and matches. The first match ends the scan.
        For Each fi As String In Directory.GetFiles(myDir)
            Dim file As New FileInfo(fi)
            If file.Name.ToUpper.StartsWith(prefix) Then
                ProcessPaymentBtn.Enabled = True
                ProcessPaymentBtn.FlatStyle = FlatStyle.Flat
                ProcessPaymentBtn.BackColor = Color.FromName(My.Resources.Main_ManualPaymentBtnBackColor1)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens a connection of the kind in qbType, checks the reported product with pSec and enables
    ''' the controls that fit. The version argument is a caller label; qbwfile is passed only to the
    ''' desktop open, where empty is the default. An empty qbType skips both branches.
    ''' </summary>
    Private Sub startOperation(ByVal version As String, Optional ByVal qbwfile As String = "")
        ' Stays False when the open call throws, so the failure branch below still runs.
        Dim accessFlag As Boolean = False


        ' A fresh qbAccess is built on every call, and its WithEvents QBEvent binding moves to the
        ' new instance; the former one's connection and retry are closed first.
        If Not qbAccess Is Nothing Then qbAccess.closeConnection("New connection")
        qbAccess = New qbAccessViaQBxml(qbType)
        If qbType = "QBD" Then
            Try
                ' A failed desktop open is only logged here; whether the user sees a message is
                ' decided in the Else branch below.
                accessFlag = qbAccess.openConnectionQBD(qbwfile)
            Catch ex As Exception
                writeCommentToCurrentLog(My.Resources.CannotAccessQuickBooks & vbCrLf & ex.Message.ToString)
            End Try
            If accessFlag = True Then
                ' The host reply must carry ProductName under HostRet; when it does not, nothing
                ' is enabled and no message is shown.
                Dim hostDoc As XmlDocument = qbAccess.getHost()
                If Not hostDoc.SelectSingleNode("//HostRet/ProductName") Is Nothing Then
                    Dim productName As String = hostDoc.SelectSingleNode("//HostRet/ProductName").InnerText
                    Dim productMajorVersion As String = hostDoc.SelectSingleNode("//HostRet/MajorVersion").InnerText
                    Dim isValidProduct As Boolean = pSec.checkQBProduct(productName, productMajorVersion)
                    If (Not isValidProduct) Then
                        MsgBox(My.Resources.InvalidQuickBooksVersion & productName, MsgBoxStyle.Critical)
                        writeCommentToCurrentLog(My.Resources.InvalidQuickBooksVersion & productName)
                    Else
                        enableQBD()
                    End If
                End If
            Else
                ' When the access object reports that its timer has started, the error box is held
                ' back; a later QBEvent "QBDConnected" then reaches enableQBD through
                ' qbAccess_QBEvent.
                If Not qbAccess.qbTimerStarted Then
                    MsgBox(My.Resources.CannotAccessQuickBooksPleaseConsultTheGuidelinesOrContactSupport, MsgBoxStyle.Critical)
                End If
            End If


        ElseIf qbType = "QBPOS" Then
            Try
                ' The point-of-sale open takes an empty argument; on an exception the user is told
                ' and the error is logged.
                accessFlag = qbAccess.openConnectionPOS("")
            Catch ex As Exception
                MsgBox(My.Resources.CannotAccessQuickBooksPOSPleaseConsultTheGuidelinesOrContactSupport, MsgBoxStyle.Critical)
                writeCommentToCurrentLog(My.Resources.CannotAccessQuickBooksPOS & vbCrLf & ex.Message.ToString)
            End Try

            If accessFlag = True Then

                ' Point-of-sale validation uses the highest version and the server list reported
                ' by the new connection, not a host product name.
                Dim isValidProduct As Boolean = pSec.checkQBPOSProduct(qbAccess.highversion, qbAccess.getPOSServers())

                If (Not isValidProduct) Then
                    MsgBox(My.Resources.InvalidQuickBooksVersion, MsgBoxStyle.Critical)
                    writeCommentToCurrentLog(My.Resources.InvalidQuickBooksVersion)
                Else
                    ' On an accepted point-of-sale connection the sales-receipt menu and POSButton
                    ' become usable; unlike the desktop path, no event tracking or timer is
                    ' started.
                    GetSalesReceiptMenu.Visible = True
                    GetSalesReceiptMenu.Enabled = True
                    qbFoundAndOK()
                    POSButton.Enabled = True
                End If
            End If
            ' The look-up-by-reference menu is shown for the point-of-sale type whether or not the
            ' connection was accepted.
            ViewSalesReceiptByRefMenu.Visible = True
        End If


        SaveMemory()
    End Sub

    ''' <summary>
    ''' Reached from startOperation after the product check and from qbAccess_QBEvent on
    ''' "QBDConnected". A sample company file closes the connection and leaves everything disabled;
    ''' otherwise POSButton becomes the wait-for-payment button, event tracking is started once, and
    ''' qbFoundAndOK marks the connection ready.
    ''' </summary>
    Private Sub enableQBD()
        If checkSampleCompany() Then
            qbAccess.closeConnection("Sample Company")
            Exit Sub
        End If
        POSButton.Text = My.Resources.WaitForPayment
        POSButton.Enabled = True

        Dim ButtonToolTip As New ToolTip()
        ' Set up the ToolTip text for the Object.
        ButtonToolTip.SetToolTip(POSButton, My.Resources.WaitForAPaymentTransactionFromQuickBooksOr & vbCrLf & My.Resources.ClickToRetrieveCurrentPaymentTransactions)


        ' evQ is created only once. Later calls, for example from a QBDConnected event, reuse it.
        ' EventTimer polling starts only if StartEventTracking succeeded.
        If evQ Is Nothing Then
            Try
                evQ = New QBAMerchantHandler.EventhandlerClass
                evQ.StartEventTracking()
                EventTimer.Enabled = True
            Catch ex As Exception
                MsgBox(My.Resources.CannotStartQuickBooksNotificationsPleaseConsultTheGuidelinesOrContactSupport, MsgBoxStyle.Critical)
                writeCommentToCurrentLog("Cannot Start EventHandler. " & vbCrLf & ex.Message.ToString)

            End Try


        End If
        ' Runs even when event tracking could not start, so manual retrieval through POSButton
        ' still works without automatic events.
        qbFoundAndOK()
    End Sub

    ''' <summary>
    ''' Shared by the desktop and point-of-sale paths. Disabling and flattening SelectQBBtn prevents
    ''' a second connect from the button, and it enables the initialize controls that call qbAccess.
    ''' </summary>
    Private Sub qbFoundAndOK()
        SelectQBBtn.Enabled = False
        SelectQBBtn.BackColor = Color.FromName(My.Resources.Main_SelectQBBtnBackColor1)
        SelectQBBtn.FlatStyle = FlatStyle.Flat
        SubscribeMenu.Enabled = True
        InitBtn.Enabled = True
        POSButton.BackColor = Color.FromName(My.Resources.Main_PosButtonBackColor1)
    End Sub

    ''' <summary>
    ''' Returns True when the connection must not be used. The flag is compared in lower case, so
    ''' "True" and "true" both count; a real company logs a waiting line and returns False.
    ''' </summary>
    Private Function checkSampleCompany() As Boolean
        Dim companyDoc As XmlDocument = qbAccess.getCompany()
        Try
            ' A missing IsSampleCompany node, or a failed company query, throws and is treated as
            ' a sample company. enableQBD then closes the connection.
            If companyDoc.SelectSingleNode("//CompanyRet/IsSampleCompany").InnerText.ToLower = "true" Then
                Dim myWarning As String = My.Resources.YouAreUsingAQuickBooksSampleCompanyFile & vbCrLf & My.Resources.ThereIsNOTransferOfInformationFromQuickBooksAvailable & vbCrLf & My.Resources.PleaseUseAREALCompanyFile
                writeCommentToCurrentLog(myWarning)
                MsgBox(myWarning)
                Return True
            Else
                writeCommentToCurrentLog("... waiting for transactions ...")
                Return False
            End If
        Catch e As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Stops and shuts down the event tracker when one was created; errors are ignored so closing
    ''' is never blocked.
    ''' </summary>
    Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not evQ Is Nothing Then
            Try
                evQ.StopEventTracking()
                evQ.Shutdown()
            Catch ex As Exception

            End Try
        End If
        NotifyIcon1.Visible = False
    End Sub

    ''' <summary>
    ''' Passed to the settings dialog so it can show the trial state.
    ''' </summary>
    Public trialApplicationState As Boolean = False
    ''' <summary>
    ''' Adds or removes the " (Trial)" suffix without doubling it: a title "X" becomes "X (Trial)",
    ''' a second True call leaves it as is, and False turns it back into "X".
    ''' </summary>
    Public Sub trialApplication(ByVal state As Boolean)
        trialApplicationState = state
        If state Then
            If Not Me.Text.EndsWith("(Trial)") Then
                Me.Text = Me.Text & " (Trial)"
            End If
        Else
            If Me.Text.EndsWith("(Trial)") Then
                Me.Text = Me.Text.Replace(" (Trial)", "")
            End If

        End If
    End Sub

    ''' <summary>
    ''' A non-empty value makes SelectQBBtn connect straight to the desktop type instead of showing
    ''' the product list; it is also passed to the settings dialog.
    ''' </summary>
    Public oemName As String = String.Empty
    Public Sub oemApplication(ByVal aName As String)
        oemName = aName
        If Not aName Is String.Empty Then
            SupportMenu.Visible = False
        End If

        ' The connect button is relabelled on every call, whatever name is given.
        SelectQBBtn.Text = My.Resources.ConnectToQuickBooks

    End Sub

    ''' <summary>
    ''' Non-empty means virtual-terminal mode: the host buttons are hidden, Paint draws only the
    ''' manual-payment arrows, and closing leaves the host connection alone.
    ''' </summary>
    Public vtName As String = String.Empty
    ''' <summary>
    ''' Switches between two fixed layouts. The full layout places the button row at y=106 in a
    ''' 517x247 window; the terminal layout hides the three host buttons, moves the row up to y=4
    ''' (102 px higher) and shrinks the window to 517x147 (100 px shorter).
    ''' </summary>
    Public Sub vtApplication(ByVal aName As String)
        vtName = aName
        If vtName = String.Empty Then
            POSButton.Visible = True
            SelectQBBtn.Visible = True
            InitBtn.Visible = True
            SettingsBtn.Location = New Point(15, 106)
            ManualPaymentBtn.Location = New Point(172, 106)
            ProcessPaymentBtn.Location = New Point(280, 106)
            ViewLogBtn.Location = New Point(367, 106)
            HelpBtn.Location = New Point(438, 106)

            Me.Size = New Size(517, 247)

        Else
            POSButton.Visible = False
            SelectQBBtn.Visible = False
            InitBtn.Visible = False
            SettingsBtn.Location = New Point(15, 4)
            ManualPaymentBtn.Location = New Point(172, 4)
            ProcessPaymentBtn.Location = New Point(280, 4)
            ViewLogBtn.Location = New Point(367, 4)
            HelpBtn.Location = New Point(438, 4)

            Me.Size = New Size(517, 147)

        End If
    End Sub

    ''' <summary>
    ''' Closes this form first, so its Closing and FormClosing handlers run, then ends the message
    ''' loop.
    ''' </summary>
    Public Sub stopApplication()
        Me.Close()
        Windows.Forms.Application.Exit()
    End Sub

    Private Sub SubscribeMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubscribeMenu.Click
        initializeApplication()
    End Sub

    ''' <summary>
    ''' An empty reply from InitMerchantApplication counts as success and is replaced by the restart
    ''' message; any other text is shown as returned.
    ''' </summary>
    Private Sub initializeApplication()
        Dim initResult As String = qbAccess.InitMerchantApplication()
        If initResult = "" Then
            initResult = My.Resources.InitializationDonePleaseCloseQuickBooksAndRestartIt
        End If
        MsgBox(initResult, MsgBoxStyle.Information)
    End Sub


    ''' <summary>
    ''' Handles at most one queued event per EventTimer tick. It reads the event type, operation and
    ''' TxnID, drops duplicates and unwanted types, loads the full transaction from qbAccess and
    ''' opens a fresh CCForm. TxnID is recorded in lastQBTxID only after a case loads it without
    ''' leaving early.
    ''' </summary>
    Private Sub processEvent()
        ' An empty event ends this tick without any work.
        Dim myEventXML As String = evQ.GetEvent
        If myEventXML = "" Then Exit Sub
        Try
            Dim myEventDoc As New XmlDocument
            myEventDoc.LoadXml(myEventXML)
            ' An event without TxnEventType is dropped silently; if TxnEventOperation or TxnID is
            ' missing, the exception reaches the outer Catch and its message is shown in a box.
            Dim myEventNode As XmlNode = myEventDoc.SelectSingleNode("//TxnEventType")
            If myEventNode Is Nothing Then Exit Sub
            Dim myEventType As String = myEventNode.InnerText
            myEventNode = myEventDoc.SelectSingleNode("//TxnEventOperation")
            Dim myEventOP As String = myEventNode.InnerText
            myEventNode = myEventDoc.SelectSingleNode("//TxnID")
            Dim qbTxId As String = myEventNode.InnerText
            ' Matches either the last event handled here or the TxnID CCForm just charged, kept
            ' for ResetTimer's interval.
            If qbTxId = lastQBTxID Then
                writeCommentToCurrentLog("Duplicate Event ignored " & myEventType & "TXID: " & qbTxId & " OP: " & myEventOP)
                Exit Sub
            End If

            ' Only Add and Modify operations can open a form; every other operation is logged with
            ' the whole event XML.
            If myEventOP = "Add" Or myEventOP = "Modify" Then
                Dim myTxAllowed As String = Settings("txAllowed")
                If myTxAllowed Is Nothing Then
                    writeCommentToCurrentLog("Event not accepted. Please define your settings " & myEventType & " OP: " & myEventOP)
                    Exit Sub
                End If
                ' A substring test against the allowed-types text: with "SalesReceipt,CreditMemo"
                ' a SalesReceipt event passes and an Invoice event is rejected.
                If myTxAllowed.IndexOf(myEventType) = -1 Then
                    writeCommentToCurrentLog("Event not accepted " & myEventType & "TXID: " & qbTxId & " OP: " & myEventOP)
                    Exit Sub
                End If
                writeCommentToCurrentLog("Event received " & myEventType & "TXID: " & qbTxId & " OP: " & myEventOP)

                ' The form is prepared before the type switch so every case shares the operation
                ' and TxnID; for an unknown type it is created but never shown.
                ccf = New CCForm
                ccf.myparent = Me
                ccf.Settings = Settings
                ccf.setEventOP(myEventOP)
                ccf.qbTxId = qbTxId

                Select Case myEventType
                    Case "SalesReceipt"
                        Try

                            myEventNode = myEventDoc.SelectSingleNode("//RefNumber")
                            Dim refNumStr As String = myEventNode.InnerText
                            ' The receipt is fetched again by TxnID because the event carries too
                            ' little detail. Its payment method must exist and appear as a
                            ' substring of Settings("paymentAllowed"); a missing method stops
                            ' here, and a missing setting throws and is logged by the Catch below.
                            Dim salesReceiptDoc As XmlDocument = qbAccess.getSalesReceipt(qbTxId)
                            Dim pmElement As XmlElement = DirectCast(salesReceiptDoc.SelectSingleNode("//PaymentMethodRef/FullName"), XmlElement)
                            If Not pmElement Is Nothing Then
                                Dim paymentAllowed As String = Settings("paymentAllowed")
                                If paymentAllowed.IndexOf(pmElement.InnerText) = -1 Then
                                    writeCommentToCurrentLog("Payment Method not accepted " & pmElement.InnerText)
                                    Exit Sub
                                End If
                            Else
                                writeCommentToCurrentLog("Payment Method not set")
                                Exit Sub
                            End If
                            Try
                                ' The Q_Authorization data extension (transID/authcode/amount) is
                                ' compared by its last part. If it ends with "/" and the receipt's
                                ' amount text, the sale counts as already charged at that amount and
                                ' is skipped. For example ".../25.00" with amount "25.00" is skipped,
                                ' while "30.00" or "5.00" opens the form. Any error inside this Try
                                ' is swallowed, so the form then opens.
                                Dim appliedtoTxnDataExt As XmlNode = salesReceiptDoc.SelectSingleNode("//DataExtRet[DataExtName='Q_Authorization']")
                                If Not appliedtoTxnDataExt Is Nothing Then
                                    ' TotalAmount, the amount that updateTransactionField writes
                                    ' at the end of Q_Authorization (a line's Amount differs once
                                    ' there is tax or a second line).
                                    Dim amountStr As String = salesReceiptDoc.SelectSingleNode("//TotalAmount").InnerText
                                    If appliedtoTxnDataExt.InnerText.EndsWith("/" & amountStr) Then
                                        writeCommentToCurrentLog("Duplicate: Amount did not change " & appliedtoTxnDataExt.InnerText & " " & amountStr)
                                        Exit Sub
                                    End If
                                End If
                            Catch
                            End Try

                            ' The customer is optional here: without a CustomerRef an empty
                            ' XmlDocument is passed to the form.
                            Dim customerIdNode As XmlNode = salesReceiptDoc.SelectSingleNode("//CustomerRef/ListID")
                            Dim customerDoc As New XmlDocument
                            If Not customerIdNode Is Nothing Then
                                customerDoc = qbAccess.getCustomer(customerIdNode.InnerText)
                            End If

                            ccf.Show()
                            ccf.BringToFront()
                            ccf.enableMSR()
                            ccf.initSalesReceipt(salesReceiptDoc, customerDoc)

                        Catch ex As Exception
                            writeCommentToCurrentLog("Unable to load the event! " & ex.Message)
                            Exit Sub
                        End Try

                    ' The reply's statusCode decides the path: a value above 499, such as "500",
                    ' falls back to getTransaction and takes the customer from EntityRef, skipping
                    ' the invoice and payment-method checks; "0" stays on the normal path. A reply
                    ' with no statusCode is logged in full and dropped.
                    Case "ReceivePayment"
                        Try
                            Dim rpDoc As XmlDocument = qbAccess.getReceivePayment(qbTxId)
                            Dim customerIdNode As XmlNode
                            Dim statusNode As XmlNode = rpDoc.SelectSingleNode("//@statusCode")
                            If statusNode Is Nothing Then
                                writeCommentToCurrentLog("Cannot process request. " & rpDoc.InnerXml)
                                Exit Sub
                            Else
                                If Convert.ToInt32(statusNode.InnerText) > 499 Then
                                    rpDoc = qbAccess.getTransaction(qbTxId)
                                    customerIdNode = rpDoc.SelectSingleNode("//EntityRef/ListID")
                                Else
                                    ' Only the first applied invoice is compared; a payment
                                    ' against the invoice CCForm just charged is treated as part
                                    ' of that charge and dropped.
                                    Dim invoiceIdNode As XmlNode = rpDoc.SelectSingleNode("//AppliedToTxnRet/TxnID")
                                    If Not invoiceIdNode Is Nothing Then
                                        If lastQBTxID = invoiceIdNode.InnerText Then
                                            writeCommentToCurrentLog("Duplicate. Related to actual invoice payment. " & rpDoc.InnerXml)
                                            Exit Sub
                                        End If
                                    End If

                                    customerIdNode = rpDoc.SelectSingleNode("//CustomerRef/ListID")

                                    ' Unlike a sales receipt, a payment without a payment method
                                    ' is not stopped here; only a method missing from the allowed
                                    ' list stops it.
                                    Dim pmElement As XmlElement = DirectCast(rpDoc.SelectSingleNode("//PaymentMethodRef/FullName"), XmlElement)
                                    If Not pmElement Is Nothing Then
                                        Dim paymentAllowed As String = Settings("paymentAllowed")
                                        If paymentAllowed.IndexOf(pmElement.InnerText) = -1 Then
                                            writeCommentToCurrentLog("Payment Method not accepted " & pmElement.InnerText)
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                            Try


                                Dim appliedtoTxnDataExt As XmlNode = rpDoc.SelectSingleNode("//DataExtRet[DataExtName='Q_Authorization']")
                                If Not appliedtoTxnDataExt Is Nothing Then
                                    Dim amountStr As String = rpDoc.SelectSingleNode("//TotalAmount").InnerText
                                    If appliedtoTxnDataExt.InnerText.EndsWith("/" & amountStr) Then
                                        writeCommentToCurrentLog("Duplicate: Amount did not change " & appliedtoTxnDataExt.InnerText & " " & amountStr)
                                        Exit Sub
                                    End If
                                End If
                            Catch
                            End Try


                            ' When neither path found a customer ListID, this throws and the event
                            ' is logged as unable to load.
                            Dim customerDoc As XmlDocument = qbAccess.getCustomer(customerIdNode.InnerText)
                            ccf.BringToFront()
                            ccf.Show()
                            ccf.enableMSR()
                            ccf.initPayment(rpDoc, customerDoc)

                        Catch ex As Exception
                            writeCommentToCurrentLog("Unable to load the event! " & ex.Message)
                            Exit Sub
                        End Try

                    ' Credit memos skip the payment-method filter but get the same already-charged
                    ' amount check as the other types.
                    Case "CreditMemo"
                        Try
                            myEventNode = myEventDoc.SelectSingleNode("//RefNumber")
                            Dim refNumStr As String = myEventNode.InnerText
                            Dim cmDoc As XmlDocument = qbAccess.getCreditMemo(qbTxId)
                            Dim customerIdNode As XmlNode = cmDoc.SelectSingleNode("//CustomerRef/ListID")
                            Try


                                Dim appliedtoTxnDataExt As XmlNode = cmDoc.SelectSingleNode("//DataExtRet[DataExtName='Q_Authorization']")
                                If Not appliedtoTxnDataExt Is Nothing Then
                                    Dim amountStr As String = cmDoc.SelectSingleNode("//TotalAmount").InnerText
                                    If appliedtoTxnDataExt.InnerText.EndsWith("/" & amountStr) Then
                                        writeCommentToCurrentLog("Duplicate: Amount did not change " & appliedtoTxnDataExt.InnerText & " " & amountStr)
                                        Exit Sub
                                    End If
                                End If
                            Catch
                            End Try


                            Dim customerDoc As XmlDocument = qbAccess.getCustomer(customerIdNode.InnerText)
                            ccf.BringToFront()
                            ccf.Show()
                            ccf.enableMSR()
                            ccf.initCreditMemo(cmDoc, customerDoc)

                        Catch ex As Exception
                            writeCommentToCurrentLog("Unable to load the event! " & ex.Message)
                            Exit Sub
                        End Try

                    Case "Invoice"
                        'Special invoices optional or processing on add


                        Try
                            ' BalanceRemaining is read from the event itself; a value such as
                            ' "0.00" or below ends processing silently, without a log line.
                            Dim b As XmlNode = myEventDoc.SelectSingleNode("//BalanceRemaining")
                            If (Not b Is Nothing) AndAlso Convert.ToDecimal(b.InnerText) <= 0 Then Exit Sub ' No balance remaining 
                            myEventNode = myEventDoc.SelectSingleNode("//RefNumber")
                            Dim refNumStr As String = myEventNode.InnerText
                            Dim invoiceDoc As XmlDocument = qbAccess.getInvoice(qbTxId)
                            ' Only invoices whose terms are exactly "Recurring Billing" count as
                            ' accepted. Others, including those with no terms, are logged as not
                            ' accepted but still open when txAllowed contains "select invoice" in
                            ' any case.
                            Dim txTerms As XmlNode = invoiceDoc.SelectSingleNode("//TermsRef/FullName")
                            If Not txTerms Is Nothing Then
                                If Not txTerms.InnerText = "Recurring Billing" Then
                                    writeCommentToCurrentLog("Event not accepted " & myEventType & "TXID: " & qbTxId & " OP: " & myEventOP)
                                    If Not myTxAllowed.ToLower.Contains("select invoice") Then Exit Sub
                                End If
                            Else
                                writeCommentToCurrentLog("Event not accepted " & myEventType & "TXID: " & qbTxId & " OP: " & myEventOP)
                                If Not myTxAllowed.ToLower.Contains("select invoice") Then Exit Sub
                            End If
                            Dim customerIdNode As XmlNode = invoiceDoc.SelectSingleNode("//CustomerRef/ListID")
                            Dim customerDoc As XmlDocument = qbAccess.getCustomer(customerIdNode.InnerText)
                            ccf.BringToFront()
                            ccf.Show()
                            ccf.enableMSR()
                            ccf.initInvoice(invoiceDoc, customerDoc)
                            ' Recurring billing is switched on only after initInvoice has filled
                            ' the form.
                            If (Not txTerms Is Nothing) AndAlso txTerms.InnerText = "Recurring Billing" Then
                                ccf.enableRecurringBilling()
                            End If
                        Catch ex As Exception
                            writeCommentToCurrentLog("Unable to load the event! " & ex.Message)
                            Exit Sub
                        End Try

                    ' Unknown types return here, before lastQBTxID is updated.
                    Case Else
                        Exit Sub
                End Select
                ' This is reached only when the case did not Exit Sub; a transaction that failed to
                ' load is logged and not recorded as the last handled TxnID.
                lastQBTxID = qbTxId


            Else
                writeCommentToCurrentLog("Event not allowed " & myEventXML)
            End If
        Catch ex As Exception
            ' Parse failures and missing nodes outside the inner Try blocks end up in this message
            ' box.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a point-of-sale receipt by hand. It queries with filter 2 and, when that
    ''' returns nothing, with 15; several receipts open a picker, one is used directly, and none
    ''' gives a message.
    ''' </summary>
    Private Sub processPOSSalesreceipt()
        Dim rCNode As XmlNode = Nothing
        Dim CustomerDoc As XmlDocument = Nothing
        Dim myEventOP As String
        Dim txNodeList As XmlNodeList
        Dim docNode As XmlNode
        Dim SRDoc As XmlDocument = qbAccess.GetPOSSalesreceipt(2)
        txNodeList = SRDoc.SelectNodes("//SalesReceiptRet")
        If txNodeList.Count = 0 Then
            SRDoc = qbAccess.GetPOSSalesreceipt(15)
            txNodeList = SRDoc.SelectNodes("//SalesReceiptRet")
        End If
        If txNodeList.Count > 1 Then
            Dim hTxDialog As New SelectSalesReceiptDialog
            hTxDialog.setNodes(txNodeList)
            hTxDialog.ShowDialog()
            rCNode = hTxDialog.node
            ' Nothing means the picker was closed without a choice.
            If rCNode Is Nothing Then Exit Sub
        Else
            If txNodeList.Count = 0 Then
                MsgBox(My.Resources.NoSalesReceiptAvailable)
                Exit Sub
            Else
                rCNode = txNodeList.Item(0)
            End If
        End If

        Dim CustomerId As String


        ' A customer is optional; without one CustomerDoc stays Nothing and the form gets Nothing.
        docNode = rCNode.SelectSingleNode("//CustomerListID")
        If Not docNode Is Nothing Then
            CustomerId = docNode.InnerText
            CustomerDoc = qbAccess.getPOSCustomer(CustomerId)
        End If

        Dim qbTxId As String
        docNode = rCNode.SelectSingleNode("//TxnID")
        If docNode Is Nothing Then Exit Sub
        qbTxId = docNode.InnerText
        ' Receipts picked here are always opened as "Add", with no check for an earlier charge.
        myEventOP = "Add"

        ccf = New CCForm
        ccf.myparent = Me
        ccf.Settings = Settings
        ccf.setEventOP(myEventOP)
        ccf.qbTxId = qbTxId
        ' Unlike processEvent, the form is filled before it is shown, and a load failure is
        ' swallowed without a log line.
        Try
            Dim salesReceiptDoc As New XmlDocument
            salesReceiptDoc.LoadXml(rCNode.OuterXml)
            ccf.initPOSSalesReceipt(salesReceiptDoc, CustomerDoc)
            ccf.BringToFront()
            ccf.Show()
            ccf.enableMSR()
        Catch ex As Exception
            'Unable to load the event!

        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a recent desktop transaction by hand, filtered as stdFilter and then
    ''' uiFilter when the first query is empty. The operation becomes "Modify" when the pick already
    ''' carries a charge extension, and the form initializer is chosen from the element name.
    ''' </summary>
    Private Sub processLastTransaction()
        Dim uiFilter As Integer = 15
        Dim stdFilter As Integer = 2
        Dim txNodeList As XmlNodeList
        Dim txNode As XmlNode
        Dim CustomerDoc As XmlDocument = Nothing
        Dim rCNode As XmlNode = Nothing
        Dim SRDoc As XmlDocument
        Me.Cursor = Cursors.WaitCursor
        SRDoc = qbAccess.GetLastTransactions(stdFilter)
        ' The XPath union keeps credit memos, received payments, sales receipts and invoices whose
        ' IsPaid is 'false'.
        txNodeList = SRDoc.SelectNodes("//CreditMemoRet|//ReceivePaymentRet|//SalesReceiptRet|//InvoiceRet[IsPaid='false']")
        If txNodeList.Count = 0 Then
            SRDoc = qbAccess.GetLastTransactions(uiFilter)
            txNodeList = SRDoc.SelectNodes("//CreditMemoRet|//ReceivePaymentRet|//SalesReceiptRet|//InvoiceRet[IsPaid='false']")
        End If

        ' With the "select invoice" option, SRDoc is replaced by the open-invoice query;
        ' txNodeList2 below is read from whichever document SRDoc holds at that point.
        Dim myTxAllowed As String = Settings("txAllowed")
        If Not myTxAllowed Is Nothing AndAlso myTxAllowed.ToLower.Contains("select invoice") Then
            SRDoc = qbAccess.queryInvoices()
        End If
        Dim txNodeList2 As XmlNodeList = SRDoc.SelectNodes("//InvoiceRet[IsPaid='false']")

        Me.Cursor = Cursors.Default

        ' Both lists are added to one picker through two setNodes calls; the cursor shows busy
        ' while the picker fills.
        If txNodeList.Count > 0 Or txNodeList2.Count > 0 Then
            Dim hTxDialog As New SelectSalesReceiptDialog
            Me.Cursor = Cursors.WaitCursor
            hTxDialog.setNodes(txNodeList)
            hTxDialog.setNodes(txNodeList2)
            Me.Cursor = Cursors.Default
            hTxDialog.ShowDialog()
            rCNode = hTxDialog.node
            If rCNode Is Nothing Then Exit Sub
        Else
            If txNodeList.Count = 0 Then
                MsgBox(My.Resources.NoTransactionAvailable)
                Exit Sub
            Else
                rCNode = txNodeList.Item(0)
            End If
        End If
        Dim CustomerId As String

        txNode = rCNode.SelectSingleNode("//CustomerRef/ListID")
        If Not txNode Is Nothing Then
            CustomerId = txNode.InnerText
            CustomerDoc = qbAccess.getCustomer(CustomerId)
        End If

        Dim qbTxId As String
        txNode = rCNode.SelectSingleNode("//TxnID")
        If txNode Is Nothing Then Exit Sub
        qbTxId = txNode.InnerText
        Dim myEventOP As String = "Add"
        ' A Q_TransID or Q_Authorization extension marks an earlier charge, so the form opens as
        ' "Modify". The check relies on child order: index 1 is read as the extension name.
        txNodeList = rCNode.SelectNodes("//DataExtRet")

        For Each txNode In txNodeList
            If txNode.ChildNodes(1).InnerText = "Q_TransID" Then
                myEventOP = "Modify"
                Exit For
            ElseIf txNode.ChildNodes(1).InnerText = "Q_Authorization" Then
                Dim aut() As String = txNode.ChildNodes(3).InnerText.Split("/"c)
                myEventOP = "Modify"
                Exit For
            End If
        Next

        ccf = New CCForm
        ccf.myparent = Me
        ccf.Settings = Settings

        ccf.setEventOP(myEventOP)
        ccf.qbTxId = qbTxId
        Try


            ' The picked node's outer XML is copied into its own document, so the form gets a
            ' standalone transaction; the initializer is chosen by element name.
            Dim myTxDoc As New XmlDocument
            myTxDoc.LoadXml(rCNode.OuterXml)
            If rCNode.Name = "SalesReceiptRet" Then
                ccf.initSalesReceipt(myTxDoc, CustomerDoc)
            ElseIf rCNode.Name = "CreditMemoRet" Then
                ccf.initCreditMemo(myTxDoc, CustomerDoc)
            ElseIf rCNode.Name = "ReceivePaymentRet" Then
                ccf.initPayment(myTxDoc, CustomerDoc)
            ElseIf rCNode.Name = "InvoiceRet" Then
                ccf.initInvoice(myTxDoc, CustomerDoc)
            End If
            ccf.BringToFront()
            ccf.Show()
            ccf.enableMSR()
        Catch ex As Exception
            'Unable to load the event!
        End Try

    End Sub

    ''' <summary>
    ''' Opens a blank terminal with no host transaction, so no TxnID or event operation is set
    ''' before initManual.
    ''' </summary>
    Private Sub openVirtualTerminal()
        ccf = New CCForm()
        ccf.Settings = Settings
        ccf.myparent = Me
        ccf.BringToFront()
        ccf.Show()
        ccf.enableMSR()
        ccf.initManual()
    End Sub


    ''' <summary>
    ''' Every message from the access object is logged; "QBDConnected" finishes a desktop connection
    ''' that was not ready when startOperation ran.
    ''' </summary>
    Private Sub qbAccess_QBEvent(ByVal message As String) Handles qbAccess.QBEvent
        writeCommentToCurrentLog(message)
        If message = "QBDConnected" Then
            enableQBD()

        End If

    End Sub

    Private Sub ManualPayment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualPayMenu.Click
        openVirtualTerminal()
    End Sub



    ''' <summary>
    ''' After a successful charge, the charged TxnID is kept for ResetTimer's 15000 ms. During that
    ''' time processEvent drops an event for the same TxnID, and a payment applied to that invoice.
    ''' </summary>
    Private Sub ccf_aNetTxComplete(ByVal qbTxID As String) Handles ccf.aNetTxComplete
        lastQBTxID = qbTxID
        ResetTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' One-shot: the timer disables itself after clearing the remembered TxnID, so the next charge
    ''' starts a fresh interval.
    ''' </summary>
    Private Sub ResetTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetTimer.Tick
        lastQBTxID = ""
        ResetTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' A failed charge forgets the TxnID at once, so a new event for the same transaction is
    ''' processed; ResetTimer is left running and may clear the field again later.
    ''' </summary>
    Private Sub ccf_aNetTxFailed(ByVal qbTxID As String) Handles ccf.aNetTxFailed
        lastQBTxID = ""
    End Sub

    ''' <summary>
    ''' Host details are shown only when a connection object exists.
    ''' </summary>
    Private Sub AboutMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMenu.Click
        Dim aboutForm As New AboutBox()
        If Not qbAccess Is Nothing Then
            aboutForm.QBInfo = qbAccess.QBInfo
        End If
        aboutForm.ShowDialog(Me)
    End Sub


    Private Sub RegisterMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterMenu.Click
        pSec.register()
    End Sub

    Private Sub UnregisterMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnregisterMenu.Click
        pSec.unregister()
    End Sub

    Private Sub HelpMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenu.Click
        openHelpFile()

    End Sub

    Private Sub SettingsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenu.Click
        openSettingsDialog()
    End Sub

    ''' <summary>
    ''' The dialog gets the current state, including qbAccess, which may be Nothing. Only OK
    ''' replaces Settings and rechecks the batch files; Cancel keeps the old dictionary.
    ''' Manual-payment and log buttons are re-enabled either way.
    ''' </summary>
    Private Sub openSettingsDialog()
        Dim sd As New Settings()
        sd.qbType = qbType
        sd.trialApplicationState = trialApplicationState
        sd.qbAccess = qbAccess
        sd.oemName = oemName
        sd.vtName = vtName

        Dim result As DialogResult
        result = sd.ShowDialog()
        If result = DialogResult.OK Then
            Settings = sd.settings
            checkBatchPayments()
        End If
        ManualPaymentBtn.Enabled = True

        ManualPaymentBtn.BackColor = Color.FromName(My.Resources.Main_ManualPaymentBtnBackColor1)
        ViewLogBtn.Enabled = True
        ViewLogBtn.BackColor = Color.FromName(My.Resources.Main_ViewLogBtnBackColor)
    End Sub

    ''' <summary>
    ''' Settings come from QBAMSettings.dat in the application directory. The file is decrypted with
    ''' a Rijndael-based Cryptographer, then SOAP-deserialized into a ListDictionary. A missing file
    ''' yields an empty dictionary, and so does a file that cannot be decrypted or deserialized;
    ''' both ask for the settings.
    ''' </summary>
    Private Sub loadSettings()
        If Not My.Computer.FileSystem.FileExists(getAppDirectory() & "QBAMSettings.dat") Then
            ' Without a settings file POSButton stays disabled and Settings is an empty
            ' dictionary, so later lookups read Nothing.
            POSButton.Enabled = False
            Settings = New Collections.Specialized.ListDictionary
            MsgBox(My.Resources.PleaseCreateYourSettingsUnderToolsSettings)
        Else
            Dim sf As New SoapFormatter

            Dim cryptographer As New Cryptographer(New System.Security.Cryptography.RijndaelManaged)
            Dim strDecryptedSettings As String
            Dim strFileContents As String
            Try
                strFileContents = My.Computer.FileSystem.ReadAllText(getAppDirectory() & "QBAMSettings.dat")
                strDecryptedSettings = cryptographer.Decrypt(strFileContents)
                ' The decrypted text is turned back into UTF-8 bytes because SoapFormatter reads
                ' from a stream, not from a string.
                Dim mstr As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(strDecryptedSettings))

                Settings = DirectCast(sf.Deserialize(mstr), System.Collections.Specialized.ListDictionary)
            Catch ex As Exception
                Settings = New Collections.Specialized.ListDictionary
                MsgBox(My.Resources.PleaseCreateYourSettingsUnderToolsSettings)
            End Try
        End If
    End Sub

    Private Sub openHelpFile()
        Try
            ' The guide is opened through the shell by a path relative to the working directory; a
            ' failure shows its message under the help title.
            Process.Start("QMerchant_2_Guide.pdf")
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, My.Resources.HelpFileMessage)
        End Try

    End Sub

    ''' <summary>
    ''' Opens only today's transaction log, named by the date as yyyyMMdd followed by
    ''' "transactionlog.xml" and appended straight to getAppDirectory(); a missing file shows the
    ''' not-yet-available message.
    ''' </summary>
    Private Sub viewCurrentLogFile()
        Dim datestr As String = Date.Now.ToString("yyyyMMdd")
        Dim filename As String = getAppDirectory() & datestr & "transactionlog.xml"
        If Not My.Computer.FileSystem.FileExists(filename) Then
            'The filname is not valid
            MsgBox(My.Resources.TransactionLogNotYetAvailable, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Exit Sub
        End If
        Try
            Process.Start(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & " " & filename, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Like viewCurrentLogFile, but the day comes from the date dialog instead of the clock.
    ''' </summary>
    Private Sub viewLogFile()
        Dim datestr As String = getDateMonth("transactionlog.xml")

        Dim filename As String = getAppDirectory() & datestr & "transactionlog.xml"
        If Not My.Computer.FileSystem.FileExists(filename) Then
            'The filname is not valid
            MsgBox(My.Resources.TransactionLogNotYetAvailable, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Exit Sub
        End If
        Try
            Process.Start(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & " " & filename, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
        End Try
    End Sub

    Private Sub ccf_message(ByVal msg As String) Handles ccf.ccfMessage
        writeCommentToCurrentLog(msg)
    End Sub

    ''' <summary>
    ''' Restores the window from the tray; it becomes visible in the taskbar again because
    ''' SizeChanged hid it on minimize.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick


        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        Try
            ' Any error from re-showing the window in the taskbar is ignored.
            Me.ShowInTaskbar = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws arrows between buttons. p1 (30,30) is added to a button's corner to start a line and
    ''' p0 (0,30) to end it at the left edge, so a button at (15,106) starts at (45,136). The
    ''' connect and wait-for-payment arrows appear only outside virtual-terminal mode.
    ''' </summary>
    Private Sub MainForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim myPen As New Pen(Color.FromName(My.Resources.Main_ArrowColor))

        myPen.LineJoin = System.Drawing.Drawing2D.LineJoin.Round
        myPen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
        myPen.Width = 3.0F

        myPen.EndCap = System.Drawing.Drawing2D.LineCap.ArrowAnchor


        Dim p1 As New Point(30, 30)
        Dim p0 As New Point(0, 30)
        If vtName = String.Empty Then
            Dim p2 As Point
            e.Graphics.DrawLine(myPen, SelectQBBtn.Location + p1, POSButton.Location + p0)
            ' p2 is the elbow of the wait-for-payment to process-payment arrow: at process
            ' payment's x plus 30 and at POSButton's row height.
            p2 = New Point(ProcessPaymentBtn.Location.X + p1.X, POSButton.Location.Y + p0.Y)

            ' AnchorMask on the first leg leaves no arrowhead at the elbow; the arrow cap returns
            ' for the second leg.
            myPen.EndCap = System.Drawing.Drawing2D.LineCap.AnchorMask
            e.Graphics.DrawLine(myPen, POSButton.Location + p1, p2)
            myPen.EndCap = System.Drawing.Drawing2D.LineCap.ArrowAnchor
            ' The second leg ends 30 px right of and 60 px below process payment's top-left
            ' corner.
            e.Graphics.DrawLine(myPen, p2, ProcessPaymentBtn.Location + p0 + New Point(30, 30))
            myPen.Width = 1.5
            myPen.DashStyle = Drawing.Drawing2D.DashStyle.DashDot
            p2 = New Point(SettingsBtn.Location.X + p1.X, SelectQBBtn.Location.Y + p0.Y)
            e.Graphics.DrawLine(myPen, SettingsBtn.Location + p1, p2)
            e.Graphics.DrawLine(myPen, p2, SelectQBBtn.Location + p0)
        End If
        myPen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
        myPen.Width = 3.0F
        ' These two arrows and the dashed settings link below are drawn in both layouts.
        e.Graphics.DrawLine(myPen, ProcessPaymentBtn.Location + p1, ViewLogBtn.Location + p0)
        e.Graphics.DrawLine(myPen, ManualPaymentBtn.Location + p1, ProcessPaymentBtn.Location + p0)
        myPen.Width = 1.5
        myPen.DashStyle = Drawing.Drawing2D.DashStyle.DashDot
        Dim p3 As Point
        p3 = New Point(SettingsBtn.Location.X + p1.X, ManualPaymentBtn.Location.Y + p0.Y)
        e.Graphics.DrawLine(myPen, SettingsBtn.Location + p1, p3)
        e.Graphics.DrawLine(myPen, p3, ManualPaymentBtn.Location + p0)
        myPen.Dispose()
    End Sub

    ''' <summary>
    ''' Minimizing removes the window from the taskbar, leaving only the tray icon, whose
    ''' double-click restores it.
    ''' </summary>
    Private Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Me.WindowState = FormWindowState.Minimized Then
            Me.ShowInTaskbar = False
        End If
    End Sub

    Private Sub GetSalesReceiptMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetSalesReceiptMenu.Click
        processPOSSalesreceipt()
    End Sub

    ''' <summary>
    ''' The desktop type picks from recent transactions; any other type, empty included, goes to the
    ''' point-of-sale picker.
    ''' </summary>
    Private Sub POSButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles POSButton.Click
        If qbType = "QBD" Then
            processLastTransaction()
        Else
            processPOSSalesreceipt()
        End If

    End Sub

    Private Sub HelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpBtn.Click
        openHelpFile()
    End Sub

    Private Sub SettingsBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsBtn.Click
        openSettingsDialog()
    End Sub

    Private Sub ManualPaymentBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualPaymentBtn.Click
        openVirtualTerminal()
    End Sub

    Private Sub SelectQBBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectQBBtn.Click

        ' Without an OEM name the user chooses from the product list; with one the desktop type is
        ' set and connected at once.
        If oemName = String.Empty Then
            SelectQBListbox.Visible = True
        Else
            Dim QBversion As String = "QuickBooks Pro, Premiere"
            qbType = "QBD"
            startOperation(QBversion)
        End If

    End Sub

    ''' <summary>
    ''' Only the two listed texts change qbType; any other item keeps the previous qbType, so
    ''' startOperation reconnects with the type already set.
    ''' </summary>
    Private Sub SelectQBListbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectQBListbox.Click
        SelectQBListbox.Visible = False
        Dim QBversion As String = CStr(SelectQBListbox.SelectedItem)
        If QBversion = "Pro, Premier, Enterprise" Then
            qbType = "QBD"
        End If
        If QBversion = "Point of Sale" Then
            qbType = "QBPOS"
        End If
        startOperation(QBversion)

    End Sub

    Private Sub ViewLogBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogBtn.Click
        viewCurrentLogFile()
    End Sub

    Private Sub SupportMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SupportMenu.Click
        Dim SupportForm As New SupportDialog
        SupportForm.myparent = Me
        SupportForm.BringToFront()
        SupportForm.Show()

    End Sub

    Private Sub ViewApplicationLogMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewApplicationLogMenu.Click
        Dim datestr As String = getDateMonth("commonlog.txt")

        Dim filename As String = getAppDirectory() & datestr & "commonlog.txt"
        If Not My.Computer.FileSystem.FileExists(filename) Then
            'The filename is not valid
            MsgBox(My.Resources.LogNotYetAvailable, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Exit Sub
        End If

        Try
            Process.Start(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & " " & filename, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
        End Try
    End Sub

    Private Sub InitBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitBtn.Click
        initializeApplication()
    End Sub

    ''' <summary>
    ''' Asks the host, through qbAccess, to show a new sales receipt; an empty ID with "ADD" selects
    ''' the new-entry form.
    ''' </summary>
    Private Sub AccessSalesReceipt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetRPinQB.Click
        qbAccess.showTransaction("", "SalesReceipt", "ADD")
    End Sub


    Private Sub getInvinQBBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles getInvinQBBtn.Click
    End Sub

    ''' <summary>
    ''' The dialog marks the days that have a file matching the filter in the application directory;
    ''' the chosen date comes back as yyyyMMdd, which callers put in front of the log file name.
    ''' </summary>
    Private Function getDateMonth(ByVal filter As String) As String
        Dim DateMonthSelect As New DateMonthDialog
        DateMonthSelect.displayBoldDates(getAppDirectory, filter)
        DateMonthSelect.ShowDialog()
        Return DateMonthSelect.selectedDate.ToString("yyyyMMdd")
    End Function

    Private Sub ViewSalesLogMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewSalesLogMenu.Click
        ' Like the other log viewers: the picked day plus "saleslog.txt" in the application
        ' directory, with a message when that file does not exist.
        Dim datestr As String = getDateMonth("saleslog.txt")

        Dim filename As String = getAppDirectory() & datestr & "saleslog.txt"
        If Not My.Computer.FileSystem.FileExists(filename) Then
            'The filname is not valid
            MsgBox(My.Resources.SalesLogNotYetAvailable, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Exit Sub
        End If
        Try

            Process.Start(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & " " & filename, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
        End Try
    End Sub

    ''' <summary>
    ''' The stylesheet comes from the working directory and the log from the application directory;
    ''' the output overwrites Transactionreport.html there. Any failure, a missing stylesheet
    ''' included, shows the log-not-available message.
    ''' </summary>
    Private Sub TransactionReportMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransactionReportMenu.Click
        Dim t As New XslCompiledTransform
        Try

            t.Load("transactionreport.xsl")
            Dim datestr As String = getDateMonth("transactionlog.xml")
            t.Transform(getAppDirectory() & datestr & "transactionlog.xml", getAppDirectory() & "Transactionreport.html")
        Catch ex As Exception
            MsgBox(My.Resources.TransactionLogNotYetAvailable, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Exit Sub
        End Try
        Dim filename As String = getAppDirectory() & "Transactionreport.html"
        Try
            Process.Start(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & " " & filename, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the transaction report, but with the sales log and salesreport.html; here the date
    ''' is chosen before the stylesheet is loaded.
    ''' </summary>
    Private Sub SalesReportMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalesReportMenu.Click
        Dim t As New XslCompiledTransform
        Try

            Dim datestr As String = getDateMonth("saleslog.xml")
            t.Load("salesreport.xsl")
            t.Transform(getAppDirectory() & datestr & "saleslog.xml", getAppDirectory() & "salesreport.html")
        Catch ex As Exception
            MsgBox(My.Resources.SalesLogNotYetAvailable, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
            Exit Sub
        End Try
        Dim filename As String = getAppDirectory() & "salesreport.html"
        Try
            Process.Start(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString & " " & filename, MsgBoxStyle.Exclamation, My.Resources.ProblemMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a point-of-sale receipt by the reference typed in, trimmed, and shows its time,
    ''' cashier, total and each data extension. An empty entry or a cancelled box does nothing.
    ''' </summary>
    Private Sub ViewSalesReceiptByRefMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewSalesReceiptByRefMenu.Click
        Dim refNum As String = InputBox(My.Resources.EnterReferenceNumber)
        If refNum = String.Empty Then Exit Sub
        Dim retStr As New Text.StringBuilder

        Try
            Dim SRDoc As XmlDocument = qbAccess.GetPOSSalesreceiptbyRefNumber(refNum.Trim)
            If Not SRDoc.SelectSingleNode("//TimeCreated") Is Nothing Then
                retStr.Append("Date/Time: " & SRDoc.SelectSingleNode("//TimeCreated").InnerText & vbCrLf)
            End If
            If Not SRDoc.SelectSingleNode("//Cashier") Is Nothing Then
                retStr.Append("Cashier: " & SRDoc.SelectSingleNode("//Cashier").InnerText & vbCrLf)
            End If
            If Not SRDoc.SelectSingleNode("//Total") Is Nothing Then
                retStr.Append("Total: " & SRDoc.SelectSingleNode("//Total").InnerText & vbCrLf)
            End If
            retStr.Append(vbCrLf)

            Dim docNodes As XmlNodeList = SRDoc.SelectNodes("//DataExtRet")
            For Each docNode As XmlNode In docNodes
                ' Each node is cloned first: a copy has no parent, so the "//" path searches only
                ' that extension and finds its own name and value, not those of the first
                ' extension in the reply.
                Dim docName As String = docNode.Clone.SelectSingleNode("//DataExtName").InnerText
                Dim result As String = docNode.Clone.SelectSingleNode("//DataExtValue").InnerText
                retStr.Append(docName & ": " & result & vbCrLf)
            Next
        Catch ex As Exception
            writeCommentToCurrentLog(ex.Message.ToString)
        End Try

        ' When nothing was found, the text is only the added line break, which trims to empty, so
        ' no box appears; after a logged error any text gathered so far is still shown.
        If retStr.ToString.Trim = String.Empty Then Exit Sub

        MsgBox(retStr.ToString)

    End Sub

    ''' <summary>
    ''' The batch dialog gets the shared Settings and the current qbAccess, which is Nothing when no
    ''' host connection has been made.
    ''' </summary>
    Private Sub ProcessPaymentBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessPaymentBtn.Click
        Dim ppd As New ProcessBatchPayments
        ppd.myparent = Me
        ppd.Settings = Settings
        ppd.qbaccess = qbAccess
        ppd.ShowDialog()
    End Sub

    Private Sub ViewTransactionLogMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewTransactionLogMenu.Click
        viewLogFile()
    End Sub
End Class
