''' <summary>
''' Asks for the day whose log or report is wanted. The days for which a log exists are shown in
''' bold; selectedDate is the day picked (today when none is picked).
''' </summary>
Public Class DateMonthDialog
    Public selectedDate As Date = Date.Today

    ''' <summary>
    ''' Bolds each day for which folder holds a file named yyyyMMdd followed by fileNameEnd.
    ''' </summary>
    Public Sub displayBoldDates(ByVal folder As String, ByVal fileNameEnd As String)
        Dim days As New List(Of Date)
        For Each f As String In IO.Directory.GetFiles(folder, "*" & fileNameEnd)
            Dim name As String = IO.Path.GetFileName(f)
            Dim day As Date
            If name.Length = 8 + fileNameEnd.Length AndAlso name.EndsWith(fileNameEnd) AndAlso _
               Date.TryParseExact(name.Substring(0, 8), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, day) Then
                days.Add(day)
            End If
        Next
        MonthCalendar1.BoldedDates = days.ToArray()
    End Sub

    Private Sub MonthCalendar1_DateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateChanged
        selectedDate = e.Start.Date
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
