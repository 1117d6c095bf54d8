<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CCForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CardNumLabel = New System.Windows.Forms.Label
        Me.CardNumBox = New System.Windows.Forms.TextBox
        Me.ExpDateLabel = New System.Windows.Forms.Label
        Me.ExpDateBox = New System.Windows.Forms.TextBox
        Me.CardCodeLabel = New System.Windows.Forms.Label
        Me.CardCodeBox = New System.Windows.Forms.TextBox
        Me.FirstNameLabel = New System.Windows.Forms.Label
        Me.FirstNameBox = New System.Windows.Forms.TextBox
        Me.LastNameLabel = New System.Windows.Forms.Label
        Me.LastNameBox = New System.Windows.Forms.TextBox
        Me.AddressLabel = New System.Windows.Forms.Label
        Me.AddressBox = New System.Windows.Forms.TextBox
        Me.CityLabel = New System.Windows.Forms.Label
        Me.CityBox = New System.Windows.Forms.TextBox
        Me.StateLabel = New System.Windows.Forms.Label
        Me.StateBox = New System.Windows.Forms.TextBox
        Me.ZipLabel = New System.Windows.Forms.Label
        Me.ZipBox = New System.Windows.Forms.TextBox
        Me.InvoiceNumLabel = New System.Windows.Forms.Label
        Me.InvoiceNumBox = New System.Windows.Forms.TextBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.DescriptionBox = New System.Windows.Forms.TextBox
        Me.AmountLabel = New System.Windows.Forms.Label
        Me.AmountBox = New System.Windows.Forms.TextBox
        Me.TransIDLabel = New System.Windows.Forms.Label
        Me.TransIDBox = New System.Windows.Forms.TextBox
        Me.RecurringGroup = New System.Windows.Forms.GroupBox
        Me.RBAmountLabel = New System.Windows.Forms.Label
        Me.RBAmountBox = New System.Windows.Forms.TextBox
        Me.RBIntervalLabel = New System.Windows.Forms.Label
        Me.RBIntervalBox = New System.Windows.Forms.TextBox
        Me.RBOccurrencesLabel = New System.Windows.Forms.Label
        Me.RBOccurrencesBox = New System.Windows.Forms.TextBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.ChargeButton = New System.Windows.Forms.Button
        Me.StoreButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.RecurringGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'CardNumLabel
        '
        Me.CardNumLabel.AutoSize = True
        Me.CardNumLabel.Location = New System.Drawing.Point(12, 15)
        Me.CardNumLabel.Name = "CardNumLabel"
        Me.CardNumLabel.Text = "Card number"
        '
        'CardNumBox
        '
        Me.CardNumBox.Location = New System.Drawing.Point(110, 12)
        Me.CardNumBox.Name = "CardNumBox"
        Me.CardNumBox.Size = New System.Drawing.Size(180, 20)
        Me.CardNumBox.TabIndex = 0
        '
        'ExpDateLabel
        '
        Me.ExpDateLabel.AutoSize = True
        Me.ExpDateLabel.Location = New System.Drawing.Point(12, 43)
        Me.ExpDateLabel.Name = "ExpDateLabel"
        Me.ExpDateLabel.Text = "Expires (MMYY)"
        '
        'ExpDateBox
        '
        Me.ExpDateBox.Location = New System.Drawing.Point(110, 40)
        Me.ExpDateBox.Name = "ExpDateBox"
        Me.ExpDateBox.Size = New System.Drawing.Size(60, 20)
        Me.ExpDateBox.TabIndex = 1
        '
        'CardCodeLabel
        '
        Me.CardCodeLabel.AutoSize = True
        Me.CardCodeLabel.Location = New System.Drawing.Point(240, 43)
        Me.CardCodeLabel.Name = "CardCodeLabel"
        Me.CardCodeLabel.Text = "Card code"
        '
        'CardCodeBox
        '
        Me.CardCodeBox.Location = New System.Drawing.Point(310, 40)
        Me.CardCodeBox.Name = "CardCodeBox"
        Me.CardCodeBox.Size = New System.Drawing.Size(50, 20)
        Me.CardCodeBox.TabIndex = 2
        '
        'FirstNameLabel
        '
        Me.FirstNameLabel.AutoSize = True
        Me.FirstNameLabel.Location = New System.Drawing.Point(12, 71)
        Me.FirstNameLabel.Name = "FirstNameLabel"
        Me.FirstNameLabel.Text = "First name"
        '
        'FirstNameBox
        '
        Me.FirstNameBox.Location = New System.Drawing.Point(110, 68)
        Me.FirstNameBox.Name = "FirstNameBox"
        Me.FirstNameBox.Size = New System.Drawing.Size(120, 20)
        Me.FirstNameBox.TabIndex = 3
        '
        'LastNameLabel
        '
        Me.LastNameLabel.AutoSize = True
        Me.LastNameLabel.Location = New System.Drawing.Point(240, 71)
        Me.LastNameLabel.Name = "LastNameLabel"
        Me.LastNameLabel.Text = "Last name"
        '
        'LastNameBox
        '
        Me.LastNameBox.Location = New System.Drawing.Point(310, 68)
        Me.LastNameBox.Name = "LastNameBox"
        Me.LastNameBox.Size = New System.Drawing.Size(140, 20)
        Me.LastNameBox.TabIndex = 4
        '
        'AddressLabel
        '
        Me.AddressLabel.AutoSize = True
        Me.AddressLabel.Location = New System.Drawing.Point(12, 99)
        Me.AddressLabel.Name = "AddressLabel"
        Me.AddressLabel.Text = "Address"
        '
        'AddressBox
        '
        Me.AddressBox.Location = New System.Drawing.Point(110, 96)
        Me.AddressBox.Name = "AddressBox"
        Me.AddressBox.Size = New System.Drawing.Size(340, 20)
        Me.AddressBox.TabIndex = 5
        '
        'CityLabel
        '
        Me.CityLabel.AutoSize = True
        Me.CityLabel.Location = New System.Drawing.Point(12, 127)
        Me.CityLabel.Name = "CityLabel"
        Me.CityLabel.Text = "City"
        '
        'CityBox
        '
        Me.CityBox.Location = New System.Drawing.Point(110, 124)
        Me.CityBox.Name = "CityBox"
        Me.CityBox.Size = New System.Drawing.Size(120, 20)
        Me.CityBox.TabIndex = 6
        '
        'StateLabel
        '
        Me.StateLabel.AutoSize = True
        Me.StateLabel.Location = New System.Drawing.Point(240, 127)
        Me.StateLabel.Name = "StateLabel"
        Me.StateLabel.Text = "State"
        '
        'StateBox
        '
        Me.StateBox.Location = New System.Drawing.Point(280, 124)
        Me.StateBox.Name = "StateBox"
        Me.StateBox.Size = New System.Drawing.Size(40, 20)
        Me.StateBox.TabIndex = 7
        '
        'ZipLabel
        '
        Me.ZipLabel.AutoSize = True
        Me.ZipLabel.Location = New System.Drawing.Point(330, 127)
        Me.ZipLabel.Name = "ZipLabel"
        Me.ZipLabel.Text = "Zip"
        '
        'ZipBox
        '
        Me.ZipBox.Location = New System.Drawing.Point(360, 124)
        Me.ZipBox.Name = "ZipBox"
        Me.ZipBox.Size = New System.Drawing.Size(90, 20)
        Me.ZipBox.TabIndex = 8
        '
        'InvoiceNumLabel
        '
        Me.InvoiceNumLabel.AutoSize = True
        Me.InvoiceNumLabel.Location = New System.Drawing.Point(12, 155)
        Me.InvoiceNumLabel.Name = "InvoiceNumLabel"
        Me.InvoiceNumLabel.Text = "Invoice #"
        '
        'InvoiceNumBox
        '
        Me.InvoiceNumBox.Location = New System.Drawing.Point(110, 152)
        Me.InvoiceNumBox.Name = "InvoiceNumBox"
        Me.InvoiceNumBox.Size = New System.Drawing.Size(120, 20)
        Me.InvoiceNumBox.TabIndex = 9
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 183)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Text = "Description"
        '
        'DescriptionBox
        '
        Me.DescriptionBox.Location = New System.Drawing.Point(110, 180)
        Me.DescriptionBox.Name = "DescriptionBox"
        Me.DescriptionBox.Size = New System.Drawing.Size(340, 20)
        Me.DescriptionBox.TabIndex = 10
        '
        'AmountLabel
        '
        Me.AmountLabel.AutoSize = True
        Me.AmountLabel.Location = New System.Drawing.Point(12, 211)
        Me.AmountLabel.Name = "AmountLabel"
        Me.AmountLabel.Text = "Amount"
        '
        'AmountBox
        '
        Me.AmountBox.Location = New System.Drawing.Point(110, 208)
        Me.AmountBox.Name = "AmountBox"
        Me.AmountBox.Size = New System.Drawing.Size(100, 20)
        Me.AmountBox.TabIndex = 11
        '
        'TransIDLabel
        '
        Me.TransIDLabel.AutoSize = True
        Me.TransIDLabel.Location = New System.Drawing.Point(240, 211)
        Me.TransIDLabel.Name = "TransIDLabel"
        Me.TransIDLabel.Text = "Original trans. ID"
        Me.TransIDLabel.Visible = False
        '
        'TransIDBox
        '
        Me.TransIDBox.Location = New System.Drawing.Point(350, 208)
        Me.TransIDBox.Name = "TransIDBox"
        Me.TransIDBox.Size = New System.Drawing.Size(100, 20)
        Me.TransIDBox.TabIndex = 12
        Me.TransIDBox.Visible = False
        '
        'RecurringGroup
        '
        Me.RecurringGroup.Controls.Add(Me.RBAmountLabel)
        Me.RecurringGroup.Controls.Add(Me.RBAmountBox)
        Me.RecurringGroup.Controls.Add(Me.RBIntervalLabel)
        Me.RecurringGroup.Controls.Add(Me.RBIntervalBox)
        Me.RecurringGroup.Controls.Add(Me.RBOccurrencesLabel)
        Me.RecurringGroup.Controls.Add(Me.RBOccurrencesBox)
        Me.RecurringGroup.Location = New System.Drawing.Point(12, 236)
        Me.RecurringGroup.Name = "RecurringGroup"
        Me.RecurringGroup.Size = New System.Drawing.Size(440, 50)
        Me.RecurringGroup.TabIndex = 13
        Me.RecurringGroup.Text = "Recurring billing"
        Me.RecurringGroup.Visible = False
        '
        'RBAmountLabel
        '
        Me.RBAmountLabel.AutoSize = True
        Me.RBAmountLabel.Location = New System.Drawing.Point(8, 22)
        Me.RBAmountLabel.Name = "RBAmountLabel"
        Me.RBAmountLabel.Text = "Amount"
        '
        'RBAmountBox
        '
        Me.RBAmountBox.Location = New System.Drawing.Point(60, 19)
        Me.RBAmountBox.Name = "RBAmountBox"
        Me.RBAmountBox.Size = New System.Drawing.Size(70, 20)
        Me.RBAmountBox.TabIndex = 14
        '
        'RBIntervalLabel
        '
        Me.RBIntervalLabel.AutoSize = True
        Me.RBIntervalLabel.Location = New System.Drawing.Point(140, 22)
        Me.RBIntervalLabel.Name = "RBIntervalLabel"
        Me.RBIntervalLabel.Text = "Every (months)"
        '
        'RBIntervalBox
        '
        Me.RBIntervalBox.Location = New System.Drawing.Point(230, 19)
        Me.RBIntervalBox.Name = "RBIntervalBox"
        Me.RBIntervalBox.Size = New System.Drawing.Size(40, 20)
        Me.RBIntervalBox.TabIndex = 15
        '
        'RBOccurrencesLabel
        '
        Me.RBOccurrencesLabel.AutoSize = True
        Me.RBOccurrencesLabel.Location = New System.Drawing.Point(285, 22)
        Me.RBOccurrencesLabel.Name = "RBOccurrencesLabel"
        Me.RBOccurrencesLabel.Text = "Occurrences"
        '
        'RBOccurrencesBox
        '
        Me.RBOccurrencesBox.Location = New System.Drawing.Point(360, 19)
        Me.RBOccurrencesBox.Name = "RBOccurrencesBox"
        Me.RBOccurrencesBox.Size = New System.Drawing.Size(50, 20)
        Me.RBOccurrencesBox.TabIndex = 16
        '
        'ResultLabel
        '
        Me.ResultLabel.AutoSize = False
        Me.ResultLabel.Location = New System.Drawing.Point(12, 296)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(440, 62)
        Me.ResultLabel.TabIndex = 17
        Me.ResultLabel.Text = ""
        '
        'ChargeButton
        '
        Me.ChargeButton.Location = New System.Drawing.Point(12, 366)
        Me.ChargeButton.Name = "ChargeButton"
        Me.ChargeButton.Size = New System.Drawing.Size(75, 23)
        Me.ChargeButton.TabIndex = 18
        Me.ChargeButton.Text = "Charge"
        '
        'StoreButton
        '
        Me.StoreButton.Location = New System.Drawing.Point(100, 366)
        Me.StoreButton.Name = "StoreButton"
        Me.StoreButton.Size = New System.Drawing.Size(75, 23)
        Me.StoreButton.TabIndex = 19
        Me.StoreButton.Text = "Store"
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(377, 366)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 20
        Me.CloseButton.Text = "Close"
        '
        'CCForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(464, 401)
        Me.Controls.Add(Me.CardNumLabel)
        Me.Controls.Add(Me.CardNumBox)
        Me.Controls.Add(Me.ExpDateLabel)
        Me.Controls.Add(Me.ExpDateBox)
        Me.Controls.Add(Me.CardCodeLabel)
        Me.Controls.Add(Me.CardCodeBox)
        Me.Controls.Add(Me.FirstNameLabel)
        Me.Controls.Add(Me.FirstNameBox)
        Me.Controls.Add(Me.LastNameLabel)
        Me.Controls.Add(Me.LastNameBox)
        Me.Controls.Add(Me.AddressLabel)
        Me.Controls.Add(Me.AddressBox)
        Me.Controls.Add(Me.CityLabel)
        Me.Controls.Add(Me.CityBox)
        Me.Controls.Add(Me.StateLabel)
        Me.Controls.Add(Me.StateBox)
        Me.Controls.Add(Me.ZipLabel)
        Me.Controls.Add(Me.ZipBox)
        Me.Controls.Add(Me.InvoiceNumLabel)
        Me.Controls.Add(Me.InvoiceNumBox)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.DescriptionBox)
        Me.Controls.Add(Me.AmountLabel)
        Me.Controls.Add(Me.AmountBox)
        Me.Controls.Add(Me.TransIDLabel)
        Me.Controls.Add(Me.TransIDBox)
        Me.Controls.Add(Me.RecurringGroup)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.ChargeButton)
        Me.Controls.Add(Me.StoreButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CCForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Credit Card Payment"
        Me.RecurringGroup.ResumeLayout(False)
        Me.RecurringGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CardNumLabel As System.Windows.Forms.Label
    Friend WithEvents CardNumBox As System.Windows.Forms.TextBox
    Friend WithEvents ExpDateLabel As System.Windows.Forms.Label
    Friend WithEvents ExpDateBox As System.Windows.Forms.TextBox
    Friend WithEvents CardCodeLabel As System.Windows.Forms.Label
    Friend WithEvents CardCodeBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstNameLabel As System.Windows.Forms.Label
    Friend WithEvents FirstNameBox As System.Windows.Forms.TextBox
    Friend WithEvents LastNameLabel As System.Windows.Forms.Label
    Friend WithEvents LastNameBox As System.Windows.Forms.TextBox
    Friend WithEvents AddressLabel As System.Windows.Forms.Label
    Friend WithEvents AddressBox As System.Windows.Forms.TextBox
    Friend WithEvents CityLabel As System.Windows.Forms.Label
    Friend WithEvents CityBox As System.Windows.Forms.TextBox
    Friend WithEvents StateLabel As System.Windows.Forms.Label
    Friend WithEvents StateBox As System.Windows.Forms.TextBox
    Friend WithEvents ZipLabel As System.Windows.Forms.Label
    Friend WithEvents ZipBox As System.Windows.Forms.TextBox
    Friend WithEvents InvoiceNumLabel As System.Windows.Forms.Label
    Friend WithEvents InvoiceNumBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents AmountLabel As System.Windows.Forms.Label
    Friend WithEvents AmountBox As System.Windows.Forms.TextBox
    Friend WithEvents TransIDLabel As System.Windows.Forms.Label
    Friend WithEvents TransIDBox As System.Windows.Forms.TextBox
    Friend WithEvents RecurringGroup As System.Windows.Forms.GroupBox
    Friend WithEvents RBAmountLabel As System.Windows.Forms.Label
    Friend WithEvents RBAmountBox As System.Windows.Forms.TextBox
    Friend WithEvents RBIntervalLabel As System.Windows.Forms.Label
    Friend WithEvents RBIntervalBox As System.Windows.Forms.TextBox
    Friend WithEvents RBOccurrencesLabel As System.Windows.Forms.Label
    Friend WithEvents RBOccurrencesBox As System.Windows.Forms.TextBox
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents ChargeButton As System.Windows.Forms.Button
    Friend WithEvents StoreButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button

End Class
