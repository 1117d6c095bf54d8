''' <summary>
''' Tests start-up from a cleaned program folder: each test opens the main window while message
''' boxes are answered, checks what it shows or logs, then closes it.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstStartIsATrialThatAsksForSettingsAndLogsTheLogin()
        CleanAppDir()
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            Assert.EndsWith(" (Trial)", main.Text)
            Assert.Contains(Messages, Function(m) m.Contains("Please create your settings"))
            ' The day's log file is named by today's date as yyyyMMdd followed by commonlog.txt.
            Dim log As String = File.ReadAllText(AppDir() & Date.Now.ToString("yyyyMMdd") & "commonlog.txt")
            Assert.Contains("Login: ", log)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ASettingsFileThatCannotBeReadAsksForSettings()
        CleanAppDir()
        File.WriteAllText(AppDir() & "QBAMSettings.dat", "garbage")
        Dim main As GarvoLor.MainForm = OpenMain()
        Try
            Assert.True(main.Visible)
            Assert.Contains(Messages, Function(m) m.Contains("Please create your settings"))
            ' An unreadable settings file leaves the window's settings empty without stopping
            ' start-up.
            Assert.Empty(main.Settings)
        Finally
            main.Close()
        End Try
    End Sub
End Class
