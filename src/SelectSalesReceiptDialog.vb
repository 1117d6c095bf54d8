''' <summary>
''' A dialog to choose one of the transactions that a QuickBooks query returned.
''' </summary>
Public Class SelectSalesReceiptDialog

    ''' <summary>
    ''' OK reports a DialogResult of OK even if no row is selected. In that case indexing
    ''' SelectedItems throws, the error is swallowed, and node keeps whatever value it already had.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        DialogResult = Windows.Forms.DialogResult.OK
        Try


            node = ListView1.SelectedItems(0).Tag

        Catch

        End Try
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        ' Clearing node lets callers treat Nothing as "no transaction chosen".
        node = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' node holds the chosen transaction, but setNodes also uses it as its loop variable and resets
    ''' it to Nothing at the end.
    ''' </summary>
    Public node As System.Xml.XmlNode

    ''' <summary>
    ''' Adds one row per node with a type label, customer, time modified, amount, cashier and TxnID.
    ''' Each row is keyed by TxnID.
    ''' </summary>
    Public Sub setNodes(ByVal nodelist As System.Xml.XmlNodeList)
        Dim item As ListViewItem

        For Each node In nodelist
            Try
                item = New ListViewItem
                ' The deep clone has no parent, so the later "//" searches look only within this
                ' transaction, not the whole response.
                item.Tag = node.CloneNode(True)

                ' Element names not listed here leave the row's text empty.
                If item.Tag.name = "SalesReceiptRet" Then
                    item.Text = "SalesReceipt"
                ElseIf item.Tag.name = "CreditMemoRet" Then
                    item.Text = "CreditMemo"
                ElseIf item.Tag.name = "ReceivePaymentRet" Then
                    item.Text = "Payment"
                ElseIf item.Tag.name = "InvoiceRet" Then
                    item.Text = "Invoice"
                End If
                If item.Tag.SelectSingleNode("//CustomerRef/FullName") IsNot Nothing Then
                    item.SubItems.Add(item.Tag.SelectSingleNode("//CustomerRef/FullName").InnerXml.ToString)
                Else
                    item.SubItems.Add("")
                End If
                ' TimeModified has no Nothing check. A node lacking it throws here, is logged
                ' below, and gets no row.
                item.SubItems.Add(item.Tag.SelectSingleNode("//TimeModified").InnerXml.ToString)
                ' The amount falls back from Total to TotalAmount, then to BalanceRemaining for
                ' invoices only, and otherwise to blank. For example, a ReceivePaymentRet with
                ' TotalAmount 50.00 shows 50.00.
                If item.Tag.SelectSingleNode("//Total") IsNot Nothing Then
                    item.SubItems.Add(item.Tag.SelectSingleNode("//Total").InnerXml.ToString)
                Else
                    If item.Tag.SelectSingleNode("//TotalAmount") IsNot Nothing Then
                        item.SubItems.Add(item.Tag.SelectSingleNode("//TotalAmount").InnerXml.ToString)
                    Else
                        If item.Tag.SelectSingleNode("//BalanceRemaining") IsNot Nothing AndAlso item.Tag.name = "InvoiceRet" Then
                            item.SubItems.Add(item.Tag.SelectSingleNode("//BalanceRemaining").InnerXml.ToString)
                        Else
                            item.SubItems.Add("")
                        End If
                    End If
                End If
                If item.Tag.SelectSingleNode("//Cashier") IsNot Nothing Then
                    item.SubItems.Add(item.Tag.SelectSingleNode("//Cashier").InnerXml.ToString)
                Else
                    item.SubItems.Add("")
                End If

                item.SubItems.Add(item.Tag.SelectSingleNode("//TxnID").InnerXml.ToString)
                item.Name = item.Tag.SelectSingleNode("//TxnID").InnerXml.ToString
                ' A second node with an already-listed TxnID is skipped, so duplicates appear
                ' once.
                If Not ListView1.Items.ContainsKey(item.Name) Then
                    ListView1.Items.Add(item)
                End If
            Catch ex As Exception
                ' Logging and continuing means one malformed node does not stop the remaining
                ' rows.
                common.writeCommentToCurrentLog(ex.Message.ToString & "  " & ex.StackTrace.ToString)
            End Try
        Next
        node = Nothing
        ListView1.Sort()

    End Sub

    ''' <summary>
    ''' This handles a double-click on the form itself, outside the list.
    ''' </summary>
    Private Sub SelectSalesReceiptDialog_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        ' With no row selected the double-click chooses nothing.
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        node = ListView1.SelectedItems(0).Tag
        Me.Close()
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' node is set without assigning DialogResult, so the choice reaches the caller only
        ' through node.
        node = ListView1.SelectedItems(0).Tag
        Me.Close()
    End Sub
End Class
