Namespace My.Resources

    'The program's strings and images, read from Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GarvoLor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAccessQuickBooks() As String
            Get
                Return ResourceManager.GetString("CannotAccessQuickBooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAccessQuickBooksPOS() As String
            Get
                Return ResourceManager.GetString("CannotAccessQuickBooksPOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAccessQuickBooksPOSPleaseConsultTheGuidelinesOrContactSupport() As String
            Get
                Return ResourceManager.GetString("CannotAccessQuickBooksPOSPleaseConsultTheGuidelinesOrContactSupport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAccessQuickBooksPleaseConsultTheGuidelinesOrContactSupport() As String
            Get
                Return ResourceManager.GetString("CannotAccessQuickBooksPleaseConsultTheGuidelinesOrContactSupport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotStartQuickBooksNotificationsPleaseConsultTheGuidelinesOrContactSupport() As String
            Get
                Return ResourceManager.GetString("CannotStartQuickBooksNotificationsPleaseConsultTheGuidelinesOrContactSupport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChooseTheQuickBooksVersionYouAreUsing() As String
            Get
                Return ResourceManager.GetString("ChooseTheQuickBooksVersionYouAreUsing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClickToRetrieveCurrentPaymentTransactions() As String
            Get
                Return ResourceManager.GetString("ClickToRetrieveCurrentPaymentTransactions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CloseAndRestart() As String
            Get
                Return ResourceManager.GetString("CloseAndRestart", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfigureThisApplication() As String
            Get
                Return ResourceManager.GetString("ConfigureThisApplication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectToQuickBooks() As String
            Get
                Return ResourceManager.GetString("ConnectToQuickBooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoubleClickToOpen() As String
            Get
                Return ResourceManager.GetString("DoubleClickToOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterReferenceNumber() As String
            Get
                Return ResourceManager.GetString("EnterReferenceNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Enteryouremailaddress() As String
            Get
                Return ResourceManager.GetString("Enteryouremailaddress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EvvaTroProcessPayment() As String
            Get
                Return ResourceManager.GetString("EvvaTroProcessPayment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EvvaTroSupportRequest() As String
            Get
                Return ResourceManager.GetString("EvvaTroSupportRequest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FirstTimeApplicationInitialization() As String
            Get
                Return ResourceManager.GetString("FirstTimeApplicationInitialization", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GarvoLorDoubleClickToOpen() As String
            Get
                Return ResourceManager.GetString("GarvoLorDoubleClickToOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GarvoLorRegistration() As String
            Get
                Return ResourceManager.GetString("GarvoLorRegistration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HelpFileMessage() As String
            Get
                Return ResourceManager.GetString("HelpFileMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InitializationDonePleaseCloseQuickBooksAndRestartIt() As String
            Get
                Return ResourceManager.GetString("InitializationDonePleaseCloseQuickBooksAndRestartIt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidQuickBooksVersion() As String
            Get
                Return ResourceManager.GetString("InvalidQuickBooksVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LogNotYetAvailable() As String
            Get
                Return ResourceManager.GetString("LogNotYetAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_ArrowColor() As String
            Get
                Return ResourceManager.GetString("Main_ArrowColor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_BackColor() As String
            Get
                Return ResourceManager.GetString("Main_BackColor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_ManualPaymentBtnBackColor1() As String
            Get
                Return ResourceManager.GetString("Main_ManualPaymentBtnBackColor1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_PosButtonBackColor1() As String
            Get
                Return ResourceManager.GetString("Main_PosButtonBackColor1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_ProcessPaymentBackColor() As String
            Get
                Return ResourceManager.GetString("Main_ProcessPaymentBackColor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_SelectQBBtnBackColor1() As String
            Get
                Return ResourceManager.GetString("Main_SelectQBBtnBackColor1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_SelectQBBtnYellow() As String
            Get
                Return ResourceManager.GetString("Main_SelectQBBtnYellow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_SettingsBtnBackColor() As String
            Get
                Return ResourceManager.GetString("Main_SettingsBtnBackColor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_ViewLogBtnBackColor() As String
            Get
                Return ResourceManager.GetString("Main_ViewLogBtnBackColor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManPayBtnText() As String
            Get
                Return ResourceManager.GetString("ManPayBtnText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoSalesReceiptAvailable() As String
            Get
                Return ResourceManager.GetString("NoSalesReceiptAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoTransactionAvailable() As String
            Get
                Return ResourceManager.GetString("NoTransactionAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OKWillTransferTheLatestLogfileAndRequestResponseDataToTheEvvaTroSupportTeam() As String
            Get
                Return ResourceManager.GetString("OKWillTransferTheLatestLogfileAndRequestResponseDataToTheEvvaTroSupportTeam", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseCreateYourSettingsUnderToolsSettings() As String
            Get
                Return ResourceManager.GetString("PleaseCreateYourSettingsUnderToolsSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseDescribeYourProblem() As String
            Get
                Return ResourceManager.GetString("PleaseDescribeYourProblem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseEnterACorrectEmailAddressOtherwiseWeCannotAnswerYourQuestion() As String
            Get
                Return ResourceManager.GetString("PleaseEnterACorrectEmailAddressOtherwiseWeCannotAnswerYourQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseEnterAValidEmailAddress() As String
            Get
                Return ResourceManager.GetString("PleaseEnterAValidEmailAddress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseOpenQuickbooksAndSelectTheAppropriateCompanyFile() As String
            Get
                Return ResourceManager.GetString("PleaseOpenQuickbooksAndSelectTheAppropriateCompanyFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseUseAREALCompanyFile() As String
            Get
                Return ResourceManager.GetString("PleaseUseAREALCompanyFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Pleaseenteryoursupportquestion() As String
            Get
                Return ResourceManager.GetString("Pleaseenteryoursupportquestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProblemDescription() As String
            Get
                Return ResourceManager.GetString("ProblemDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProblemMessage() As String
            Get
                Return ResourceManager.GetString("ProblemMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessPaymentsWithoutQuickBooks() As String
            Get
                Return ResourceManager.GetString("ProcessPaymentsWithoutQuickBooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QBAM() As String
            Get
                Return ResourceManager.GetString("QBAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QBMerchant() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("QBMerchant", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property QuickBooksAccessError() As String
            Get
                Return ResourceManager.GetString("QuickBooksAccessError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegKeyInvalidForProduct() As String
            Get
                Return ResourceManager.GetString("RegKeyInvalidForProduct", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RetrieveASalesReceiptFromQuickBooksPointOfSale() As String
            Get
                Return ResourceManager.GetString("RetrieveASalesReceiptFromQuickBooksPointOfSale", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SalesLogNotYetAvailable() As String
            Get
                Return ResourceManager.GetString("SalesLogNotYetAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SendingRequest() As String
            Get
                Return ResourceManager.GetString("SendingRequest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShowHelpInformation() As String
            Get
                Return ResourceManager.GetString("ShowHelpInformation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SubscribeComplete() As String
            Get
                Return ResourceManager.GetString("SubscribeComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheAddressVerificationSystemAVSReturnedTheFollowingError() As String
            Get
                Return ResourceManager.GetString("TheAddressVerificationSystemAVSReturnedTheFollowingError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheCardCodeVerificationCCVReturnedTheFollowingError() As String
            Get
                Return ResourceManager.GetString("TheCardCodeVerificationCCVReturnedTheFollowingError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThereIsFreeSupportFor30DaysAfterInstallationYouCanPurchaseASupportTicketAtWwwEvvatroCom() As String
            Get
                Return ResourceManager.GetString("ThereIsFreeSupportFor30DaysAfterInstallationYouCanPurchaseASupportTicketAtWwwEvvatroCom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThereIsNOTransferOfInformationFromQuickBooksAvailable() As String
            Get
                Return ResourceManager.GetString("ThereIsNOTransferOfInformationFromQuickBooksAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooManyConcurrentUsersPleaseContactSupportForALicenseUpdate() As String
            Get
                Return ResourceManager.GetString("TooManyConcurrentUsersPleaseContactSupportForALicenseUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransactionLogNotYetAvailable() As String
            Get
                Return ResourceManager.GetString("TransactionLogNotYetAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnRegistrationDone() As String
            Get
                Return ResourceManager.GetString("UnRegistrationDone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnexpectedErrorFromQuickBooks() As String
            Get
                Return ResourceManager.GetString("UnexpectedErrorFromQuickBooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnregisterThisRegistrationKey() As String
            Get
                Return ResourceManager.GetString("UnregisterThisRegistrationKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ViewSRDatabyRef() As String
            Get
                Return ResourceManager.GetString("ViewSRDatabyRef", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ViewTheTransactionLogFile() As String
            Get
                Return ResourceManager.GetString("ViewTheTransactionLogFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitForAPaymentTransactionFromQuickBooksOr() As String
            Get
                Return ResourceManager.GetString("WaitForAPaymentTransactionFromQuickBooksOr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitForPayment() As String
            Get
                Return ResourceManager.GetString("WaitForPayment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouAreUsingAQuickBooksSampleCompanyFile() As String
            Get
                Return ResourceManager.GetString("YouAreUsingAQuickBooksSampleCompanyFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YourQuickbooksVersionDoesNotSupportGarvoLor() As String
            Get
                Return ResourceManager.GetString("YourQuickbooksVersionDoesNotSupportGarvoLor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YourRegistrationIsNotValidPleaseContactSupport() As String
            Get
                Return ResourceManager.GetString("YourRegistrationIsNotValidPleaseContactSupport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YourRegistrationKeyIsInvalidForThisProductPleaseContactSupportForRenewal() As String
            Get
                Return ResourceManager.GetString("YourRegistrationKeyIsInvalidForThisProductPleaseContactSupportForRenewal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YourUsagePeriodIsExpiredPleaseContactSupportForRenewal() As String
            Get
                Return ResourceManager.GetString("YourUsagePeriodIsExpiredPleaseContactSupportForRenewal", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
