Imports System.Collections.Generic
Imports System.Reflection

''' <summary>
''' Drives the program's windows the way a user does: message boxes and modal dialogs that the
''' code under test opens are answered from a timer on the same UI loop.
''' </summary>
Public Module Ui
    ''' <summary>Text of every message box answered so far.</summary>
    Public Messages As New List(Of String)
    ''' <summary>Called for each modal form (not a message box) that opens; it fills and closes it.</summary>
    Public OnDialog As Action(Of Form)

    Private WithEvents answerTimer As Timer

    Public Function MessageText(ByVal f As Form) As String
        For Each fi As FieldInfo In f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            If fi.FieldType Is GetType(String) AndAlso fi.Name.ToLower.Contains("text") Then
                Dim v As String = CStr(fi.GetValue(f))
                If v IsNot Nothing Then Return v
            End If
        Next
        Return f.Text
    End Function

    ''' <summary>Runs action while message boxes are answered with their default button.</summary>
    Public Sub Run(ByVal action As Action)
        Dim t As New Timer With {.Interval = 50}
        answerTimer = t
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            answerTimer = Nothing
        End Try
    End Sub

    Private Sub answerTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerTimer.Tick
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If Not f.Modal Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(MessageText(f))
                f.DialogResult = DialogResult.OK
                f.Close()
            ElseIf OnDialog IsNot Nothing Then
                Dim d As Action(Of Form) = OnDialog
                OnDialog = Nothing
                d(f)
            End If
        Next
    End Sub

    ''' <summary>Lets the UI loop run for ms milliseconds (timers tick, forms paint).</summary>
    Public Sub Pump(ByVal ms As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>The program's folder, where it keeps its settings and logs.</summary>
    Public Function AppDir() As String
        Return GarvoLor.common.getAppDirectory()
    End Function

    ''' <summary>Removes the settings, logs and stored batches a former test left.</summary>
    Public Sub CleanAppDir()
        For Each pattern As String In {"QBAMSettings.dat", "Settings.soap", "*log.txt", "*log.xml", "*STORE*", "*.html", "*QBXML*.txt", "Subscription.txt", "*authorize.txt"}
            For Each f As String In Directory.GetFiles(AppDir(), pattern)
                File.Delete(f)
            Next
        Next
        Messages.Clear()
        OnDialog = Nothing
    End Sub

    ''' <summary>Writes QBAMSettings.dat as the Settings dialog does, so MainForm starts with these values.</summary>
    Public Sub SaveSettings(ByVal values As Collections.Specialized.ListDictionary)
        Dim ms As New MemoryStream
        Dim sf As New Runtime.Serialization.Formatters.Soap.SoapFormatter
        sf.Serialize(ms, values)
        Dim c As New GarvoLor.Cryptographer(New Security.Cryptography.RijndaelManaged)
        File.WriteAllText(AppDir() & "QBAMSettings.dat", c.Encrypt(Text.Encoding.UTF8.GetString(ms.ToArray())))
    End Sub

    ''' <summary>Starts the program's main window, as the start command does.</summary>
    Public Function OpenMain() As GarvoLor.MainForm
        Dim main As New GarvoLor.MainForm
        Run(Sub()
                main.Show()
                Pump(200)
            End Sub)
        Return main
    End Function
End Module
