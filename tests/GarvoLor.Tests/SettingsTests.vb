''' <summary>
''' The Settings dialog, opened from MainForm's Settings button the way a user does.
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' Each key is a settings entry and also names a text box: the key plus "Box".
    ''' </summary>
    Private Shared ReadOnly TextKeys() As String = {"AuthNetLogin", "AuthNetTransKey", "AuthNetServer", "AuthNetARBServer", _
        "HPSUserName", "HPSPassword", "HPSServer", "PayPalUserName", "PayPalPassword", "PayPalSignature", "PayPalServer"}

    Private Shared Function Find(ByVal f As Control, ByVal name As String) As Object
        ' Searches nested controls and takes the first match. It throws if none exists. The Object
        ' result lets callers use the control's members late-bound.
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Function Joined(ByVal items As IEnumerable) As String
        Return String.Join(",", items.Cast(Of Object))
    End Function

    ''' <summary>Clicks Settings; fill gets the dialog once no message box of its loading is open.</summary>
    Private Shared Sub OpenSettings(ByVal main As GarvoLor.MainForm, ByVal fill As Action(Of Form))
        Dim ready As Action(Of Form) = Nothing
        ready = Sub(d)
                    ' While a message box raised by loading is open, the handler puts itself back
                    ' instead of filling, so fill runs on a later dialog.
                    If Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType().Name = "MessageBoxForm") Then
                        Ui.OnDialog = ready
                    Else
                        fill(d)
                    End If
                End Sub
        Ui.OnDialog = ready
        Ui.Run(Sub() main.SettingsBtn.PerformClick())
    End Sub

    <Fact>
    Public Sub OkStoresTheTypedValuesWhichTheRestartedProgramShowsAndActsOn()
        CleanAppDir()
        ' An empty ANETSTORE1.soap file counts as a stored batch. Process Payment is enabled only
        ' after Authorize.Net is chosen.
        File.WriteAllText(AppDir() & "ANETSTORE1.soap", "")
        Dim main As GarvoLor.MainForm = OpenMain()
        Dim main2 As GarvoLor.MainForm = Nothing
        Try
            Assert.False(main.ProcessPaymentBtn.Enabled)
            OpenSettings(main, Sub(d)
                                   ' Index 1 of qbtypeBox is stored as "QBD". Items 0 and 4 of
                                   ' txAllowedBox are stored as "SalesReceipt,Select Invoice".
                                   Find(d, "qbtypeBox").SelectedIndex = 1
                                   Find(d, "txAllowedBox").SetItemChecked(0, True)
                                   Find(d, "txAllowedBox").SetItemChecked(4, True)
                                   Find(d, "paymentAllowedBox").Text = "Visa,MasterCard"
                                   Find(d, "PaymentProviderBox").SelectedIndex = 0
                                   For Each k As String In TextKeys
                                       Find(d, k & "Box").Text = "v-" & k
                                   Next
                                   Find(d, "CPAccountBox").Checked = True
                                   Find(d, "OK_Button").PerformClick()
                               End Sub)
            ' Used at once: Authorize.Net with a stored batch lights Process Payment.
            Assert.True(main.ProcessPaymentBtn.Enabled)
            ' Neither the typed login nor the ListDictionary type name may appear in the file as
            ' plain text.
            Dim stored As String = File.ReadAllText(AppDir() & "QBAMSettings.dat")
            Assert.DoesNotContain("v-AuthNetLogin", stored)
            Assert.DoesNotContain("ListDictionary", stored)
            main.Close()

            ' The restart connects to QuickBooks desktop, whose payment methods the dialog then offers.
            Dim dir As New DirectoryInfo(AppDir())
            ' Finds the sample data by walking up, as CopyCompany does, but copies only the
            ' desktop company file.
            While Not File.Exists(Path.Combine(dir.FullName, "stubs", "QuickBooks", "QBCompany.xml"))
                dir = dir.Parent
            End While
            File.Copy(Path.Combine(dir.FullName, "stubs", "QuickBooks", "QBCompany.xml"), AppDir() & "QBCompany.xml", True)
            main2 = OpenMain()
            ' The restarted form reads the stored settings and connects to desktop QuickBooks.
            Assert.Equal("QBD", main2.qbType)
            Assert.True(main2.InitBtn.Enabled)
            Assert.True(main2.ProcessPaymentBtn.Enabled)
            Dim s = main2.Settings
            Assert.Equal("SalesReceipt,Select Invoice", s("txAllowed"))
            Assert.Equal("Visa,MasterCard", s("paymentAllowed"))
            ' CPAccount is stored as a Boolean, not as text.
            Assert.Equal(True, s("CPAccount"))

            Dim shown As New List(Of String)
            OpenSettings(main2, Sub(d)
                                    shown.Add(Find(d, "qbtypeBox").SelectedIndex.ToString)
                                    shown.Add(Find(d, "PaymentProviderBox").Text)
                                    shown.Add(Joined(Find(d, "txAllowedBox").CheckedItems))
                                    shown.Add(Joined(Find(d, "paymentAllowedList").Items))
                                    shown.Add(Joined(Find(d, "paymentAllowedList").CheckedItems))
                                    shown.Add(Find(d, "CPAccountBox").Checked.ToString)
                                    For Each k As String In TextKeys
                                        shown.Add(Find(d, k & "Box").Text)
                                    Next
                                    Find(d, "Cancel_Button").PerformClick()
                                End Sub)
            ' The payment method list joins the company's Cash and Check with the stored Visa and
            ' MasterCard, and only the stored two are checked.
            Assert.Equal("1|Authorize.Net|SalesReceipt,Select Invoice|Cash,Check,Visa,MasterCard|Visa,MasterCard|True|" & _
                         String.Join("|", TextKeys.Select(Function(k) "v-" & k)), String.Join("|", shown))
        Finally
            main.Close()
            If main2 IsNot Nothing Then main2.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CancelWritesNothingAndKeepsTheSettings()
        CleanAppDir()
        File.WriteAllText(AppDir() & "ANETSTORE1.soap", "")
        ' The provider is PayPal, so the batch file alone does not enable Process Payment.
        Ui.SaveSettings(New Collections.Specialized.ListDictionary From {{"PaymentProvider", "PayPal"}, {"AuthNetLogin", "old"}})
        Dim before As String = File.ReadAllText(AppDir() & "QBAMSettings.dat")
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            Dim kept = main.Settings
            Dim login As String = Nothing
            OpenSettings(main, Sub(d)
                                   login = Find(d, "AuthNetLoginBox").Text
                                   Find(d, "AuthNetLoginBox").Text = "new"
                                   ' Switching to Authorize.Net and then cancelling must change
                                   ' neither the file, nor the settings object (Assert.Same checks
                                   ' identity), nor the button.
                                   Find(d, "PaymentProviderBox").SelectedIndex = 0
                                   Find(d, "Cancel_Button").PerformClick()
                               End Sub)
            Assert.Equal("old", login)
            Assert.Equal(before, File.ReadAllText(AppDir() & "QBAMSettings.dat"))
            Assert.Same(kept, main.Settings)
            Assert.False(main.ProcessPaymentBtn.Enabled)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ATrialKeepsTestRequestsOn()
        CleanAppDir()
        ' The saved TestCheck value is False, yet on a trial the dialog shows it checked and
        ' disabled, and OK stores True.
        Ui.SaveSettings(New Collections.Specialized.ListDictionary From {{"TestCheck", False}})
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            Assert.True(main.trialApplicationState)
            Dim box As CheckBox = Nothing
            OpenSettings(main, Sub(d)
                                   box = Find(d, "TestCheckBox")
                                   Find(d, "OK_Button").PerformClick()
                               End Sub)
            Assert.True(box.Checked)
            Assert.False(box.Enabled)
            Assert.Equal(True, main.Settings("TestCheck"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutQuickBooksItsFieldsAreHiddenAndEveryKeyIsStored()
        CleanAppDir()
        Ui.SaveSettings(New Collections.Specialized.ListDictionary From {{"txAllowed", "Invoice"}, {"paymentAllowed", "Cash"}})
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            ' After this call the QuickBooks group is hidden. OK still stores every key: the
            ' earlier txAllowed and paymentAllowed, empty strings for qbtype, the provider and
            ' each text key, and a Boolean for CPAccount.
            main.vtApplication("VT001")
            Dim hidden As Boolean = False
            OpenSettings(main, Sub(d)
                                   hidden = Not Find(d, "QuickBooksGroup").Visible
                                   Find(d, "OK_Button").PerformClick()
                               End Sub)
            Assert.True(hidden)
            Dim s = main.Settings
            Assert.Equal("Invoice", s("txAllowed"))
            Assert.Equal("Cash", s("paymentAllowed"))
            Assert.Equal("", s("qbtype"))
            Assert.Equal("", s("PaymentProvider"))
            Assert.IsType(Of Boolean)(s("CPAccount"))
            For Each k As String In TextKeys
                Assert.Equal("", s(k))
            Next
        Finally
            main.Close()
        End Try
    End Sub
End Class
