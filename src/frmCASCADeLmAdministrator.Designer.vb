Partial Friend Class frmCASCADeLmAdministrator
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCASCADeLmAdministrator))
        Me.btnClose = New System.Windows.Forms.Button
        Me.licenseStatusText = New System.Windows.Forms.TextBox
        Me.licenseStatusLabel = New System.Windows.Forms.Label
        Me.computerText = New System.Windows.Forms.TextBox
        Me.computerLabel = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtConcurrentUsers = New System.Windows.Forms.TextBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabMonitorUsers = New System.Windows.Forms.TabPage
        Me.lvwUsers = New System.Windows.Forms.ListView
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnRefreshUsers = New System.Windows.Forms.Button
        Me.btnForceCheckin = New System.Windows.Forms.Button
        Me.btnUpdateMaxLeaseDays = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.nudMaxLeaseDays = New System.Windows.Forms.NumericUpDown
        Me.tabLicenseStatus = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtTcpAddress = New System.Windows.Forms.TextBox
        Me.btnUpdateAddress = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtTcpPort = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.messageLabel = New System.Windows.Forms.Label
        Me.tabLogSettings = New System.Windows.Forms.TabPage
        Me.btnReadLogSettings = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.btnUpdateLogSettings = New System.Windows.Forms.Button
        Me.chkLogTimeOutMessages = New System.Windows.Forms.CheckBox
        Me.chkLogLeaseInOutMessages = New System.Windows.Forms.CheckBox
        Me.chkLogCheckInOutMessages = New System.Windows.Forms.CheckBox
        Me.chkLogFileMessages = New System.Windows.Forms.CheckBox
        Me.chkLogServiceMessages = New System.Windows.Forms.CheckBox
        Me.chkLogCommMessages = New System.Windows.Forms.CheckBox
        Me.chkLogErrorMessages = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnClearMessages = New System.Windows.Forms.Button
        Me.txtMesg = New System.Windows.Forms.TextBox
        Me.chkLogStatusMessages = New System.Windows.Forms.CheckBox
        Me.TabControl1.SuspendLayout()
        Me.tabMonitorUsers.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.nudMaxLeaseDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabLicenseStatus.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabLogSettings.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Name = "btnClose"
        '
        'licenseStatusText
        '
        resources.ApplyResources(Me.licenseStatusText, "licenseStatusText")
        Me.licenseStatusText.Name = "licenseStatusText"
        Me.licenseStatusText.ReadOnly = True
        '
        'licenseStatusLabel
        '
        resources.ApplyResources(Me.licenseStatusLabel, "licenseStatusLabel")
        Me.licenseStatusLabel.Name = "licenseStatusLabel"
        '
        'computerText
        '
        resources.ApplyResources(Me.computerText, "computerText")
        Me.computerText.Name = "computerText"
        Me.computerText.ReadOnly = True
        '
        'computerLabel
        '
        resources.ApplyResources(Me.computerLabel, "computerLabel")
        Me.computerLabel.Name = "computerLabel"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtConcurrentUsers
        '
        resources.ApplyResources(Me.txtConcurrentUsers, "txtConcurrentUsers")
        Me.txtConcurrentUsers.Name = "txtConcurrentUsers"
        Me.txtConcurrentUsers.ReadOnly = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabMonitorUsers)
        Me.TabControl1.Controls.Add(Me.tabLicenseStatus)
        Me.TabControl1.Controls.Add(Me.tabLogSettings)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'tabMonitorUsers
        '
        Me.tabMonitorUsers.Controls.Add(Me.lvwUsers)
        Me.tabMonitorUsers.Controls.Add(Me.Panel2)
        resources.ApplyResources(Me.tabMonitorUsers, "tabMonitorUsers")
        Me.tabMonitorUsers.Name = "tabMonitorUsers"
        Me.tabMonitorUsers.UseVisualStyleBackColor = True
        '
        'lvwUsers
        '
        Me.lvwUsers.CheckBoxes = True
        resources.ApplyResources(Me.lvwUsers, "lvwUsers")
        Me.lvwUsers.Name = "lvwUsers"
        Me.lvwUsers.UseCompatibleStateImageBehavior = False
        Me.lvwUsers.View = System.Windows.Forms.View.List
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnRefreshUsers)
        Me.Panel2.Controls.Add(Me.btnForceCheckin)
        Me.Panel2.Controls.Add(Me.btnUpdateMaxLeaseDays)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.nudMaxLeaseDays)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'btnRefreshUsers
        '
        resources.ApplyResources(Me.btnRefreshUsers, "btnRefreshUsers")
        Me.btnRefreshUsers.Name = "btnRefreshUsers"
        Me.btnRefreshUsers.UseVisualStyleBackColor = True
        '
        'btnForceCheckin
        '
        resources.ApplyResources(Me.btnForceCheckin, "btnForceCheckin")
        Me.btnForceCheckin.Name = "btnForceCheckin"
        Me.btnForceCheckin.UseVisualStyleBackColor = True
        '
        'btnUpdateMaxLeaseDays
        '
        resources.ApplyResources(Me.btnUpdateMaxLeaseDays, "btnUpdateMaxLeaseDays")
        Me.btnUpdateMaxLeaseDays.Name = "btnUpdateMaxLeaseDays"
        Me.btnUpdateMaxLeaseDays.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'nudMaxLeaseDays
        '
        resources.ApplyResources(Me.nudMaxLeaseDays, "nudMaxLeaseDays")
        Me.nudMaxLeaseDays.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudMaxLeaseDays.Name = "nudMaxLeaseDays"
        '
        'tabLicenseStatus
        '
        Me.tabLicenseStatus.Controls.Add(Me.GroupBox2)
        Me.tabLicenseStatus.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.tabLicenseStatus, "tabLicenseStatus")
        Me.tabLicenseStatus.Name = "tabLicenseStatus"
        Me.tabLicenseStatus.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtTcpAddress)
        Me.GroupBox2.Controls.Add(Me.btnUpdateAddress)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txtTcpPort)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtTcpAddress
        '
        resources.ApplyResources(Me.txtTcpAddress, "txtTcpAddress")
        Me.txtTcpAddress.Name = "txtTcpAddress"
        '
        'btnUpdateAddress
        '
        resources.ApplyResources(Me.btnUpdateAddress, "btnUpdateAddress")
        Me.btnUpdateAddress.Name = "btnUpdateAddress"
        Me.btnUpdateAddress.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txtTcpPort
        '
        resources.ApplyResources(Me.txtTcpPort, "txtTcpPort")
        Me.txtTcpPort.Name = "txtTcpPort"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.licenseStatusLabel)
        Me.GroupBox1.Controls.Add(Me.licenseStatusText)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtConcurrentUsers)
        Me.GroupBox1.Controls.Add(Me.messageLabel)
        Me.GroupBox1.Controls.Add(Me.computerLabel)
        Me.GroupBox1.Controls.Add(Me.computerText)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'messageLabel
        '
        resources.ApplyResources(Me.messageLabel, "messageLabel")
        Me.messageLabel.Name = "messageLabel"
        '
        'tabLogSettings
        '
        Me.tabLogSettings.Controls.Add(Me.chkLogStatusMessages)
        Me.tabLogSettings.Controls.Add(Me.btnReadLogSettings)
        Me.tabLogSettings.Controls.Add(Me.TextBox1)
        Me.tabLogSettings.Controls.Add(Me.btnUpdateLogSettings)
        Me.tabLogSettings.Controls.Add(Me.chkLogTimeOutMessages)
        Me.tabLogSettings.Controls.Add(Me.chkLogLeaseInOutMessages)
        Me.tabLogSettings.Controls.Add(Me.chkLogCheckInOutMessages)
        Me.tabLogSettings.Controls.Add(Me.chkLogFileMessages)
        Me.tabLogSettings.Controls.Add(Me.chkLogServiceMessages)
        Me.tabLogSettings.Controls.Add(Me.chkLogCommMessages)
        Me.tabLogSettings.Controls.Add(Me.chkLogErrorMessages)
        resources.ApplyResources(Me.tabLogSettings, "tabLogSettings")
        Me.tabLogSettings.Name = "tabLogSettings"
        Me.tabLogSettings.UseVisualStyleBackColor = True
        '
        'btnReadLogSettings
        '
        resources.ApplyResources(Me.btnReadLogSettings, "btnReadLogSettings")
        Me.btnReadLogSettings.Name = "btnReadLogSettings"
        Me.btnReadLogSettings.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'btnUpdateLogSettings
        '
        resources.ApplyResources(Me.btnUpdateLogSettings, "btnUpdateLogSettings")
        Me.btnUpdateLogSettings.Name = "btnUpdateLogSettings"
        Me.btnUpdateLogSettings.UseVisualStyleBackColor = True
        '
        'chkLogTimeOutMessages
        '
        resources.ApplyResources(Me.chkLogTimeOutMessages, "chkLogTimeOutMessages")
        Me.chkLogTimeOutMessages.Name = "chkLogTimeOutMessages"
        Me.chkLogTimeOutMessages.UseVisualStyleBackColor = True
        '
        'chkLogLeaseInOutMessages
        '
        resources.ApplyResources(Me.chkLogLeaseInOutMessages, "chkLogLeaseInOutMessages")
        Me.chkLogLeaseInOutMessages.Name = "chkLogLeaseInOutMessages"
        Me.chkLogLeaseInOutMessages.UseVisualStyleBackColor = True
        '
        'chkLogCheckInOutMessages
        '
        resources.ApplyResources(Me.chkLogCheckInOutMessages, "chkLogCheckInOutMessages")
        Me.chkLogCheckInOutMessages.Name = "chkLogCheckInOutMessages"
        Me.chkLogCheckInOutMessages.UseVisualStyleBackColor = True
        '
        'chkLogFileMessages
        '
        resources.ApplyResources(Me.chkLogFileMessages, "chkLogFileMessages")
        Me.chkLogFileMessages.Name = "chkLogFileMessages"
        Me.chkLogFileMessages.UseVisualStyleBackColor = True
        '
        'chkLogServiceMessages
        '
        resources.ApplyResources(Me.chkLogServiceMessages, "chkLogServiceMessages")
        Me.chkLogServiceMessages.Name = "chkLogServiceMessages"
        Me.chkLogServiceMessages.UseVisualStyleBackColor = True
        '
        'chkLogCommMessages
        '
        resources.ApplyResources(Me.chkLogCommMessages, "chkLogCommMessages")
        Me.chkLogCommMessages.Name = "chkLogCommMessages"
        Me.chkLogCommMessages.UseVisualStyleBackColor = True
        '
        'chkLogErrorMessages
        '
        resources.ApplyResources(Me.chkLogErrorMessages, "chkLogErrorMessages")
        Me.chkLogErrorMessages.Name = "chkLogErrorMessages"
        Me.chkLogErrorMessages.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnClearMessages)
        Me.Panel1.Controls.Add(Me.txtMesg)
        Me.Panel1.Controls.Add(Me.btnClose)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnClearMessages
        '
        resources.ApplyResources(Me.btnClearMessages, "btnClearMessages")
        Me.btnClearMessages.Name = "btnClearMessages"
        Me.btnClearMessages.UseVisualStyleBackColor = True
        '
        'txtMesg
        '
        resources.ApplyResources(Me.txtMesg, "txtMesg")
        Me.txtMesg.Name = "txtMesg"
        Me.txtMesg.ReadOnly = True
        '
        'chkLogStatusMessages
        '
        resources.ApplyResources(Me.chkLogStatusMessages, "chkLogStatusMessages")
        Me.chkLogStatusMessages.Name = "chkLogStatusMessages"
        Me.chkLogStatusMessages.UseVisualStyleBackColor = True
        '
        'frmCASCADeLmAdministrator
        '
        Me.AcceptButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCASCADeLmAdministrator"
        Me.TabControl1.ResumeLayout(False)
        Me.tabMonitorUsers.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.nudMaxLeaseDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabLicenseStatus.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabLogSettings.ResumeLayout(False)
        Me.tabLogSettings.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected WithEvents btnClose As System.Windows.Forms.Button
    Protected WithEvents licenseStatusText As System.Windows.Forms.TextBox
    Protected WithEvents licenseStatusLabel As System.Windows.Forms.Label
    Protected WithEvents computerText As System.Windows.Forms.TextBox
    Protected WithEvents computerLabel As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtConcurrentUsers As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabLicenseStatus As System.Windows.Forms.TabPage
    Friend WithEvents tabMonitorUsers As System.Windows.Forms.TabPage
    Protected WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudMaxLeaseDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnUpdateMaxLeaseDays As System.Windows.Forms.Button
    Friend WithEvents btnUpdateAddress As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtTcpPort As System.Windows.Forms.TextBox
    Friend WithEvents txtTcpAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lvwUsers As System.Windows.Forms.ListView
    Friend WithEvents txtMesg As System.Windows.Forms.TextBox
    Protected WithEvents messageLabel As System.Windows.Forms.Label
    Friend WithEvents btnForceCheckin As System.Windows.Forms.Button
    Friend WithEvents btnRefreshUsers As System.Windows.Forms.Button
    Friend WithEvents btnClearMessages As System.Windows.Forms.Button
    Friend WithEvents tabLogSettings As System.Windows.Forms.TabPage
    Friend WithEvents chkLogTimeOutMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogLeaseInOutMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogCheckInOutMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogFileMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogServiceMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogCommMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogErrorMessages As System.Windows.Forms.CheckBox
    Friend WithEvents btnUpdateLogSettings As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnReadLogSettings As System.Windows.Forms.Button
    Friend WithEvents chkLogStatusMessages As System.Windows.Forms.CheckBox
End Class
