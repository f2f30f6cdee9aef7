<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.lblPathToExchange = New System.Windows.Forms.Label()
        Me.txtPathToExchange = New System.Windows.Forms.TextBox()
        Me.lblTCUPathToExchange = New System.Windows.Forms.Label()
        Me.txtTCUPathToExchange = New System.Windows.Forms.TextBox()
        Me.lblTCUConnectionString = New System.Windows.Forms.Label()
        Me.txtTCUConnectionString = New System.Windows.Forms.TextBox()
        Me.btnConnection = New System.Windows.Forms.Button()
        Me.lblTCUConnectionType = New System.Windows.Forms.Label()
        Me.cmbTCUConnectionType = New System.Windows.Forms.ComboBox()
        Me.chkAutomaticallyApproveCustomerOrders = New System.Windows.Forms.CheckBox()
        Me.lblGpsStartTime = New System.Windows.Forms.Label()
        Me.dtpGpsStartTime = New System.Windows.Forms.DateTimePicker()
        Me.lblGpsEndTime = New System.Windows.Forms.Label()
        Me.dtpGpsEndTime = New System.Windows.Forms.DateTimePicker()
        Me.lblBingKey = New System.Windows.Forms.Label()
        Me.txtBingKey = New System.Windows.Forms.TextBox()
        Me.chkAutoRun = New System.Windows.Forms.CheckBox()
        Me.lblAdminLogin = New System.Windows.Forms.Label()
        Me.txtAdminLogin = New System.Windows.Forms.TextBox()
        Me.lblAdminPassword = New System.Windows.Forms.Label()
        Me.txtAdminPassword = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(12, 15)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(250, 18)
        Me.lblPort.Text = "Port:"
        '
        'nudPort
        '
        Me.nudPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPort.Value = New Decimal(New Integer() {8080, 0, 0, 0})
        Me.nudPort.Location = New System.Drawing.Point(270, 12)
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(110, 22)
        Me.nudPort.TabIndex = 0
        '
        'lblPathToExchange
        '
        Me.lblPathToExchange.Location = New System.Drawing.Point(12, 45)
        Me.lblPathToExchange.Name = "lblPathToExchange"
        Me.lblPathToExchange.Size = New System.Drawing.Size(250, 18)
        Me.lblPathToExchange.Text = "Exchange folder of the inventory terminals:"
        '
        'txtPathToExchange
        '
        Me.txtPathToExchange.Location = New System.Drawing.Point(270, 42)
        Me.txtPathToExchange.Name = "txtPathToExchange"
        Me.txtPathToExchange.Size = New System.Drawing.Size(300, 22)
        Me.txtPathToExchange.TabIndex = 1
        '
        'lblTCUPathToExchange
        '
        Me.lblTCUPathToExchange.Location = New System.Drawing.Point(12, 75)
        Me.lblTCUPathToExchange.Name = "lblTCUPathToExchange"
        Me.lblTCUPathToExchange.Size = New System.Drawing.Size(250, 18)
        Me.lblTCUPathToExchange.Text = "Exchange folder of the agents:"
        '
        'txtTCUPathToExchange
        '
        Me.txtTCUPathToExchange.Location = New System.Drawing.Point(270, 72)
        Me.txtTCUPathToExchange.Name = "txtTCUPathToExchange"
        Me.txtTCUPathToExchange.Size = New System.Drawing.Size(300, 22)
        Me.txtTCUPathToExchange.TabIndex = 2
        '
        'lblTCUConnectionString
        '
        Me.lblTCUConnectionString.Location = New System.Drawing.Point(12, 105)
        Me.lblTCUConnectionString.Name = "lblTCUConnectionString"
        Me.lblTCUConnectionString.Size = New System.Drawing.Size(250, 18)
        Me.lblTCUConnectionString.Text = "Accounting database:"
        '
        'txtTCUConnectionString
        '
        Me.txtTCUConnectionString.Location = New System.Drawing.Point(270, 102)
        Me.txtTCUConnectionString.Name = "txtTCUConnectionString"
        Me.txtTCUConnectionString.Size = New System.Drawing.Size(260, 22)
        Me.txtTCUConnectionString.TabIndex = 3
        '
        'btnConnection
        '
        Me.btnConnection.Location = New System.Drawing.Point(535, 101)
        Me.btnConnection.Name = "btnConnection"
        Me.btnConnection.Size = New System.Drawing.Size(35, 24)
        Me.btnConnection.TabIndex = 4
        Me.btnConnection.Text = "..."
        Me.btnConnection.UseVisualStyleBackColor = True
        '
        'lblTCUConnectionType
        '
        Me.lblTCUConnectionType.Location = New System.Drawing.Point(12, 135)
        Me.lblTCUConnectionType.Name = "lblTCUConnectionType"
        Me.lblTCUConnectionType.Size = New System.Drawing.Size(250, 18)
        Me.lblTCUConnectionType.Text = "Agents exchange through:"
        '
        'cmbTCUConnectionType
        '
        Me.cmbTCUConnectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTCUConnectionType.Items.AddRange(New Object() {"Database", "XML files"})
        Me.cmbTCUConnectionType.Location = New System.Drawing.Point(270, 132)
        Me.cmbTCUConnectionType.Name = "cmbTCUConnectionType"
        Me.cmbTCUConnectionType.Size = New System.Drawing.Size(300, 22)
        Me.cmbTCUConnectionType.TabIndex = 5
        '
        'chkAutomaticallyApproveCustomerOrders
        '
        Me.chkAutomaticallyApproveCustomerOrders.Text = "Approve customer orders automatically"
        Me.chkAutomaticallyApproveCustomerOrders.Location = New System.Drawing.Point(12, 162)
        Me.chkAutomaticallyApproveCustomerOrders.Name = "chkAutomaticallyApproveCustomerOrders"
        Me.chkAutomaticallyApproveCustomerOrders.Size = New System.Drawing.Size(340, 22)
        Me.chkAutomaticallyApproveCustomerOrders.TabIndex = 6
        '
        'lblGpsStartTime
        '
        Me.lblGpsStartTime.Location = New System.Drawing.Point(12, 195)
        Me.lblGpsStartTime.Name = "lblGpsStartTime"
        Me.lblGpsStartTime.Size = New System.Drawing.Size(250, 18)
        Me.lblGpsStartTime.Text = "GPS working hours, from:"
        '
        'dtpGpsStartTime
        '
        Me.dtpGpsStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpGpsStartTime.ShowUpDown = True
        Me.dtpGpsStartTime.Location = New System.Drawing.Point(270, 192)
        Me.dtpGpsStartTime.Name = "dtpGpsStartTime"
        Me.dtpGpsStartTime.Size = New System.Drawing.Size(110, 22)
        Me.dtpGpsStartTime.TabIndex = 7
        '
        'lblGpsEndTime
        '
        Me.lblGpsEndTime.Location = New System.Drawing.Point(12, 225)
        Me.lblGpsEndTime.Name = "lblGpsEndTime"
        Me.lblGpsEndTime.Size = New System.Drawing.Size(250, 18)
        Me.lblGpsEndTime.Text = "GPS working hours, to:"
        '
        'dtpGpsEndTime
        '
        Me.dtpGpsEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpGpsEndTime.ShowUpDown = True
        Me.dtpGpsEndTime.Location = New System.Drawing.Point(270, 222)
        Me.dtpGpsEndTime.Name = "dtpGpsEndTime"
        Me.dtpGpsEndTime.Size = New System.Drawing.Size(110, 22)
        Me.dtpGpsEndTime.TabIndex = 8
        '
        'lblBingKey
        '
        Me.lblBingKey.Location = New System.Drawing.Point(12, 255)
        Me.lblBingKey.Name = "lblBingKey"
        Me.lblBingKey.Size = New System.Drawing.Size(250, 18)
        Me.lblBingKey.Text = "Bing Maps key:"
        '
        'txtBingKey
        '
        Me.txtBingKey.Location = New System.Drawing.Point(270, 252)
        Me.txtBingKey.Name = "txtBingKey"
        Me.txtBingKey.Size = New System.Drawing.Size(300, 22)
        Me.txtBingKey.TabIndex = 9
        '
        'chkAutoRun
        '
        Me.chkAutoRun.Text = "Start with the system"
        Me.chkAutoRun.Location = New System.Drawing.Point(12, 282)
        Me.chkAutoRun.Name = "chkAutoRun"
        Me.chkAutoRun.Size = New System.Drawing.Size(340, 22)
        Me.chkAutoRun.TabIndex = 10
        '
        'lblAdminLogin
        '
        Me.lblAdminLogin.Location = New System.Drawing.Point(12, 315)
        Me.lblAdminLogin.Name = "lblAdminLogin"
        Me.lblAdminLogin.Size = New System.Drawing.Size(250, 18)
        Me.lblAdminLogin.Text = "Admin login:"
        '
        'txtAdminLogin
        '
        Me.txtAdminLogin.Location = New System.Drawing.Point(270, 312)
        Me.txtAdminLogin.Name = "txtAdminLogin"
        Me.txtAdminLogin.Size = New System.Drawing.Size(300, 22)
        Me.txtAdminLogin.TabIndex = 11
        '
        'lblAdminPassword
        '
        Me.lblAdminPassword.Location = New System.Drawing.Point(12, 345)
        Me.lblAdminPassword.Name = "lblAdminPassword"
        Me.lblAdminPassword.Size = New System.Drawing.Size(250, 18)
        Me.lblAdminPassword.Text = "Admin password:"
        '
        'txtAdminPassword
        '
        Me.txtAdminPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtAdminPassword.Location = New System.Drawing.Point(270, 342)
        Me.txtAdminPassword.Name = "txtAdminPassword"
        Me.txtAdminPassword.Size = New System.Drawing.Size(300, 22)
        Me.txtAdminPassword.TabIndex = 12
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(390, 380)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(85, 26)
        Me.btnSave.TabIndex = 13
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(485, 380)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 26)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Settings
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(584, 418)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtAdminPassword)
        Me.Controls.Add(Me.lblAdminPassword)
        Me.Controls.Add(Me.txtAdminLogin)
        Me.Controls.Add(Me.lblAdminLogin)
        Me.Controls.Add(Me.chkAutoRun)
        Me.Controls.Add(Me.txtBingKey)
        Me.Controls.Add(Me.lblBingKey)
        Me.Controls.Add(Me.dtpGpsEndTime)
        Me.Controls.Add(Me.lblGpsEndTime)
        Me.Controls.Add(Me.dtpGpsStartTime)
        Me.Controls.Add(Me.lblGpsStartTime)
        Me.Controls.Add(Me.chkAutomaticallyApproveCustomerOrders)
        Me.Controls.Add(Me.cmbTCUConnectionType)
        Me.Controls.Add(Me.lblTCUConnectionType)
        Me.Controls.Add(Me.btnConnection)
        Me.Controls.Add(Me.txtTCUConnectionString)
        Me.Controls.Add(Me.lblTCUConnectionString)
        Me.Controls.Add(Me.txtTCUPathToExchange)
        Me.Controls.Add(Me.lblTCUPathToExchange)
        Me.Controls.Add(Me.txtPathToExchange)
        Me.Controls.Add(Me.lblPathToExchange)
        Me.Controls.Add(Me.nudPort)
        Me.Controls.Add(Me.lblPort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents nudPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPathToExchange As System.Windows.Forms.Label
    Friend WithEvents txtPathToExchange As System.Windows.Forms.TextBox
    Friend WithEvents lblTCUPathToExchange As System.Windows.Forms.Label
    Friend WithEvents txtTCUPathToExchange As System.Windows.Forms.TextBox
    Friend WithEvents lblTCUConnectionString As System.Windows.Forms.Label
    Friend WithEvents txtTCUConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents btnConnection As System.Windows.Forms.Button
    Friend WithEvents lblTCUConnectionType As System.Windows.Forms.Label
    Friend WithEvents cmbTCUConnectionType As System.Windows.Forms.ComboBox
    Friend WithEvents chkAutomaticallyApproveCustomerOrders As System.Windows.Forms.CheckBox
    Friend WithEvents lblGpsStartTime As System.Windows.Forms.Label
    Friend WithEvents dtpGpsStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblGpsEndTime As System.Windows.Forms.Label
    Friend WithEvents dtpGpsEndTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblBingKey As System.Windows.Forms.Label
    Friend WithEvents txtBingKey As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoRun As System.Windows.Forms.CheckBox
    Friend WithEvents lblAdminLogin As System.Windows.Forms.Label
    Friend WithEvents txtAdminLogin As System.Windows.Forms.TextBox
    Friend WithEvents lblAdminPassword As System.Windows.Forms.Label
    Friend WithEvents txtAdminPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
