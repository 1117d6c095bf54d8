Imports System.Collections.Specialized

''' <summary>Information > About, the log views and the reports, picked from MainForm's menus.</summary>
Public Class ReportTests
    ''' <summary>
    ''' The day whose logs the tests write. Its yyyyMMdd form is the prefix of the file names used
    ''' below.
    ''' </summary>
    Private Shared ReadOnly Day As New Date(2024, 3, 14)

    Private Function StartMain() As GarvoLor.MainForm
        CleanAppDir()
        ' Empty settings, so nothing in the settings shapes the menus.
        Ui.SaveSettings(New ListDictionary)
        Dim main As GarvoLor.MainForm = OpenMain()
        Return main
    End Function

    ''' <summary>Clicks item; the day dialog that opens gets the day picked (and check run on its calendar) and OK.</summary>
    Private Sub Pick(ByVal item As MenuItem, ByVal picked As Date, Optional ByVal check As Action(Of MonthCalendar) = Nothing)
        ' The handler is set before the click so the day dialog opened by the menu item receives
        ' it. Check runs after SetDate, so it sees the calendar with the picked day set.
        Ui.OnDialog = Sub(f As Form)
                          Dim d = DirectCast(f, GarvoLor.DateMonthDialog)
                          d.MonthCalendar1.SetDate(picked)
                          If check IsNot Nothing Then check(d.MonthCalendar1)
                          d.OK_Button.PerformClick()
                      End Sub
        Ui.Run(Sub()
                   item.PerformClick()
                   Pump(300)
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndAfterAConnectionTheQuickBooksInfo()
        Dim main As GarvoLor.MainForm = StartMain()
        Try
            Dim shown As String = ""
            ' Reused twice, so the About box is compared before and after qbAccess is replaced.
            Dim about = Sub()
                            Ui.OnDialog = Sub(f As Form)
                                              Dim a = DirectCast(f, GarvoLor.AboutBox)
                                              shown = a.LabelVersion.Text & "|" & a.LabelQBInfo.Text
                                              f.Close()
                                          End Sub
                            Ui.Run(Sub() main.AboutMenu.PerformClick())
                        End Sub
            about()
            Assert.StartsWith("Version " & GetType(GarvoLor.MainForm).Assembly.GetName().Version.ToString, shown)
            Assert.EndsWith("|QuickBooks: ", shown)
            ' qbAccess is replaced without connecting, and the About box shows its QBInfo after
            ' "QuickBooks: ".
            main.qbAccess = New GarvoLor.qbAccessViaQBxml("QBD") With {.QBInfo = "QBDV13.0R1.0"}
            about()
            Assert.EndsWith("|QuickBooks: QBDV13.0R1.0", shown)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheDayDialogBoldsExactlyTheDaysThatHaveALog()
        Dim main As GarvoLor.MainForm = StartMain()
        Try
            ' Only names made of the eight-digit day followed directly by transactionlog.xml
            ' count. The commonlog file, the "old" name and the unpadded dashed date must not be
            ' bolded.
            For Each name As String In {"20240314transactionlog.xml", "20240302transactionlog.xml", "20240305commonlog.txt", "20240306oldtransactionlog.xml", "2024-3-7transactionlog.xml"}
                File.WriteAllText(AppDir() & name, "<Transactions/>")
            Next
            Dim bolded As Date() = Nothing
            Pick(main.TransactionReportMenu, Day, Sub(cal) bolded = cal.BoldedDates)
            ' Sorting makes the comparison independent of the order of BoldedDates.
            Assert.Equal({New Date(2024, 3, 2), Day}, bolded.OrderBy(Function(d) d).ToArray())
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheLogViewsOpenThePickedDaysLogOrSayItIsNotYetAvailable()
        Dim main As GarvoLor.MainForm = StartMain()
        Try
            ' No log exists for the day, so each of the four views shows its own message, in this
            ' order.
            Pick(main.ViewTransactionLogMenu, Day)
            Pick(main.ViewApplicationLogMenu, Day)
            Pick(main.TransactionReportMenu, Day)
            Pick(main.SalesReportMenu, Day)
            Assert.Equal({"Transaction log not yet available.", "Log not yet available.", "Transaction log not yet available.", "Sales log not yet available."}, Messages.ToArray())
            ' Today has the log of the start; opening it names that day's file.
            Messages.Clear()
            Pick(main.ViewApplicationLogMenu, Date.Today)
            Assert.Contains(Messages, Function(m) m.EndsWith(Date.Today.ToString("yyyyMMdd") & "commonlog.txt"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EachReportListsThePickedDaysEntries()
        Dim main As GarvoLor.MainForm = StartMain()
        ' The current directory is set to AppDir because the log names below are relative. It is
        ' restored in Finally.
        Dim here As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = AppDir()
        Try
            Dim request As New NameValueCollection From {{"x_type", "AUTH_CAPTURE"}, {"x_amount", "12.50"}, {"x_invoice_num", "INV-7"},
                                                         {"x_first_name", "Ada"}, {"x_last_name", "Lovelace"}, {"x_card_num", "4111111111111111"}}
            ' The response is split on '|'. Field 4 (AB12CD) is expected in the report as the code
            ' and field 6 (2001) as the transaction ID.
            GarvoLor.common.writeAnetLogFile("1|1|1|This transaction has been approved.|AB12CD|Y|2001|||".Split("|"c), request, Nothing, "20240314transactionlog.xml")
            request("x_amount") = "99.00"
            ' This entry goes to the next day's log. Its 99.00 must not appear, which shows that
            ' only the picked day's file is read.
            GarvoLor.common.writeAnetLogFile("1|1|1|Approved.|ZZ99|Y|2002|||".Split("|"c), request, Nothing, "20240315transactionlog.xml")
            Dim sale As New NameValueCollection From {{"Customer", "Ada Lovelace"}, {"InvoiceNum", "INV-7"}, {"Amount", "12.50"}, {"Provider", "Authorize.Net"}, {"TransID", "2001"}}
            ' The same sale is logged twice under different customers. Counting "<tr>" gives 3:
            ' one header row plus two entries.
            GarvoLor.common.appendLogEntry("20240314saleslog.xml", "Sales", "Sale", sale)
            sale("Customer") = "Charles Babbage"
            GarvoLor.common.appendLogEntry("20240314saleslog.xml", "Sales", "Sale", sale)

            Pick(main.TransactionReportMenu, Day)
            Dim html As String = File.ReadAllText(AppDir() & "Transactionreport.html")
            ' The card number must appear masked, with only its last four digits.
            For Each s As String In {"<th>Provider</th>", "<th>CardNumber</th>", "<td>AB12CD</td>", "<td>12.50</td>", "<td>Ada Lovelace</td>", "<td>XXXXXXXXXXXX1111</td>"}
                Assert.Contains(s, html)
            Next
            Assert.DoesNotContain("99.00", html)

            Pick(main.SalesReportMenu, Day)
            html = File.ReadAllText(AppDir() & "salesreport.html")
            Assert.Contains("Sales Report", html)
            Assert.Equal(3, html.Split({"<tr>"}, StringSplitOptions.None).Length - 1)
            Assert.Contains("<td>Charles Babbage</td>", html)
            Assert.Contains("<th>TransID</th>", html)
        Finally
            Environment.CurrentDirectory = here
            main.Close()
        End Try
    End Sub
End Class
