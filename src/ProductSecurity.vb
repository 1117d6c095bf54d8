Imports System
Imports System.Data
Imports System.Web
Imports System.Windows.Forms
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Text
Imports System.Xml
Imports System.Collections.Specialized
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Management

''' <summary>
''' Keeps the registration state (key, dates, serial and two hashes) in a ListDictionary saved to
''' Settings.soap in the application directory. Keys are checked locally by their dash-separated
''' fields and then confirmed by a web licensing request. Each outcome is pushed to the caller form
''' through trialApplication, vtApplication, oemApplication or stopApplication.
''' </summary>
Public Class ProductSecurity
    ''' <summary>
    ''' Must be set before unregister, checkAppState or register runs, because each of them calls
    ''' methods on it.
    ''' </summary>
    Public caller As MainForm
    ''' <summary>
    ''' saveSettings copies the six fields into this dictionary before serializing it, and
    ''' loadSettings replaces the whole dictionary with the one read from disk.
    ''' </summary>
    Private settings As New ListDictionary

    Private assemblyinfo As String

    ''' <summary>
    ''' An empty serial marks a first run, and checkAppState then generates one.
    ''' </summary>
    Public serial As String = ""
    Private serialDate As DateTime
    Private regDate As DateTime
    Public regKey As String = ""
    Private qbam_id As String = ""
    Private sd_hash As String = ""
    ''' <summary>
    ''' Ends in "key=" so that the registration key can be appended directly, followed by the other
    ''' query parameters.
    ''' </summary>
    Private cUrl As String = "http://www.licensing.example/Merchant/check.asp?key="

    ''' <summary>
    ''' Opened under HKEY_LOCAL_MACHINE with write access requested; the value named by p1 is read
    ''' as the machine id that is sent to the server and mixed into both hashes.
    ''' </summary>
    Private osk As String = "Software\Microsoft\Windows\CurrentVersion"

    Private p1 As String = "ProductId"

    ''' <summary>
    ''' Only the emptiness of the typed text matters, because the request sends the stored regKey
    ''' rather than regInput. Success requires the server to echo that key back exactly; the key and
    ''' qbam_id are then cleared and saved, and the caller is switched to trial mode.
    ''' </summary>
    Public Function unregister() As Boolean
        loadSettings()
        Dim id As String
        Dim cpu As String
        Dim mac As String
        Dim cURL2 As String
        Dim answ As String
        Dim regInput As String = InputBox(My.Resources.UnregisterThisRegistrationKey, My.Resources.GarvoLorRegistration, regKey)
        ' InputBox returns an empty string on Cancel, so cancelling also leaves here and returns
        ' the default False.
        If regInput.Trim.Length = 0 Then Exit Function

        Dim ProductKey As RegistryKey = Registry.LocalMachine.OpenSubKey(osk, True)
        ' GetValue returns Nothing when the value is absent, and Nothing concatenates into the URL
        ' as an empty string.
        id = CType(ProductKey.GetValue(p1), String)

        cpu = common.GetCPUID()
        mac = common.GetMACAddress()

        Dim vol As String = common.GetVolumeSerial
        ' register=no marks a release. checkAppState and register build the same parameter set
        ' with check and yes.
        cURL2 = cUrl & regKey & "&rdate=" & regDate & "&serial=" & serial & "&sDate=" & serialDate & "&id=" & id & "&cpu=" & cpu & "&mac=" & mac & "&vol=" & vol & "&register=no"

        answ = Me.requestFromWeb(cURL2)
        ' The comparison is exact, so any other reply, including the EXCEPTION text from
        ' requestFromWeb, is shown to the user as the failure reason.
        If answ = regKey Then
            regKey = ""
            qbam_id = ""
            saveSettings()
            MsgBox(My.Resources.UnRegistrationDone)
            caller.trialApplication(True)
            Return True
        Else
            MsgBox(answ, MsgBoxStyle.Exclamation)
            Return False
        End If


    End Function
    ''' <summary>
    ''' Returns the whole response body as text and never throws: any failure becomes a string
    ''' starting with "EXCEPTION", and checkAppState recognises that prefix.
    ''' </summary>
    Private Function requestFromWeb(ByVal q_url As String) As String
        Dim strResult As String = ""
        Dim srIn As IO.StreamReader = Nothing
        Dim resStream As IO.Stream = Nothing
        Dim wresp As WebResponse = Nothing

        Try

            Dim wreq As WebRequest = System.Net.WebRequest.Create(q_url)
            wresp = wreq.GetResponse()

            resStream = wresp.GetResponseStream()
            srIn = New IO.StreamReader(resStream)
            strResult = srIn.ReadToEnd

        Catch ex As Exception
            strResult = "EXCEPTION Cannot connect to the Internet! " & vbNewLine & ex.Message.ToString
        Finally
            ' Closing the reader also closes the response stream beneath it, and the response
            ' itself is closed separately.
            If Not (srIn Is Nothing) Then
                srIn.Close()
            End If

            If Not (wresp Is Nothing) Then
                wresp.Close()
            End If

        End Try
        Return strResult
    End Function


    ''' <summary>
    ''' Reads fields just left of the last dash. For example, "ABC-08U7-1A2B" has its last dash at
    ''' index 8, giving montageProd "7", pSku "U" and pyear "08", and the U table then accepts
    ''' majorVersion "18".
    ''' </summary>
    Public Function checkQBProduct(ByVal pname As String, ByVal majorVersion As String) As Boolean
        checkQBProduct = True
        If (Me.regKey.Length = 0) Then
            Return True
        End If
        Dim montageProd As String
        Dim q As Integer
        q = Me.regKey.LastIndexOf("-")
        Try
            montageProd = Me.regKey.Substring(q - 1, 1)
            Dim pSku As String = Me.regKey.Substring(q - 2, 1)
            Dim pyear As String = Me.regKey.Substring(q - 4, 2)
            checkQBProduct = False
            ' Each table pairs every pyear with exactly one majorVersion. The U table differs from
            ' C and G from "05" onward.
            Select Case pSku
                Case "T" : Return True
                Case "U"
                    If pyear = "03" And majorVersion = "12" Then checkQBProduct = True
                    If pyear = "04" And majorVersion = "13" Then checkQBProduct = True
                    If pyear = "05" And majorVersion = "15" Then checkQBProduct = True
                    If pyear = "06" And majorVersion = "16" Then checkQBProduct = True
                    If pyear = "07" And majorVersion = "17" Then checkQBProduct = True
                    If pyear = "08" And majorVersion = "18" Then checkQBProduct = True
                Case "C"
                    If pyear = "03" And majorVersion = "12" Then checkQBProduct = True
                    If pyear = "04" And majorVersion = "13" Then checkQBProduct = True
                    If pyear = "05" And majorVersion = "14" Then checkQBProduct = True
                    If pyear = "06" And majorVersion = "15" Then checkQBProduct = True
                    If pyear = "07" And majorVersion = "16" Then checkQBProduct = True
                    If pyear = "08" And majorVersion = "17" Then checkQBProduct = True
                Case "G"
                    If pyear = "03" And majorVersion = "12" Then checkQBProduct = True
                    If pyear = "04" And majorVersion = "13" Then checkQBProduct = True
                    If pyear = "05" And majorVersion = "14" Then checkQBProduct = True
                    If pyear = "06" And majorVersion = "15" Then checkQBProduct = True
                    If pyear = "07" And majorVersion = "16" Then checkQBProduct = True
                    If pyear = "08" And majorVersion = "17" Then checkQBProduct = True
            End Select

            ' A table match is final; otherwise the product name decides.
            If checkQBProduct = True Then Return checkQBProduct
            Select Case pSku
                ' SKUs without a case here, including U, C or G keys that missed their table,
                ' return False.
                Case "O" : checkQBProduct = False '"Simple Start"
                ' Matching is case-insensitive because pname is upper-cased, and the marker must
                ' sit after the first character.
                Case "P" : checkQBProduct = pname.ToUpper.IndexOf("PRO") > 0  '"Pro"
                Case "Q" : checkQBProduct = pname.ToUpper.IndexOf("PREMIER") > 0  '"Premier"
                Case "S" : checkQBProduct = pname.ToUpper.IndexOf("SIMPLE START") > 0  '"Simple Start"
                Case "E" : checkQBProduct = pname.ToUpper.IndexOf("ENTERPRISE") > 0 '"Enterprise"
                Case "T" : Return True
                Case Else : Return False
            End Select
            If checkQBProduct = False Then Return False

            ' The name must also contain the two-digit pyear, for example "08".
            checkQBProduct = (pname.IndexOf(pyear) > 0)
        Catch ex As Exception
            ' The value set last before the failure is returned.
            common.writeCommentToCurrentLog(pname & " " & Me.regKey & " " & ex.Message & " " & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Works in two stages. A running process's window title must contain BASIC for SKU V or PRO
    ''' for SKU W. After that, the highest Version in possvrxml must equal pyear as a number.
    ''' highVersion is only logged.
    ''' </summary>
    Public Function checkQBPOSProduct(ByVal highVersion As String, ByVal possvrxml As String) As Boolean
        checkQBPOSProduct = False
        If (Me.regKey.Length = 0) Then
            Return True
        End If
        Dim montageProd As String
        Dim q As Integer
        q = Me.regKey.LastIndexOf("-")
        Try
            montageProd = Me.regKey.Substring(q - 1, 1)
            'pos 5.0 and later = "Basic" V
            'pos pro 5.0 and later = "Pro" W

            Dim pSku As String = Me.regKey.Substring(q - 2, 1)
            Dim pyear As String = Me.regKey.Substring(q - 4, 2)
            ' For any other SKU ptype stays empty, and IndexOf of an empty string returns 0, which
            ' is not above 0, so no title matches and "POS Name not found" is logged.
            Dim ptype As String = String.Empty

            If pSku = "O" Then Return False 'simple start not applicable to pos
            If pSku = "T" Then Return True 'trial version of POS
            If pSku = "V" Then ptype = "BASIC"
            If pSku = "W" Then ptype = "PRO"


            ' Processes without a window have an empty MainWindowTitle, and the scan stops at the
            ' first match.
            Dim p() As Process = Process.GetProcesses
            Dim i As Integer
            Dim pname As String

            If p.Length > 0 Then
                For i = 0 To p.Length - 1
                    pname = p(i).MainWindowTitle
                    checkQBPOSProduct = (pname.ToUpper.IndexOf(ptype) > 0)
                    If checkQBPOSProduct Then Exit For
                Next
            End If
            If Not checkQBPOSProduct Then
                common.writeCommentToCurrentLog("POS Name not found: " & ptype)
                Return False
            End If
            ' Reset so that from here only the XML outcome or the version comparison can make the
            ' result True.
            checkQBPOSProduct = False
            Dim foundRelease As Integer = 0
            Try
                common.writeCommentToCurrentLog("HV " & highVersion)
                common.writeCommentToCurrentLog("XML " & possvrxml)
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(possvrxml)
                ' Selects Version elements at any depth. Each one is parsed as an Int16 and the
                ' largest is kept; if there are none, foundRelease stays 0.
                Dim oSearchNodes As XmlNodeList = xmlDoc.SelectNodes("//Version")
                Dim xmlEle As XmlNode
                Dim testRelease As Integer
                For Each xmlEle In oSearchNodes
                    testRelease = Convert.ToInt16(xmlEle.InnerText)
                    If testRelease > foundRelease Then foundRelease = testRelease
                Next
            Catch ex2 As Exception
                common.writeCommentToCurrentLog(ex2.Message.ToString)
                ' A malformed document or a non-numeric Version leaves the result True, because
                ' the comparison below never sets False.
                checkQBPOSProduct = True
            End Try



            ' For example, pyear "08" becomes 8 and matches a highest Version of 8. A non-numeric
            ' pyear throws here and reaches the outer handler, which also returns True.
            If Convert.ToInt16(pyear) = foundRelease Then
                checkQBPOSProduct = True
            Else
                common.writeCommentToCurrentLog("POS Version not found: " & foundRelease.ToString & " required: " & pyear)
            End If

        Catch ex As Exception
            common.writeCommentToCurrentLog(highVersion & " " & Me.regKey & " " & ex.Message & " " & ex.StackTrace)
            checkQBPOSProduct = True
        End Try
    End Function
    ''' <summary>
    ''' Hashes with MD5 the bytes of the text in the system default code page and returns them as
    ''' hex through common.ToHexString, so the same text can hash differently on machines with
    ''' different code pages.
    ''' </summary>
    Private Function CreateHash(ByVal SecretInformation As String) As String
        Dim md5Cryp As New MD5CryptoServiceProvider
        Dim bNewP As Byte()
        bNewP = md5Cryp.ComputeHash(System.Text.Encoding.Default.GetBytes(SecretInformation))
        Return common.ToHexString(bNewP)
    End Function
    ''' <summary>
    ''' FileMode.Create truncates any existing file. Serialization errors are swallowed, but a
    ''' failure to open the file is outside the Try and propagates to the caller.
    ''' </summary>
    Public Sub saveSettings()

        settings("RegistrationKey") = regKey
        settings("RegistrationDate") = regDate

        settings("serial") = serial
        settings("serialDate") = serialDate
        settings("qbam_id") = qbam_id
        settings("sd_hash") = sd_hash
        Dim formatter As New SoapFormatter
        Dim soapstream As Stream = New FileStream(common.getAppDirectory() & "Settings.soap", FileMode.Create, FileAccess.Write, FileShare.None)
        Try
            formatter.Serialize(soapstream, Me.settings)
        Catch
            'ignore errors on save!
        Finally
            soapstream.Close()
        End Try
    End Sub
    ''' <summary>
    ''' If the file is missing, the fields keep their current values. If reading fails partway, the
    ''' fields assigned before the failure keep their new values. A missing DateTime entry converts
    ''' from Nothing to DateTime.MinValue.
    ''' </summary>
    Private Sub loadSettings()
        Dim st As FileStream
        Dim formatter As New SoapFormatter
        Try
            st = New FileStream(common.getAppDirectory() & "Settings.soap", FileMode.Open, FileAccess.Read)
        Catch
            'we should migrate from older versions, for now just skip...
            Return
        End Try
        Try
            settings = CType(formatter.Deserialize(st), ListDictionary)
            regKey = CType(settings("RegistrationKey"), String)

            regDate = CType(settings("RegistrationDate"), DateTime)

            serial = CType(settings("serial"), String)
            serialDate = CType(settings("serialDate"), DateTime)
            qbam_id = CType(settings("qbam_id"), String)
            sd_hash = CType(settings("sd_hash"), String)

        Catch ex As Exception
            'yes, it was not ok, user may try again.. :-(
        Finally
            st.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Runs in this order: load settings, create the serial on first run, require a key, set the VT
    ''' and OEM flags, check expiry, check the product digit, check concurrent use, then confirm
    ''' with the server.
    ''' </summary>
    Public Function checkAppState() As Boolean
        loadSettings()
        common.setOwnIPAddress()
        Dim dateStamp As String
        Dim regduration As Double
        Dim regExpireDate As DateTime

        Dim ProductKey As RegistryKey = Registry.LocalMachine.OpenSubKey(osk, True)
        Dim id As String
        id = CType(ProductKey.GetValue(p1), String)
        If serial = "" Then
            ' The serial is the minutes elapsed since the base date, in hex, followed by "-QBAM";
            ' for example, 255 minutes gives "FF-QBAM".
            serial = Hex(DateDiff("n", #3/1/1967#, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) & "-QBAM"
            ' The string is converted back to a DateTime through the current culture, which drops
            ' the fractional seconds before the hash is taken.
            Me.serialDate = Now.ToString
            sd_hash = CreateHash(id & serialDate)
            saveSettings()
            caller.trialApplication(True)
            Return False
        End If
        If regKey.Length = 0 Then
            caller.trialApplication(True)
            Return False
        End If

        ' The key must contain a dash, or Substring(0, -1) throws, and nothing here catches it.
        Dim regtype As String = regKey.Substring(0, regKey.IndexOf("-"))

        ' Only a first field starting with VT or OEM is passed on; otherwise an empty string
        ' clears that mode on the caller.
        If regtype.ToUpper.StartsWith("VT") Then
            caller.vtApplication(regtype)

        Else
            caller.vtApplication(String.Empty)
        End If

        Dim regtypealphas As String = regKey.Substring(0, regKey.IndexOf("-"))
        If regtypealphas.ToUpper.StartsWith("OEM") Then
            caller.oemApplication(regtypealphas)
        Else
            caller.oemApplication(String.Empty)
        End If

        ' The last field is a hex count of minutes; Val stops parsing at the first non-hex
        ' character. For example, "1A2B" gives 6699 minutes after the base date.
        Dim zs As Integer = regKey.LastIndexOf("-")
        dateStamp = regKey.Substring(zs + 1)

        regduration = Val("&H" & dateStamp)

        regExpireDate = DateAdd("n", regduration, #3/1/1967#)
        ' Allows six days of grace after the decoded expiry date.
        If Now > DateAdd("D", 6, regExpireDate) Then
            MsgBox(My.Resources.YourUsagePeriodIsExpiredPleaseContactSupportForRenewal)
            caller.trialApplication(True)
            Return False
        End If
        Dim pkey As String
        ' The character just before the last dash must be 7 or 9, and 9 also forces VT009 over the
        ' flag set earlier.
        pkey = regKey.Substring(zs - 1, 1)
        If Not (pkey = "7" Or pkey = "9") Then
            MsgBox(My.Resources.YourRegistrationKeyIsInvalidForThisProductPleaseContactSupportForRenewal)
            caller.trialApplication(True)
            Return False
        End If
        If pkey = "9" Then caller.vtApplication("VT009")

        Dim dupl As Integer = common.CheckForDuplicateProcess()

        If dupl > 1 Then
            Dim cUsers As Integer
            Dim cU As String = regKey.Substring(0, regKey.IndexOf("-"))

            'multiple users
            If cU.StartsWith("M") Then
                cU = cU.Replace("M", "")
                cUsers = CInt(Val("&H" & cU))
                If dupl > cUsers Then

                    MsgBox(My.Resources.TooManyConcurrentUsersPleaseContactSupportForALicenseUpdate)
                    caller.trialApplication(True)
                    Return False
                End If
            Else
                MsgBox(My.Resources.TooManyConcurrentUsersPleaseContactSupportForALicenseUpdate)
                caller.trialApplication(True)

            End If

        End If

        Dim cpu As String
        Dim mac As String
        Dim cURL2 As String
        Dim answ As String

        cpu = common.GetCPUID()
        mac = common.GetMACAddress()

        Dim vol As String = common.GetVolumeSerial

        ' rdate here is the decoded expiry date, whereas unregister sends the stored regDate.
        cURL2 = cUrl & regKey & "&rdate=" & regExpireDate & "&serial=" & serial & "&sDate=" & serialDate & "&id=" & id & "&cpu=" & cpu & "&mac=" & mac & "&vol=" & vol & "&register=check"
        answ = Me.requestFromWeb(cURL2)

        ' Reply prefixes are tested in this order. MSG and EXCEPTION return True after showing the
        ' text, so a failed connection does not stop the start.
        If answ.StartsWith("EXIT") Then
            MsgBox(answ)
            caller.stopApplication()
            Return False
        End If

        If answ.StartsWith("MSG") Then
            MsgBox(answ)
            Return True
        End If

        If answ.StartsWith("DESTROY") Then
            caller.stopApplication()
            Return False
        End If

        If answ.StartsWith("EXCEPTION") Then
            MsgBox(answ)
            Return True
        End If


        ' Any other reply must echo the key exactly.
        If regKey <> answ Then
            MsgBox(answ & vbNewLine & My.Resources.YourRegistrationIsNotValidPleaseContactSupport, MsgBoxStyle.Exclamation)
            caller.trialApplication(True)
            Return False
        End If

    End Function
    ''' <summary>
    ''' The local regKey shadows the field, so the stored key changes only when the server echoes
    ''' the typed key back. The same local expiry and product-digit checks as in checkAppState run
    ''' first.
    ''' </summary>
    Public Function register() As Boolean
        loadSettings()

        Dim regduration As Double
        Dim regExpireDate As DateTime

        Dim cpu As String
        Dim id As String
        Dim mac As String
        Dim cURL2 As String
        Dim answ As String

        Dim regDialog As New RegEntry
        Dim res As DialogResult = regDialog.ShowDialog()
        ' Cancelling returns the default False without changing the caller's mode.
        If res = DialogResult.Cancel Then Exit Function
        Dim regKey As String = regDialog.TextBox1.Text
        If regKey.Trim.Length = 0 Then
            caller.trialApplication(True)
            Return False
        End If


        Dim zs As Integer = regKey.LastIndexOf("-")
        Dim dateStamp As String = regKey.Substring(zs + 1)
        regduration = Val("&H" & dateStamp)
        regExpireDate = DateAdd("n", regduration, #3/1/1967#)

        If Now > DateAdd("D", 6, regExpireDate) Then
            MsgBox(My.Resources.YourUsagePeriodIsExpiredPleaseContactSupportForRenewal)
            caller.trialApplication(True)
            Return False
        End If
        Dim pkey As String
        pkey = regKey.Substring(zs - 1, 1)

        If Not (pkey = "7" Or pkey = "9") Then
            MsgBox(My.Resources.RegKeyInvalidForProduct)
            caller.trialApplication(True)
            Return False
        End If

        Dim ProductKey As RegistryKey = Registry.LocalMachine.OpenSubKey(osk, True)
        id = CType(ProductKey.GetValue(p1), String)


        cpu = common.GetCPUID()
        mac = common.GetMACAddress()

        Dim vol As String = common.GetVolumeSerial

        ' serial and serialDate come from the loaded settings, so they stay empty until
        ' checkAppState has created them.
        cURL2 = cUrl & regKey & "&rdate=" & regExpireDate & "&serial=" & serial & "&sDate=" & serialDate & "&id=" & id & "&cpu=" & cpu & "&mac=" & mac & "&vol=" & vol & "&register=yes"
        answ = Me.requestFromWeb(cURL2)

        If answ = regKey Then
            Me.regKey = regKey
            ' qbam_id ties the new key to the machine id read above.
            qbam_id = CreateHash(id & Me.regKey)
            saveSettings()

            caller.trialApplication(False)
            MsgBox(My.Resources.CloseAndRestart)
            ' Restarts the application only after the new key has been saved.
            Application.Restart()
        Else
            MsgBox(answ, MsgBoxStyle.Exclamation)
        End If

    End Function
End Class
