Imports System.IO
Imports System.Xml
Imports System.Collections.Specialized

''' <summary>
''' Helpers shared by every part of the program: the program's folder, the day's log files,
''' the transaction log, the gateways' result codes and this machine's identifiers.
''' </summary>
Public Module common

    ''' <summary>
    ''' Rijndael key and IV of the stored batch files (ANETSTORE..., HPSSTORE...) and of QBAMSettings.dat.
    ''' </summary>
    Public bkey() As Byte = {&H3A, &H91, &H5C, &H7E, &H12, &HD4, &H68, &HB0, &H2F, &H83, &HE5, &H49, &HA7, &H1C, &H6D, &HF2, _
                             &H55, &H0B, &HC8, &H37, &H9E, &H64, &H1A, &HD9, &H72, &H4F, &HB6, &H08, &HE3, &H2D, &H95, &H6A}
    Public biv() As Byte = {&H47, &HA2, &H1E, &H8C, &H63, &HF9, &H04, &HB7, &H5D, &H2A, &HC1, &H96, &H38, &HE0, &H7B, &H14}

    ''' <summary>
    ''' This machine's IP address, set by setOwnIPAddress at start.
    ''' </summary>
    Public myOwnIPAddress As String = "127.0.0.1"

    ''' <summary>
    ''' The program's own folder, ending with a path separator.
    ''' </summary>
    Public Function getAppDirectory() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        If Not dir.EndsWith(Path.DirectorySeparatorChar) Then dir &= Path.DirectorySeparatorChar
        Return dir
    End Function

    ''' <summary>
    ''' Appends a time-stamped line to the day's commonlog.txt.
    ''' </summary>
    Public Sub writeCommentToCurrentLog(ByVal msg As String)
        Try
            File.AppendAllText(getAppDirectory() & Date.Now.ToString("yyyyMMdd") & "commonlog.txt", _
                               Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & msg & Environment.NewLine)
        Catch ex As Exception
            ' A log that cannot be written never stops the program.
        End Try
    End Sub

    ''' <summary>
    ''' Writes text to fileName in the program's folder, appended or replacing the file.
    ''' </summary>
    Public Sub writeResult(ByVal text As String, ByVal fileName As String, ByVal showResult As Boolean, ByVal append As Boolean)
        Try
            If append Then
                File.AppendAllText(getAppDirectory() & fileName, text & Environment.NewLine)
            Else
                File.WriteAllText(getAppDirectory() & fileName, text & Environment.NewLine)
            End If
        Catch ex As Exception
        End Try
        If showResult Then MsgBox(text)
    End Sub

    ''' <summary>
    ''' The text of fileName in the program's folder, found whatever the case of its name.
    ''' </summary>
    Public Function readrequest(ByVal fileName As String) As String
        Dim fullName As String = getAppDirectory() & fileName
        If Not File.Exists(fullName) Then
            For Each f As String In Directory.GetFiles(getAppDirectory())
                If String.Compare(Path.GetFileName(f), fileName, True) = 0 Then
                    fullName = f
                    Exit For
                End If
            Next
        End If
        Return File.ReadAllText(fullName)
    End Function

    ''' <summary>
    ''' Thrown when QuickBooks does not answer a request.
    ''' </summary>
    Public Class QBException
        Inherits Exception
        Public QBRequest As String
        Public QBResponse As String
        Public QBMessage As String
        Public Overrides ReadOnly Property Message() As String
            Get
                Return QBMessage
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The HPS gateway's reply; setting hpsxml reads the other fields from it.
    ''' </summary>
    Public Class HPSResponse
        Public amount As String
        Public txtype As String
        Public hpsReason As String
        Public hpsError As String
        Public hpsResponseMessage As String
        Public hpsAuthCode As String = String.Empty
        Public hpsPNRef As String = String.Empty
        Public hpsAVS As String = String.Empty
        Public hpsCVV As String = String.Empty
        Private xml As XmlDocument

        Public Property hpsxml() As XmlDocument
            Get
                Return xml
            End Get
            Set(ByVal value As XmlDocument)
                xml = value
                hpsReason = nodeText("Result")
                hpsResponseMessage = nodeText("RespMSG")
                hpsAuthCode = nodeText("AuthCode")
                hpsPNRef = nodeText("PNRef")
                hpsAVS = nodeText("GetAVSResult")
                hpsCVV = nodeText("GetCVResult")
                If hpsReason <> "0" Then
                    hpsError = nodeText("Message")
                    If hpsError = String.Empty Then hpsError = hpsResponseMessage
                End If
            End Set
        End Property

        Private Function nodeText(ByVal name As String) As String
            Dim n As XmlNode = xml.SelectSingleNode("//" & name)
            If n Is Nothing Then Return String.Empty
            Return n.InnerText
        End Function
    End Class

    ''' <summary>
    ''' Adds one entry to the log fileName (in the program's folder), kept as one well-formed XML
    ''' document with root rootName; each value becomes a child element of the entry.
    ''' </summary>
    Public Sub appendLogEntry(ByVal fileName As String, ByVal rootName As String, ByVal entryName As String, ByVal values As NameValueCollection)
        Dim doc As New XmlDocument
        Dim fullName As String = getAppDirectory() & fileName
        If File.Exists(fullName) Then
            doc.Load(fullName)
        Else
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            doc.AppendChild(doc.CreateElement(rootName))
        End If
        Dim entry As XmlElement = doc.CreateElement(entryName)
        doc.DocumentElement.AppendChild(entry)
        AddSimpleElement(doc, entry, "Date", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        For Each k As String In values
            AddSimpleElement(doc, entry, k, values(k))
        Next
        doc.Save(fullName)
    End Sub

    ''' <summary>
    ''' The last four digits of a card number, the rest masked.
    ''' </summary>
    Private Function maskCard(ByVal card As String) As String
        If card Is Nothing Then Return String.Empty
        If card.Length <= 4 Then Return card
        Return New String("X"c, card.Length - 4) & card.Substring(card.Length - 4)
    End Function

    ''' <summary>
    ''' Logs an Authorize.Net reply; a card-present reply has every field one further on up to the
    ''' authorization code's neighbours, as ProcessBatchPayments reads it.
    ''' </summary>
    Public Sub writeAnetLogFile(ByVal responseValues() As String, ByVal requestFields As NameValueCollection, ByVal CPAccount As Object, ByVal fileName As String)
        Dim cp As Boolean = CPAccount IsNot Nothing AndAlso CBool(CPAccount)
        Dim v As New NameValueCollection
        Dim field = Function(i As Integer) As String
                        If i < responseValues.Length Then Return responseValues(i).Trim("|"c)
                        Return String.Empty
                    End Function
        Dim code As String = field(If(cp, 1, 0))
        v("Provider") = "Authorize.Net"
        v("Type") = requestFields("x_type")
        v("Result") = If(code = "1", "Approved", If(code = "2", "Declined", "Error"))
        v("ReasonCode") = field(2)
        v("ReasonText") = field(3)
        v("AuthCode") = field(4)
        v("AVS") = field(5)
        v("TransID") = field(If(cp, 7, 6))
        v("CVV") = If(cp, field(6), field(38))
        v("Amount") = requestFields("x_amount")
        v("InvoiceNum") = requestFields("x_invoice_num")
        v("Customer") = (requestFields("x_first_name") & " " & requestFields("x_last_name")).Trim
        v("CardNumber") = maskCard(requestFields("x_card_num"))
        appendLogEntry(fileName, "Transactions", "Transaction", v)
    End Sub

    ''' <summary>
    ''' Logs an HPS reply.
    ''' </summary>
    Public Sub writeHPSLogFile(ByVal resp As HPSResponse, ByVal fileName As String)
        Dim v As New NameValueCollection
        v("Provider") = "HPS"
        v("Type") = resp.txtype
        v("Result") = If(resp.hpsError Is Nothing, "Approved", "Declined")
        v("ReasonCode") = resp.hpsReason
        v("ReasonText") = If(resp.hpsError Is Nothing, resp.hpsResponseMessage, resp.hpsError)
        v("AuthCode") = resp.hpsAuthCode
        v("AVS") = resp.hpsAVS
        v("TransID") = resp.hpsPNRef
        v("CVV") = resp.hpsCVV
        v("Amount") = resp.amount
        appendLogEntry(fileName, "Transactions", "Transaction", v)
    End Sub

    ''' <summary>
    ''' The meaning of an address verification (AVS) result code.
    ''' </summary>
    Public Function getAVSExplain(ByVal code As String) As String
        Select Case code
            Case "A" : Return "Address (street) matches, ZIP does not"
            Case "B" : Return "Address information not provided for AVS check"
            Case "E" : Return "AVS error"
            Case "G" : Return "Non-U.S. card issuing bank"
            Case "N" : Return "No match on address (street) or ZIP"
            Case "P" : Return "AVS not applicable for this transaction"
            Case "R" : Return "Retry, system unavailable or timed out"
            Case "S" : Return "Service not supported by issuer"
            Case "U" : Return "Address information is unavailable"
            Case "W" : Return "Nine digit ZIP matches, address (street) does not"
            Case "X" : Return "Address (street) and nine digit ZIP match"
            Case "Y" : Return "Address (street) and five digit ZIP match"
            Case "Z" : Return "Five digit ZIP matches, address (street) does not"
            Case Else : Return "Unknown AVS result"
        End Select
    End Function

    ''' <summary>
    ''' The meaning of a card code (CVV2/CVC2/CID) result code.
    ''' </summary>
    Public Function getCVVExplain(ByVal code As String) As String
        Select Case code
            Case "M" : Return "Card code matches"
            Case "N" : Return "Card code does not match"
            Case "P" : Return "Card code not processed"
            Case "S" : Return "Card code should be on the card but was not indicated"
            Case "U" : Return "Issuer is not certified or has not provided the encryption key"
            Case Else : Return "Unknown card code result"
        End Select
    End Function

    ''' <summary>
    ''' Appends &lt;name&gt;value&lt;/name&gt; to parent.
    ''' </summary>
    Public Sub AddSimpleElement(ByVal doc As XmlDocument, ByVal parent As XmlElement, ByVal name As String, ByVal value As String)
        Dim elem As XmlElement = doc.CreateElement(name)
        elem.InnerText = value
        parent.AppendChild(elem)
    End Sub

    ''' <summary>
    ''' The value of one WMI property of the first object of a class, or empty where WMI is missing.
    ''' </summary>
    Private Function wmiValue(ByVal wmiClass As String, ByVal prop As String) As String
        Try
            Dim searcher As New System.Management.ManagementObjectSearcher("SELECT " & prop & " FROM " & wmiClass)
            For Each mo As System.Management.ManagementObject In searcher.Get()
                If mo(prop) IsNot Nothing Then Return mo(prop).ToString
            Next
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Public Function GetCPUID() As String
        Return wmiValue("Win32_Processor", "ProcessorId")
    End Function

    Public Function GetVolumeSerial() As String
        Return wmiValue("Win32_LogicalDisk", "VolumeSerialNumber")
    End Function

    Public Function GetMACAddress() As String
        Try
            For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If nic.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback Then
                    Dim mac As String = nic.GetPhysicalAddress().ToString
                    If mac <> String.Empty Then Return mac
                End If
            Next
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Public Function ToHexString(ByVal bytes() As Byte) As String
        Dim sb As New System.Text.StringBuilder
        For Each b As Byte In bytes
            sb.Append(b.ToString("X2"))
        Next
        Return sb.ToString
    End Function

    Public Sub setOwnIPAddress()
        Try
            For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName())
                If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    myOwnIPAddress = ip.ToString
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' How many copies of this program run.
    ''' </summary>
    Public Function CheckForDuplicateProcess() As Integer
        Return Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length
    End Function

    ''' <summary>
    ''' Frees memory the program no longer uses.
    ''' </summary>
    Public Sub SaveMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Module
