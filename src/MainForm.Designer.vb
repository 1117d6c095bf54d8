Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.EventTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.ToolsMenu = New System.Windows.Forms.MenuItem
        Me.SubscribeMenu = New System.Windows.Forms.MenuItem
        Me.SettingsMenu = New System.Windows.Forms.MenuItem
        Me.ToolsSeparator = New System.Windows.Forms.MenuItem
        Me.ManualPayMenu = New System.Windows.Forms.MenuItem
        Me.GetSalesReceiptMenu = New System.Windows.Forms.MenuItem
        Me.InformationMenu = New System.Windows.Forms.MenuItem
        Me.AboutMenu = New System.Windows.Forms.MenuItem
        Me.HelpMenu = New System.Windows.Forms.MenuItem
        Me.InformationSeparator1 = New System.Windows.Forms.MenuItem
        Me.RegisterMenu = New System.Windows.Forms.MenuItem
        Me.UnregisterMenu = New System.Windows.Forms.MenuItem
        Me.SupportMenu = New System.Windows.Forms.MenuItem
        Me.InformationSeparator2 = New System.Windows.Forms.MenuItem
        Me.ViewSalesLogMenu = New System.Windows.Forms.MenuItem
        Me.ViewApplicationLogMenu = New System.Windows.Forms.MenuItem
        Me.ViewSalesReceiptByRefMenu = New System.Windows.Forms.MenuItem
        Me.ViewTransactionLogMenu = New System.Windows.Forms.MenuItem
        Me.ReportsMenu = New System.Windows.Forms.MenuItem
        Me.TransactionReportMenu = New System.Windows.Forms.MenuItem
        Me.SalesReportMenu = New System.Windows.Forms.MenuItem
        Me.ResetTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.POSButton = New System.Windows.Forms.Button
        Me.HelpBtn = New System.Windows.Forms.Button
        Me.ViewLogBtn = New System.Windows.Forms.Button
        Me.ProcessPaymentBtn = New System.Windows.Forms.Button
        Me.InitBtn = New System.Windows.Forms.Button
        Me.SettingsBtn = New System.Windows.Forms.Button
        Me.ManualPaymentBtn = New System.Windows.Forms.Button
        Me.SelectQBBtn = New System.Windows.Forms.Button
        Me.SelectQBListbox = New System.Windows.Forms.ListBox
        Me.GetRPinQB = New System.Windows.Forms.Button
        Me.getSRinQBBtn = New System.Windows.Forms.Button
        Me.GetCMinQBBtn = New System.Windows.Forms.Button
        Me.getInvinQBBtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'EventTimer
        '
        Me.EventTimer.Interval = 1000
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ToolsMenu, Me.InformationMenu, Me.ReportsMenu})
        '
        'ToolsMenu
        '
        Me.ToolsMenu.Index = 0
        Me.ToolsMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SubscribeMenu, Me.SettingsMenu, Me.ToolsSeparator, Me.ManualPayMenu, Me.GetSalesReceiptMenu})
        Me.ToolsMenu.Text = "&Tools"
        '
        'SubscribeMenu
        '
        Me.SubscribeMenu.Index = 0
        Me.SubscribeMenu.Text = "Initialize"
        '
        'SettingsMenu
        '
        Me.SettingsMenu.Index = 1
        Me.SettingsMenu.Text = "&Settings"
        '
        'ToolsSeparator
        '
        Me.ToolsSeparator.Index = 2
        Me.ToolsSeparator.Text = "-"
        '
        'ManualPayMenu
        '
        Me.ManualPayMenu.Index = 3
        Me.ManualPayMenu.Text = "&Virtual Terminal"
        '
        'GetSalesReceiptMenu
        '
        Me.GetSalesReceiptMenu.Index = 4
        Me.GetSalesReceiptMenu.Text = "Get &Sales receipt from QuickBooks"
        Me.GetSalesReceiptMenu.Visible = False
        '
        'InformationMenu
        '
        Me.InformationMenu.Index = 1
        Me.InformationMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.AboutMenu, Me.HelpMenu, Me.InformationSeparator1, Me.RegisterMenu, Me.UnregisterMenu, Me.SupportMenu, Me.InformationSeparator2, Me.ViewSalesLogMenu, Me.ViewApplicationLogMenu, Me.ViewSalesReceiptByRefMenu, Me.ViewTransactionLogMenu})
        Me.InformationMenu.Text = "&Information"
        '
        'AboutMenu
        '
        Me.AboutMenu.Index = 0
        Me.AboutMenu.Text = "&About"
        '
        'HelpMenu
        '
        Me.HelpMenu.Index = 1
        Me.HelpMenu.Text = "&Help"
        '
        'InformationSeparator1
        '
        Me.InformationSeparator1.Index = 2
        Me.InformationSeparator1.Text = "-"
        '
        'RegisterMenu
        '
        Me.RegisterMenu.Index = 3
        Me.RegisterMenu.Text = "&Register"
        '
        'UnregisterMenu
        '
        Me.UnregisterMenu.Index = 4
        Me.UnregisterMenu.Text = "&Un-Register"
        '
        'SupportMenu
        '
        Me.SupportMenu.Index = 5
        Me.SupportMenu.Text = "&Support"
        '
        'InformationSeparator2
        '
        Me.InformationSeparator2.Index = 6
        Me.InformationSeparator2.Text = "-"
        '
        'ViewSalesLogMenu
        '
        Me.ViewSalesLogMenu.Index = 7
        Me.ViewSalesLogMenu.Text = "View Sales Log"
        Me.ViewSalesLogMenu.Visible = False
        '
        'ViewApplicationLogMenu
        '
        Me.ViewApplicationLogMenu.Index = 8
        Me.ViewApplicationLogMenu.Text = "&View Application Log"
        '
        'ViewSalesReceiptByRefMenu
        '
        Me.ViewSalesReceiptByRefMenu.Index = 9
        Me.ViewSalesReceiptByRefMenu.Text = "View Sales Receipt by RefNumber"
        Me.ViewSalesReceiptByRefMenu.Visible = False
        '
        'ViewTransactionLogMenu
        '
        Me.ViewTransactionLogMenu.Index = 10
        Me.ViewTransactionLogMenu.Text = "View Transaction Log"
        '
        'ReportsMenu
        '
        Me.ReportsMenu.Index = 2
        Me.ReportsMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.TransactionReportMenu, Me.SalesReportMenu})
        Me.ReportsMenu.Text = "Reports"
        '
        'TransactionReportMenu
        '
        Me.TransactionReportMenu.Index = 0
        Me.TransactionReportMenu.Text = "Transaction Report"
        '
        'SalesReportMenu
        '
        Me.SalesReportMenu.Index = 1
        Me.SalesReportMenu.Text = "Sales Report"
        '
        'ResetTimer
        '
        Me.ResetTimer.Interval = 15000
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = My.Resources.Resources.GarvoLorDoubleClickToOpen
        Me.NotifyIcon1.Visible = True
        '
        'POSButton
        '
        Me.POSButton.BackColor = System.Drawing.SystemColors.Control
        Me.POSButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.POSButton.Location = New System.Drawing.Point(204, 4)
        Me.POSButton.Name = "POSButton"
        Me.POSButton.Size = New System.Drawing.Size(73, 60)
        Me.POSButton.TabIndex = 1
        Me.POSButton.Text = "Acquire Transaction"
        Me.POSButton.UseVisualStyleBackColor = False
        '
        'HelpBtn
        '
        Me.HelpBtn.BackgroundImage = My.Resources.Resources.QBMerchant
        Me.HelpBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HelpBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpBtn.Location = New System.Drawing.Point(438, 106)
        Me.HelpBtn.Name = "HelpBtn"
        Me.HelpBtn.Size = New System.Drawing.Size(59, 60)
        Me.HelpBtn.TabIndex = 2
        Me.HelpBtn.Text = "Help"
        Me.HelpBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.HelpBtn.UseVisualStyleBackColor = False
        '
        'ViewLogBtn
        '
        Me.ViewLogBtn.Location = New System.Drawing.Point(367, 106)
        Me.ViewLogBtn.Name = "ViewLogBtn"
        Me.ViewLogBtn.Size = New System.Drawing.Size(60, 60)
        Me.ViewLogBtn.TabIndex = 3
        Me.ViewLogBtn.Text = "View Logfile"
        Me.ViewLogBtn.UseVisualStyleBackColor = True
        '
        'ProcessPaymentBtn
        '
        Me.ProcessPaymentBtn.Enabled = False
        Me.ProcessPaymentBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ProcessPaymentBtn.Location = New System.Drawing.Point(280, 106)
        Me.ProcessPaymentBtn.Name = "ProcessPaymentBtn"
        Me.ProcessPaymentBtn.Size = New System.Drawing.Size(60, 60)
        Me.ProcessPaymentBtn.TabIndex = 4
        Me.ProcessPaymentBtn.Text = "Process Payment"
        Me.ProcessPaymentBtn.UseVisualStyleBackColor = True
        '
        'InitBtn
        '
        Me.InitBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.InitBtn.Location = New System.Drawing.Point(15, 4)
        Me.InitBtn.Name = "InitBtn"
        Me.InitBtn.Size = New System.Drawing.Size(62, 60)
        Me.InitBtn.TabIndex = 6
        Me.InitBtn.Text = "Initialize Application"
        Me.InitBtn.UseVisualStyleBackColor = True
        '
        'SettingsBtn
        '
        Me.SettingsBtn.Location = New System.Drawing.Point(15, 106)
        Me.SettingsBtn.Name = "SettingsBtn"
        Me.SettingsBtn.Size = New System.Drawing.Size(60, 60)
        Me.SettingsBtn.TabIndex = 7
        Me.SettingsBtn.Text = "Settings"
        Me.SettingsBtn.UseVisualStyleBackColor = True
        '
        'ManualPaymentBtn
        '
        Me.ManualPaymentBtn.AutoEllipsis = True
        Me.ManualPaymentBtn.BackColor = System.Drawing.Color.White
        Me.ManualPaymentBtn.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.ManualPaymentBtn.Location = New System.Drawing.Point(172, 106)
        Me.ManualPaymentBtn.Name = "ManualPaymentBtn"
        Me.ManualPaymentBtn.Size = New System.Drawing.Size(60, 60)
        Me.ManualPaymentBtn.TabIndex = 8
        Me.ManualPaymentBtn.Text = "Virtual Terminal"
        Me.ManualPaymentBtn.UseVisualStyleBackColor = False
        '
        'SelectQBBtn
        '
        Me.SelectQBBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SelectQBBtn.Location = New System.Drawing.Point(96, 4)
        Me.SelectQBBtn.Name = "SelectQBBtn"
        Me.SelectQBBtn.Size = New System.Drawing.Size(80, 60)
        Me.SelectQBBtn.TabIndex = 9
        Me.SelectQBBtn.Text = "Select QuickBooks Version"
        Me.SelectQBBtn.UseVisualStyleBackColor = True
        '
        'SelectQBListbox
        '
        Me.SelectQBListbox.FormattingEnabled = True
        Me.SelectQBListbox.Items.AddRange(New Object() {"Pro, Premier, Enterprise", "Point of Sale"})
        Me.SelectQBListbox.Location = New System.Drawing.Point(38, 70)
        Me.SelectQBListbox.Name = "SelectQBListbox"
        Me.SelectQBListbox.Size = New System.Drawing.Size(138, 30)
        Me.SelectQBListbox.TabIndex = 10
        Me.SelectQBListbox.Visible = False
        '
        'GetRPinQB
        '
        Me.GetRPinQB.Location = New System.Drawing.Point(345, 4)
        Me.GetRPinQB.Name = "GetRPinQB"
        Me.GetRPinQB.Size = New System.Drawing.Size(73, 22)
        Me.GetRPinQB.TabIndex = 11
        Me.GetRPinQB.Text = "Receive Payment"
        Me.GetRPinQB.UseVisualStyleBackColor = True
        Me.GetRPinQB.Visible = False
        '
        'getSRinQBBtn
        '
        Me.getSRinQBBtn.Location = New System.Drawing.Point(345, 32)
        Me.getSRinQBBtn.Name = "getSRinQBBtn"
        Me.getSRinQBBtn.Size = New System.Drawing.Size(73, 22)
        Me.getSRinQBBtn.TabIndex = 12
        Me.getSRinQBBtn.Text = "Sales receipt"
        Me.getSRinQBBtn.UseVisualStyleBackColor = True
        Me.getSRinQBBtn.Visible = False
        '
        'GetCMinQBBtn
        '
        Me.GetCMinQBBtn.Location = New System.Drawing.Point(424, 32)
        Me.GetCMinQBBtn.Name = "GetCMinQBBtn"
        Me.GetCMinQBBtn.Size = New System.Drawing.Size(73, 22)
        Me.GetCMinQBBtn.TabIndex = 13
        Me.GetCMinQBBtn.Text = "Credit memo"
        Me.GetCMinQBBtn.UseVisualStyleBackColor = True
        Me.GetCMinQBBtn.Visible = False
        '
        'getInvinQBBtn
        '
        Me.getInvinQBBtn.Location = New System.Drawing.Point(424, 4)
        Me.getInvinQBBtn.Name = "getInvinQBBtn"
        Me.getInvinQBBtn.Size = New System.Drawing.Size(73, 22)
        Me.getInvinQBBtn.TabIndex = 14
        Me.getInvinQBBtn.Text = "Invoices"
        Me.getInvinQBBtn.UseVisualStyleBackColor = True
        Me.getInvinQBBtn.Visible = False
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(509, 204)
        Me.Controls.Add(Me.getInvinQBBtn)
        Me.Controls.Add(Me.GetCMinQBBtn)
        Me.Controls.Add(Me.getSRinQBBtn)
        Me.Controls.Add(Me.GetRPinQB)
        Me.Controls.Add(Me.SelectQBListbox)
        Me.Controls.Add(Me.SelectQBBtn)
        Me.Controls.Add(Me.ManualPaymentBtn)
        Me.Controls.Add(Me.SettingsBtn)
        Me.Controls.Add(Me.InitBtn)
        Me.Controls.Add(Me.ProcessPaymentBtn)
        Me.Controls.Add(Me.ViewLogBtn)
        Me.Controls.Add(Me.HelpBtn)
        Me.Controls.Add(Me.POSButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "MainForm"
        Me.Text = "GarvoLor 2"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents EventTimer As System.Windows.Forms.Timer
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ToolsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents SubscribeMenu As System.Windows.Forms.MenuItem
    Friend WithEvents SettingsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ManualPayMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ResetTimer As System.Windows.Forms.Timer
    Friend WithEvents InformationMenu As System.Windows.Forms.MenuItem
    Friend WithEvents AboutMenu As System.Windows.Forms.MenuItem
    Friend WithEvents RegisterMenu As System.Windows.Forms.MenuItem
    Friend WithEvents UnregisterMenu As System.Windows.Forms.MenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.MenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents GetSalesReceiptMenu As System.Windows.Forms.MenuItem
    Friend WithEvents POSButton As System.Windows.Forms.Button
    Friend WithEvents HelpBtn As System.Windows.Forms.Button
    Friend WithEvents ViewLogBtn As System.Windows.Forms.Button
    Friend WithEvents ProcessPaymentBtn As System.Windows.Forms.Button
    Friend WithEvents InitBtn As System.Windows.Forms.Button
    Friend WithEvents SettingsBtn As System.Windows.Forms.Button
    Friend WithEvents ManualPaymentBtn As System.Windows.Forms.Button
    Friend WithEvents SelectQBBtn As System.Windows.Forms.Button
    Friend WithEvents SelectQBListbox As System.Windows.Forms.ListBox
    Friend WithEvents SupportMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ToolsSeparator As System.Windows.Forms.MenuItem
    Friend WithEvents InformationSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents InformationSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents ViewApplicationLogMenu As System.Windows.Forms.MenuItem
    Friend WithEvents GetRPinQB As System.Windows.Forms.Button
    Friend WithEvents getSRinQBBtn As System.Windows.Forms.Button
    Friend WithEvents GetCMinQBBtn As System.Windows.Forms.Button
    Friend WithEvents getInvinQBBtn As System.Windows.Forms.Button
    Friend WithEvents ViewSalesLogMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ReportsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents TransactionReportMenu As System.Windows.Forms.MenuItem
    Friend WithEvents SalesReportMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ViewSalesReceiptByRefMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ViewTransactionLogMenu As System.Windows.Forms.MenuItem

End Class
