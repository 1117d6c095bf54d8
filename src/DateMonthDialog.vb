' SHELL - to be filled by issue 7.
Public Class DateMonthDialog
    Inherits System.Windows.Forms.Form
    Public selectedDate As Date = Date.Today
    Public Sub displayBoldDates(ByVal folder As String, ByVal fileNameEnd As String)
    End Sub
End Class
