Public Class StartTests
    <Fact>
    Public Sub FirstStartIsATrialThatAsksForSettingsAndLogsTheLogin()
        CleanAppDir()
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            Assert.EndsWith(" (Trial)", main.Text)
            Assert.Contains(Messages, Function(m) m.Contains("Please create your settings"))
            Dim log As String = File.ReadAllText(AppDir() & Date.Now.ToString("yyyyMMdd") & "commonlog.txt")
            Assert.Contains("Login: ", log)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MinimizedLeavesTheTaskbarAndTheTrayIconRestoresIt()
        CleanAppDir()
        SaveSettings(New Collections.Specialized.ListDictionary)
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            main.WindowState = FormWindowState.Minimized
            Pump(300)
            Assert.False(main.ShowInTaskbar)
            ' The tray icon's double-click, as the icon raises it.
            Dim raise = GetType(NotifyIcon).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            raise.Invoke(main.NotifyIcon1, New Object() {EventArgs.Empty})
            Assert.Equal(FormWindowState.Normal, main.WindowState)
            Assert.True(main.ShowInTaskbar)
        Finally
            main.Close()
        End Try
    End Sub
End Class
