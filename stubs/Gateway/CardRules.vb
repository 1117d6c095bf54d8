' Stand-in for the card gateways' rules, shared by stubs/Gateway and stubs/PayPal (which compiles this file too):
' a card goes through when its number passes the Luhn check, its expiry month has not passed and the
' amount is above zero; the AVS and card-code results follow what was sent.
Friend Module CardRules
    Friend Function Luhn(ByVal number As String) As Boolean
        If number Is Nothing Then Return False
        number = number.Replace(" ", "").Replace("-", "")
        If number.Length < 12 OrElse number.Length > 19 Then Return False
        Dim sum As Integer = 0
        For i As Integer = 0 To number.Length - 1
            Dim c As Char = number(number.Length - 1 - i)
            If Not Char.IsDigit(c) Then Return False
            Dim d As Integer = AscW(c) - 48
            If i Mod 2 = 1 Then
                d *= 2
                If d > 9 Then d -= 9
            End If
            sum += d
        Next
        Return sum Mod 10 = 0
    End Function

    Friend Function Money(ByVal s As String) As Decimal
        Dim v As Decimal
        If Decimal.TryParse(s, NumberStyles.Number, CultureInfo.InvariantCulture, v) Then Return v
        Return 0
    End Function

    ' An expiry as month and four-digit year, from MMYY, MM/YY, MMYYYY or YYYY-MM (ARB).
    Friend Sub ReadExpiry(ByVal s As String, ByRef month As Integer, ByRef year As Integer)
        month = 0 : year = 0
        If s Is Nothing Then Exit Sub
        s = s.Trim()
        If s.Length = 7 AndAlso s(4) = "-"c Then s = s.Substring(5) & s.Substring(0, 4)
        s = s.Replace("/", "").Replace("-", "")
        If Not IsNumeric(s) OrElse (s.Length <> 4 AndAlso s.Length <> 6) Then Exit Sub
        month = CInt(s.Substring(0, 2))
        year = CInt(s.Substring(2))
        If year < 100 Then year += 2000
    End Sub

    ' Why a card payment cannot go through: "" when it can, else "number", "date", "expired" or "amount".
    Friend Function CardFault(ByVal number As String, ByVal month As Integer, ByVal year As Integer, ByVal amount As String) As String
        If Not Luhn(number) Then Return "number"
        If month < 1 OrElse month > 12 OrElse year < 1 OrElse year > 9998 Then Return "date"
        If New Date(year, month, 1).AddMonths(1) <= Date.Today Then Return "expired"
        If Money(amount) <= 0 Then Return "amount"
        Return ""
    End Function

    Friend Function AvsResult(ByVal address As String, ByVal zip As String) As String
        Dim a As Boolean = Not String.IsNullOrEmpty(address)
        Dim z As Boolean = Not String.IsNullOrEmpty(zip)
        If a AndAlso z Then Return "Y"
        If z Then Return "Z"
        If a Then Return "A"
        Return "B"
    End Function

    Friend Function CardCodeResult(ByVal code As String) As String
        Return If(String.IsNullOrEmpty(code), "P", "M")
    End Function
End Module
