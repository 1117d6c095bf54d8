Imports System.Collections.Specialized
Imports System.Runtime.Serialization.Formatters.Soap

''' <summary>
''' Shows and edits what QBAMSettings.dat holds. OK writes the file (a ListDictionary, SOAP
''' serialized and encrypted with Cryptographer, as MainForm.loadSettings reads it) and hands the
''' dictionary back in settings; Cancel writes nothing.
''' </summary>
Public Class Settings
    Public qbType As String
    Public trialApplicationState As Boolean
    Public qbAccess As qbAccessViaQBxml
    Public oemName As String
    Public vtName As String
    Public settings As ListDictionary

    ''' <summary>
    ''' The values stored for the entries of qbtypeBox, in the same order.
    ''' </summary>
    Private qbtypeValues() As String = {"", "QBD", "QBPOS"}

    ''' <summary>
    ''' The text keys edited in a text box named key &amp; "Box".
    ''' </summary>
    Private textKeys() As String = {"AuthNetLogin", "AuthNetTransKey", "AuthNetServer", "AuthNetARBServer", _
                                    "HPSUserName", "HPSPassword", "HPSServer", _
                                    "PayPalUserName", "PayPalPassword", "PayPalSignature", "PayPalServer"}

    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OK_Button.Text = My.Resources.OK
        Cancel_Button.Text = My.Resources.Cancel
        settings = readSettingsFile()

        qbtypeBox.SelectedIndex = Math.Max(0, Array.IndexOf(qbtypeValues, stored("qbtype")))
        For i As Integer = 0 To txAllowedBox.Items.Count - 1
            txAllowedBox.SetItemChecked(i, isListed(stored("txAllowed"), txAllowedBox.Items(i)))
        Next
        paymentAllowedBox.Text = stored("paymentAllowed")
        Dim methods As String = String.Empty
        If qbAccess IsNot Nothing Then methods = qbAccess.getPaymentMethods()
        ' QuickBooks offers its payment methods; without it they are typed.
        For Each m As String In methods.Split(","c)
            If m <> String.Empty Then paymentAllowedList.Items.Add(m, isListed(stored("paymentAllowed"), m))
        Next
        paymentAllowedList.Visible = paymentAllowedList.Items.Count > 0
        paymentAllowedBox.Visible = Not paymentAllowedList.Visible
        If paymentAllowedList.Visible Then paymentAllowedLabel.Text = "Payment methods to charge"

        PaymentProviderBox.SelectedIndex = PaymentProviderBox.Items.IndexOf(stored("PaymentProvider"))
        For Each key As String In textKeys
            box(key).Text = stored(key)
        Next
        TestCheckBox.Checked = settings("TestCheck") IsNot Nothing AndAlso CBool(settings("TestCheck"))
        CPAccountBox.Checked = settings("CPAccount") IsNot Nothing AndAlso CBool(settings("CPAccount"))

        ' A trial copy sends test requests only.
        If trialApplicationState Then
            TestCheckBox.Checked = True
            TestCheckBox.Enabled = False
        End If

        ' Without QuickBooks its fields are hidden; the rest moves up into their place.
        If vtName <> String.Empty Then
            QuickBooksGroup.Visible = False
            Dim shift As Integer = PaymentProviderLabel.Top - QuickBooksGroup.Top
            For Each c As Control In Controls
                If c IsNot QuickBooksGroup Then c.Top -= shift
            Next
            ClientSize = New Size(ClientSize.Width, ClientSize.Height - shift)
        End If
    End Sub

    ''' <summary>
    ''' The settings in QBAMSettings.dat, read as MainForm.loadSettings reads them, or none when
    ''' the file is missing or cannot be read.
    ''' </summary>
    Private Function readSettingsFile() As ListDictionary
        Dim fileName As String = getAppDirectory() & "QBAMSettings.dat"
        If Not My.Computer.FileSystem.FileExists(fileName) Then Return New ListDictionary
        Try
            Dim cryptographer As New Cryptographer(New System.Security.Cryptography.RijndaelManaged)
            Dim decrypted As String = cryptographer.Decrypt(My.Computer.FileSystem.ReadAllText(fileName))
            Dim sf As New SoapFormatter
            Return DirectCast(sf.Deserialize(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(decrypted))), ListDictionary)
        Catch ex As Exception
            writeCommentToCurrentLog("QBAMSettings.dat cannot be read: " & ex.Message)
            Return New ListDictionary
        End Try
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        settings("qbtype") = qbtypeValues(Math.Max(0, qbtypeBox.SelectedIndex))
        settings("txAllowed") = joinChecked(txAllowedBox)
        If paymentAllowedList.Visible Then
            settings("paymentAllowed") = joinChecked(paymentAllowedList)
        Else
            settings("paymentAllowed") = paymentAllowedBox.Text.Trim
        End If
        settings("PaymentProvider") = PaymentProviderBox.Text
        For Each key As String In textKeys
            settings(key) = box(key).Text.Trim
        Next
        settings("TestCheck") = TestCheckBox.Checked
        settings("CPAccount") = CPAccountBox.Checked

        Dim ms As New IO.MemoryStream
        Dim sf As New SoapFormatter
        sf.Serialize(ms, settings)
        Dim cryptographer As New Cryptographer(New System.Security.Cryptography.RijndaelManaged)
        IO.File.WriteAllText(getAppDirectory() & "QBAMSettings.dat", _
            cryptographer.Encrypt(System.Text.Encoding.UTF8.GetString(ms.ToArray())))
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The stored text of key, empty when the file holds none.
    ''' </summary>
    Private Function stored(ByVal key As String) As String
        If settings(key) Is Nothing Then Return String.Empty
        Return settings(key).ToString
    End Function

    Private Function box(ByVal key As String) As TextBox
        Return DirectCast(Controls.Find(key & "Box", True)(0), TextBox)
    End Function

    ''' <summary>
    ''' Whether item is one of the entries of the comma-joined list.
    ''' </summary>
    Private Function isListed(ByVal list As String, ByVal item As String) As Boolean
        Return Array.IndexOf(list.Split(","c), item) >= 0
    End Function

    Private Function joinChecked(ByVal list As CheckedListBox) As String
        Dim items As New List(Of String)
        For Each item As Object In list.CheckedItems
            items.Add(item.ToString)
        Next
        Return String.Join(",", items.ToArray())
    End Function
End Class
