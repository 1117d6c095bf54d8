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
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.SubscribeMenu = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.ManulPayMenu = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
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
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem3, Me.MenuItem15})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SubscribeMenu, Me.MenuItem2, Me.MenuItem13, Me.ManulPayMenu, Me.MenuItem8})
        Me.MenuItem1.Text = "&Tools"
        '
        'SubscribeMenu
        '
        Me.SubscribeMenu.Index = 0
        Me.SubscribeMenu.Text = "Initialize"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "&Settings"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 2
        Me.MenuItem13.Text = "-"
        '
        'ManulPayMenu
        '
        Me.ManulPayMenu.Index = 3
        Me.ManulPayMenu.Text = "&Virtual Terminal"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 4
        Me.MenuItem8.Text = "Get &Sales receipt from QuickBooks"
        Me.MenuItem8.Visible = False
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem7, Me.MenuItem11, Me.MenuItem5, Me.MenuItem6, Me.MenuItem9, Me.MenuItem12, Me.MenuItem14, Me.MenuItem10, Me.MenuItem18, Me.MenuItem19})
        Me.MenuItem3.Text = "&Information"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "&About"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 1
        Me.MenuItem7.Text = "&Help"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 2
        Me.MenuItem11.Text = "-"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.Text = "&Register"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 4
        Me.MenuItem6.Text = "&Un-Register"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 5
        Me.MenuItem9.Text = "&Support"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 6
        Me.MenuItem12.Text = "-"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 7
        Me.MenuItem14.Text = "View Sales Log"
        Me.MenuItem14.Visible = False
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 8
        Me.MenuItem10.Text = "&View Application Log"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 9
        Me.MenuItem18.Text = "View Sales Receipt by RefNumber"
        Me.MenuItem18.Visible = False
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 10
        Me.MenuItem19.Text = "View Transaction Log"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 2
        Me.MenuItem15.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem16, Me.MenuItem17})
        Me.MenuItem15.Text = "Reports"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 0
        Me.MenuItem16.Text = "Transaction Report"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 1
        Me.MenuItem17.Text = "Sales Report"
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

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents SubscribeMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents ManulPayMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ResetTimer As System.Windows.Forms.Timer
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents POSButton As System.Windows.Forms.Button
    Friend WithEvents HelpBtn As System.Windows.Forms.Button
    Friend WithEvents ViewLogBtn As System.Windows.Forms.Button
    Friend WithEvents ProcessPaymentBtn As System.Windows.Forms.Button
    Friend WithEvents InitBtn As System.Windows.Forms.Button
    Friend WithEvents SettingsBtn As System.Windows.Forms.Button
    Friend WithEvents ManualPaymentBtn As System.Windows.Forms.Button
    Friend WithEvents SelectQBBtn As System.Windows.Forms.Button
    Friend WithEvents SelectQBListbox As System.Windows.Forms.ListBox
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents GetRPinQB As System.Windows.Forms.Button
    Friend WithEvents getSRinQBBtn As System.Windows.Forms.Button
    Friend WithEvents GetCMinQBBtn As System.Windows.Forms.Button
    Friend WithEvents getInvinQBBtn As System.Windows.Forms.Button
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem

End Class
