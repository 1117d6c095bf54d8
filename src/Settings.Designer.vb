<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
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
        Me.QuickBooksGroup = New System.Windows.Forms.GroupBox
        Me.qbtypeLabel = New System.Windows.Forms.Label
        Me.qbtypeBox = New System.Windows.Forms.ComboBox
        Me.txAllowedLabel = New System.Windows.Forms.Label
        Me.txAllowedBox = New System.Windows.Forms.CheckedListBox
        Me.paymentAllowedLabel = New System.Windows.Forms.Label
        Me.paymentAllowedBox = New System.Windows.Forms.TextBox
        Me.paymentAllowedList = New System.Windows.Forms.CheckedListBox
        Me.PaymentProviderLabel = New System.Windows.Forms.Label
        Me.PaymentProviderBox = New System.Windows.Forms.ComboBox
        Me.AuthNetGroup = New System.Windows.Forms.GroupBox
        Me.AuthNetLoginLabel = New System.Windows.Forms.Label
        Me.AuthNetLoginBox = New System.Windows.Forms.TextBox
        Me.AuthNetTransKeyLabel = New System.Windows.Forms.Label
        Me.AuthNetTransKeyBox = New System.Windows.Forms.TextBox
        Me.AuthNetServerLabel = New System.Windows.Forms.Label
        Me.AuthNetServerBox = New System.Windows.Forms.TextBox
        Me.AuthNetARBServerLabel = New System.Windows.Forms.Label
        Me.AuthNetARBServerBox = New System.Windows.Forms.TextBox
        Me.TestCheckBox = New System.Windows.Forms.CheckBox
        Me.CPAccountBox = New System.Windows.Forms.CheckBox
        Me.HPSGroup = New System.Windows.Forms.GroupBox
        Me.HPSUserNameLabel = New System.Windows.Forms.Label
        Me.HPSUserNameBox = New System.Windows.Forms.TextBox
        Me.HPSPasswordLabel = New System.Windows.Forms.Label
        Me.HPSPasswordBox = New System.Windows.Forms.TextBox
        Me.HPSServerLabel = New System.Windows.Forms.Label
        Me.HPSServerBox = New System.Windows.Forms.TextBox
        Me.PayPalGroup = New System.Windows.Forms.GroupBox
        Me.PayPalUserNameLabel = New System.Windows.Forms.Label
        Me.PayPalUserNameBox = New System.Windows.Forms.TextBox
        Me.PayPalPasswordLabel = New System.Windows.Forms.Label
        Me.PayPalPasswordBox = New System.Windows.Forms.TextBox
        Me.PayPalSignatureLabel = New System.Windows.Forms.Label
        Me.PayPalSignatureBox = New System.Windows.Forms.TextBox
        Me.PayPalServerLabel = New System.Windows.Forms.Label
        Me.PayPalServerBox = New System.Windows.Forms.TextBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.QuickBooksGroup.SuspendLayout()
        Me.AuthNetGroup.SuspendLayout()
        Me.HPSGroup.SuspendLayout()
        Me.PayPalGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'QuickBooksGroup
        '
        Me.QuickBooksGroup.Controls.Add(Me.paymentAllowedList)
        Me.QuickBooksGroup.Controls.Add(Me.paymentAllowedBox)
        Me.QuickBooksGroup.Controls.Add(Me.paymentAllowedLabel)
        Me.QuickBooksGroup.Controls.Add(Me.txAllowedBox)
        Me.QuickBooksGroup.Controls.Add(Me.txAllowedLabel)
        Me.QuickBooksGroup.Controls.Add(Me.qbtypeBox)
        Me.QuickBooksGroup.Controls.Add(Me.qbtypeLabel)
        Me.QuickBooksGroup.Location = New System.Drawing.Point(12, 8)
        Me.QuickBooksGroup.Name = "QuickBooksGroup"
        Me.QuickBooksGroup.Size = New System.Drawing.Size(600, 150)
        Me.QuickBooksGroup.TabIndex = 0
        Me.QuickBooksGroup.Text = "QuickBooks"
        '
        'qbtypeLabel
        '
        Me.qbtypeLabel.AutoSize = True
        Me.qbtypeLabel.Location = New System.Drawing.Point(10, 22)
        Me.qbtypeLabel.Name = "qbtypeLabel"
        Me.qbtypeLabel.Text = "Connect at start to"
        '
        'qbtypeBox
        '
        Me.qbtypeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.qbtypeBox.Location = New System.Drawing.Point(150, 19)
        Me.qbtypeBox.Name = "qbtypeBox"
        Me.qbtypeBox.Size = New System.Drawing.Size(250, 21)
        Me.qbtypeBox.TabIndex = 1
        Me.qbtypeBox.Items.AddRange(New Object() {"None", "Pro, Premier, Enterprise", "Point of Sale"})
        '
        'txAllowedLabel
        '
        Me.txAllowedLabel.AutoSize = True
        Me.txAllowedLabel.Location = New System.Drawing.Point(10, 48)
        Me.txAllowedLabel.Name = "txAllowedLabel"
        Me.txAllowedLabel.Text = "Transactions that open the card form"
        '
        'txAllowedBox
        '
        Me.txAllowedBox.CheckOnClick = True
        Me.txAllowedBox.Location = New System.Drawing.Point(13, 66)
        Me.txAllowedBox.Name = "txAllowedBox"
        Me.txAllowedBox.Size = New System.Drawing.Size(260, 79)
        Me.txAllowedBox.TabIndex = 2
        Me.txAllowedBox.Items.AddRange(New Object() {"SalesReceipt", "ReceivePayment", "CreditMemo", "Invoice", "Select Invoice"})
        '
        'paymentAllowedLabel
        '
        Me.paymentAllowedLabel.AutoSize = True
        Me.paymentAllowedLabel.Location = New System.Drawing.Point(290, 48)
        Me.paymentAllowedLabel.Name = "paymentAllowedLabel"
        Me.paymentAllowedLabel.Text = "Payment methods to charge (comma-separated)"
        '
        'paymentAllowedBox
        '
        Me.paymentAllowedBox.Location = New System.Drawing.Point(293, 66)
        Me.paymentAllowedBox.Name = "paymentAllowedBox"
        Me.paymentAllowedBox.Size = New System.Drawing.Size(295, 20)
        Me.paymentAllowedBox.TabIndex = 3
        '
        'paymentAllowedList
        '
        Me.paymentAllowedList.CheckOnClick = True
        Me.paymentAllowedList.Location = New System.Drawing.Point(293, 66)
        Me.paymentAllowedList.Name = "paymentAllowedList"
        Me.paymentAllowedList.Size = New System.Drawing.Size(295, 79)
        Me.paymentAllowedList.TabIndex = 4
        Me.paymentAllowedList.Visible = False
        '
        'PaymentProviderLabel
        '
        Me.PaymentProviderLabel.AutoSize = True
        Me.PaymentProviderLabel.Location = New System.Drawing.Point(12, 169)
        Me.PaymentProviderLabel.Name = "PaymentProviderLabel"
        Me.PaymentProviderLabel.Text = "Payment provider"
        '
        'PaymentProviderBox
        '
        Me.PaymentProviderBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PaymentProviderBox.Location = New System.Drawing.Point(162, 166)
        Me.PaymentProviderBox.Name = "PaymentProviderBox"
        Me.PaymentProviderBox.Size = New System.Drawing.Size(250, 21)
        Me.PaymentProviderBox.TabIndex = 5
        Me.PaymentProviderBox.Items.AddRange(New Object() {"Authorize.Net", "HPS", "PayPal"})
        '
        'AuthNetGroup
        '
        Me.AuthNetGroup.Controls.Add(Me.CPAccountBox)
        Me.AuthNetGroup.Controls.Add(Me.TestCheckBox)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetARBServerBox)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetARBServerLabel)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetServerBox)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetServerLabel)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetTransKeyBox)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetTransKeyLabel)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetLoginBox)
        Me.AuthNetGroup.Controls.Add(Me.AuthNetLoginLabel)
        Me.AuthNetGroup.Location = New System.Drawing.Point(12, 196)
        Me.AuthNetGroup.Name = "AuthNetGroup"
        Me.AuthNetGroup.Size = New System.Drawing.Size(600, 128)
        Me.AuthNetGroup.TabIndex = 6
        Me.AuthNetGroup.Text = "Authorize.Net"
        '
        'AuthNetLoginLabel
        '
        Me.AuthNetLoginLabel.AutoSize = True
        Me.AuthNetLoginLabel.Location = New System.Drawing.Point(10, 22)
        Me.AuthNetLoginLabel.Name = "AuthNetLoginLabel"
        Me.AuthNetLoginLabel.Text = "Login ID"
        '
        'AuthNetLoginBox
        '
        Me.AuthNetLoginBox.Location = New System.Drawing.Point(110, 19)
        Me.AuthNetLoginBox.Name = "AuthNetLoginBox"
        Me.AuthNetLoginBox.Size = New System.Drawing.Size(180, 20)
        Me.AuthNetLoginBox.TabIndex = 7
        '
        'AuthNetTransKeyLabel
        '
        Me.AuthNetTransKeyLabel.AutoSize = True
        Me.AuthNetTransKeyLabel.Location = New System.Drawing.Point(300, 22)
        Me.AuthNetTransKeyLabel.Name = "AuthNetTransKeyLabel"
        Me.AuthNetTransKeyLabel.Text = "Transaction key"
        '
        'AuthNetTransKeyBox
        '
        Me.AuthNetTransKeyBox.Location = New System.Drawing.Point(400, 19)
        Me.AuthNetTransKeyBox.Name = "AuthNetTransKeyBox"
        Me.AuthNetTransKeyBox.Size = New System.Drawing.Size(188, 20)
        Me.AuthNetTransKeyBox.TabIndex = 8
        '
        'AuthNetServerLabel
        '
        Me.AuthNetServerLabel.AutoSize = True
        Me.AuthNetServerLabel.Location = New System.Drawing.Point(10, 48)
        Me.AuthNetServerLabel.Name = "AuthNetServerLabel"
        Me.AuthNetServerLabel.Text = "Server"
        '
        'AuthNetServerBox
        '
        Me.AuthNetServerBox.Location = New System.Drawing.Point(110, 45)
        Me.AuthNetServerBox.Name = "AuthNetServerBox"
        Me.AuthNetServerBox.Size = New System.Drawing.Size(478, 20)
        Me.AuthNetServerBox.TabIndex = 9
        '
        'AuthNetARBServerLabel
        '
        Me.AuthNetARBServerLabel.AutoSize = True
        Me.AuthNetARBServerLabel.Location = New System.Drawing.Point(10, 74)
        Me.AuthNetARBServerLabel.Name = "AuthNetARBServerLabel"
        Me.AuthNetARBServerLabel.Text = "ARB server"
        '
        'AuthNetARBServerBox
        '
        Me.AuthNetARBServerBox.Location = New System.Drawing.Point(110, 71)
        Me.AuthNetARBServerBox.Name = "AuthNetARBServerBox"
        Me.AuthNetARBServerBox.Size = New System.Drawing.Size(478, 20)
        Me.AuthNetARBServerBox.TabIndex = 10
        '
        'TestCheckBox
        '
        Me.TestCheckBox.AutoSize = True
        Me.TestCheckBox.Location = New System.Drawing.Point(13, 100)
        Me.TestCheckBox.Name = "TestCheckBox"
        Me.TestCheckBox.Size = New System.Drawing.Size(250, 17)
        Me.TestCheckBox.TabIndex = 11
        Me.TestCheckBox.Text = "Send test requests"
        '
        'CPAccountBox
        '
        Me.CPAccountBox.AutoSize = True
        Me.CPAccountBox.Location = New System.Drawing.Point(303, 100)
        Me.CPAccountBox.Name = "CPAccountBox"
        Me.CPAccountBox.Size = New System.Drawing.Size(250, 17)
        Me.CPAccountBox.TabIndex = 12
        Me.CPAccountBox.Text = "Card-present account"
        '
        'HPSGroup
        '
        Me.HPSGroup.Controls.Add(Me.HPSServerBox)
        Me.HPSGroup.Controls.Add(Me.HPSServerLabel)
        Me.HPSGroup.Controls.Add(Me.HPSPasswordBox)
        Me.HPSGroup.Controls.Add(Me.HPSPasswordLabel)
        Me.HPSGroup.Controls.Add(Me.HPSUserNameBox)
        Me.HPSGroup.Controls.Add(Me.HPSUserNameLabel)
        Me.HPSGroup.Location = New System.Drawing.Point(12, 330)
        Me.HPSGroup.Name = "HPSGroup"
        Me.HPSGroup.Size = New System.Drawing.Size(600, 76)
        Me.HPSGroup.TabIndex = 13
        Me.HPSGroup.Text = "HPS"
        '
        'HPSUserNameLabel
        '
        Me.HPSUserNameLabel.AutoSize = True
        Me.HPSUserNameLabel.Location = New System.Drawing.Point(10, 22)
        Me.HPSUserNameLabel.Name = "HPSUserNameLabel"
        Me.HPSUserNameLabel.Text = "User name"
        '
        'HPSUserNameBox
        '
        Me.HPSUserNameBox.Location = New System.Drawing.Point(110, 19)
        Me.HPSUserNameBox.Name = "HPSUserNameBox"
        Me.HPSUserNameBox.Size = New System.Drawing.Size(180, 20)
        Me.HPSUserNameBox.TabIndex = 14
        '
        'HPSPasswordLabel
        '
        Me.HPSPasswordLabel.AutoSize = True
        Me.HPSPasswordLabel.Location = New System.Drawing.Point(300, 22)
        Me.HPSPasswordLabel.Name = "HPSPasswordLabel"
        Me.HPSPasswordLabel.Text = "Password"
        '
        'HPSPasswordBox
        '
        Me.HPSPasswordBox.Location = New System.Drawing.Point(400, 19)
        Me.HPSPasswordBox.Name = "HPSPasswordBox"
        Me.HPSPasswordBox.Size = New System.Drawing.Size(188, 20)
        Me.HPSPasswordBox.TabIndex = 15
        Me.HPSPasswordBox.UseSystemPasswordChar = True
        '
        'HPSServerLabel
        '
        Me.HPSServerLabel.AutoSize = True
        Me.HPSServerLabel.Location = New System.Drawing.Point(10, 48)
        Me.HPSServerLabel.Name = "HPSServerLabel"
        Me.HPSServerLabel.Text = "Server"
        '
        'HPSServerBox
        '
        Me.HPSServerBox.Location = New System.Drawing.Point(110, 45)
        Me.HPSServerBox.Name = "HPSServerBox"
        Me.HPSServerBox.Size = New System.Drawing.Size(478, 20)
        Me.HPSServerBox.TabIndex = 16
        '
        'PayPalGroup
        '
        Me.PayPalGroup.Controls.Add(Me.PayPalServerBox)
        Me.PayPalGroup.Controls.Add(Me.PayPalServerLabel)
        Me.PayPalGroup.Controls.Add(Me.PayPalSignatureBox)
        Me.PayPalGroup.Controls.Add(Me.PayPalSignatureLabel)
        Me.PayPalGroup.Controls.Add(Me.PayPalPasswordBox)
        Me.PayPalGroup.Controls.Add(Me.PayPalPasswordLabel)
        Me.PayPalGroup.Controls.Add(Me.PayPalUserNameBox)
        Me.PayPalGroup.Controls.Add(Me.PayPalUserNameLabel)
        Me.PayPalGroup.Location = New System.Drawing.Point(12, 412)
        Me.PayPalGroup.Name = "PayPalGroup"
        Me.PayPalGroup.Size = New System.Drawing.Size(600, 102)
        Me.PayPalGroup.TabIndex = 17
        Me.PayPalGroup.Text = "PayPal"
        '
        'PayPalUserNameLabel
        '
        Me.PayPalUserNameLabel.AutoSize = True
        Me.PayPalUserNameLabel.Location = New System.Drawing.Point(10, 22)
        Me.PayPalUserNameLabel.Name = "PayPalUserNameLabel"
        Me.PayPalUserNameLabel.Text = "User name"
        '
        'PayPalUserNameBox
        '
        Me.PayPalUserNameBox.Location = New System.Drawing.Point(110, 19)
        Me.PayPalUserNameBox.Name = "PayPalUserNameBox"
        Me.PayPalUserNameBox.Size = New System.Drawing.Size(180, 20)
        Me.PayPalUserNameBox.TabIndex = 18
        '
        'PayPalPasswordLabel
        '
        Me.PayPalPasswordLabel.AutoSize = True
        Me.PayPalPasswordLabel.Location = New System.Drawing.Point(300, 22)
        Me.PayPalPasswordLabel.Name = "PayPalPasswordLabel"
        Me.PayPalPasswordLabel.Text = "Password"
        '
        'PayPalPasswordBox
        '
        Me.PayPalPasswordBox.Location = New System.Drawing.Point(400, 19)
        Me.PayPalPasswordBox.Name = "PayPalPasswordBox"
        Me.PayPalPasswordBox.Size = New System.Drawing.Size(188, 20)
        Me.PayPalPasswordBox.TabIndex = 19
        Me.PayPalPasswordBox.UseSystemPasswordChar = True
        '
        'PayPalSignatureLabel
        '
        Me.PayPalSignatureLabel.AutoSize = True
        Me.PayPalSignatureLabel.Location = New System.Drawing.Point(10, 48)
        Me.PayPalSignatureLabel.Name = "PayPalSignatureLabel"
        Me.PayPalSignatureLabel.Text = "Signature"
        '
        'PayPalSignatureBox
        '
        Me.PayPalSignatureBox.Location = New System.Drawing.Point(110, 45)
        Me.PayPalSignatureBox.Name = "PayPalSignatureBox"
        Me.PayPalSignatureBox.Size = New System.Drawing.Size(478, 20)
        Me.PayPalSignatureBox.TabIndex = 20
        '
        'PayPalServerLabel
        '
        Me.PayPalServerLabel.AutoSize = True
        Me.PayPalServerLabel.Location = New System.Drawing.Point(10, 74)
        Me.PayPalServerLabel.Name = "PayPalServerLabel"
        Me.PayPalServerLabel.Text = "Server"
        '
        'PayPalServerBox
        '
        Me.PayPalServerBox.Location = New System.Drawing.Point(110, 71)
        Me.PayPalServerBox.Name = "PayPalServerBox"
        Me.PayPalServerBox.Size = New System.Drawing.Size(478, 20)
        Me.PayPalServerBox.TabIndex = 21
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(464, 524)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(70, 23)
        Me.OK_Button.TabIndex = 22
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(542, 524)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(70, 23)
        Me.Cancel_Button.TabIndex = 23
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Text = "Cancel"
        '
        'Settings
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(624, 556)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.PayPalGroup)
        Me.Controls.Add(Me.HPSGroup)
        Me.Controls.Add(Me.AuthNetGroup)
        Me.Controls.Add(Me.PaymentProviderBox)
        Me.Controls.Add(Me.PaymentProviderLabel)
        Me.Controls.Add(Me.QuickBooksGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.QuickBooksGroup.ResumeLayout(False)
        Me.QuickBooksGroup.PerformLayout()
        Me.AuthNetGroup.ResumeLayout(False)
        Me.AuthNetGroup.PerformLayout()
        Me.HPSGroup.ResumeLayout(False)
        Me.HPSGroup.PerformLayout()
        Me.PayPalGroup.ResumeLayout(False)
        Me.PayPalGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents QuickBooksGroup As System.Windows.Forms.GroupBox
    Friend WithEvents qbtypeLabel As System.Windows.Forms.Label
    Friend WithEvents qbtypeBox As System.Windows.Forms.ComboBox
    Friend WithEvents txAllowedLabel As System.Windows.Forms.Label
    Friend WithEvents txAllowedBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents paymentAllowedLabel As System.Windows.Forms.Label
    Friend WithEvents paymentAllowedBox As System.Windows.Forms.TextBox
    Friend WithEvents paymentAllowedList As System.Windows.Forms.CheckedListBox
    Friend WithEvents PaymentProviderLabel As System.Windows.Forms.Label
    Friend WithEvents PaymentProviderBox As System.Windows.Forms.ComboBox
    Friend WithEvents AuthNetGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AuthNetLoginLabel As System.Windows.Forms.Label
    Friend WithEvents AuthNetLoginBox As System.Windows.Forms.TextBox
    Friend WithEvents AuthNetTransKeyLabel As System.Windows.Forms.Label
    Friend WithEvents AuthNetTransKeyBox As System.Windows.Forms.TextBox
    Friend WithEvents AuthNetServerLabel As System.Windows.Forms.Label
    Friend WithEvents AuthNetServerBox As System.Windows.Forms.TextBox
    Friend WithEvents AuthNetARBServerLabel As System.Windows.Forms.Label
    Friend WithEvents AuthNetARBServerBox As System.Windows.Forms.TextBox
    Friend WithEvents TestCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CPAccountBox As System.Windows.Forms.CheckBox
    Friend WithEvents HPSGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HPSUserNameLabel As System.Windows.Forms.Label
    Friend WithEvents HPSUserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents HPSPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents HPSPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents HPSServerLabel As System.Windows.Forms.Label
    Friend WithEvents HPSServerBox As System.Windows.Forms.TextBox
    Friend WithEvents PayPalGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PayPalUserNameLabel As System.Windows.Forms.Label
    Friend WithEvents PayPalUserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents PayPalPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PayPalPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PayPalSignatureLabel As System.Windows.Forms.Label
    Friend WithEvents PayPalSignatureBox As System.Windows.Forms.TextBox
    Friend WithEvents PayPalServerLabel As System.Windows.Forms.Label
    Friend WithEvents PayPalServerBox As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
