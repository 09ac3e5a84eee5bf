Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
Me.lblOptionName = New System.Windows.Forms.Label()
Me.lblSeparator = New System.Windows.Forms.Label()
Me.tabEmailNotification = New System.Windows.Forms.TabPage()
Me.chkEnableEmailNotifications = New System.Windows.Forms.CheckBox()
Me.lblSMTPServerName = New System.Windows.Forms.Label()
Me.txtSMTPServerName = New System.Windows.Forms.TextBox()
Me.txtFromAddress = New System.Windows.Forms.TextBox()
Me.txtToAddress = New System.Windows.Forms.TextBox()
Me.txtSubject = New System.Windows.Forms.TextBox()
Me.lblFromAdrs = New System.Windows.Forms.Label()
Me.lblToAddress = New System.Windows.Forms.Label()
Me.lblSubject = New System.Windows.Forms.Label()
Me.btnSendTestEmail = New System.Windows.Forms.Button()
Me.tabRG900RFID = New System.Windows.Forms.TabPage()
Me.lblRG900SerialNumber = New System.Windows.Forms.Label()
Me.cboRG900SerialNumber = New System.Windows.Forms.ComboBox()
Me.lblRG900Power = New System.Windows.Forms.Label()
Me.txtRG900Power = New System.Windows.Forms.TextBox()
Me.lblRG900PowerUoM = New System.Windows.Forms.Label()
Me.btnTestConnection = New System.Windows.Forms.Button()
Me.lblRG900Status = New System.Windows.Forms.Label()
Me.lblRG900Info = New System.Windows.Forms.Label()
Me.tabShifts = New System.Windows.Forms.TabPage()
Me.lblShift1StartTime = New System.Windows.Forms.Label()
Me.dtpShift1StartTime = New System.Windows.Forms.DateTimePicker()
Me.lblShift2StartTime = New System.Windows.Forms.Label()
Me.dtpShift2StartTime = New System.Windows.Forms.DateTimePicker()
Me.lblShift3StartTime = New System.Windows.Forms.Label()
Me.dtpShift3StartTime = New System.Windows.Forms.DateTimePicker()
Me.tabTagData = New System.Windows.Forms.TabPage()
Me.GroupBox3 = New System.Windows.Forms.GroupBox()
Me.rdoWarnAndDisable = New System.Windows.Forms.RadioButton()
Me.rdoWarnOnly = New System.Windows.Forms.RadioButton()
Me.txtMfrCode = New System.Windows.Forms.TextBox()
Me.txtStationId = New System.Windows.Forms.TextBox()
Me.txtPlantCode = New System.Windows.Forms.TextBox()
Me.lblStationId = New System.Windows.Forms.Label()
Me.lblPlantCode = New System.Windows.Forms.Label()
Me.lblMfrCode = New System.Windows.Forms.Label()
Me.cboFilterValue = New System.Windows.Forms.ComboBox()
Me.lblFilterValue = New System.Windows.Forms.Label()
Me.tabGeneral = New System.Windows.Forms.TabPage()
Me.GroupBox5 = New System.Windows.Forms.GroupBox()
Me.txtHelpLink = New System.Windows.Forms.TextBox()
Me.cbRecodeReasonRequired = New System.Windows.Forms.CheckBox()
Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
Me.grpBadgeScanner = New System.Windows.Forms.GroupBox()
Me.rdoUSBBasedBadge = New System.Windows.Forms.RadioButton()
Me.rdoCOMBasedBadge = New System.Windows.Forms.RadioButton()
Me.cboBadgeReaderPort = New System.Windows.Forms.ComboBox()
Me.cbEnableVerboseLogging = New System.Windows.Forms.CheckBox()
Me.Label1 = New System.Windows.Forms.Label()
Me.btnDownActivityTimeout = New System.Windows.Forms.Button()
Me.btnUpActivityTimeout = New System.Windows.Forms.Button()
Me.dtpActivityTimeout = New System.Windows.Forms.DateTimePicker()
Me.lblHostIPAdrs = New System.Windows.Forms.Label()
Me.txtHostIPAdrs = New System.Windows.Forms.TextBox()
Me.txtStationName = New System.Windows.Forms.TextBox()
Me.lblStationName = New System.Windows.Forms.Label()
Me.tbcOptions = New System.Windows.Forms.TabControl()
Me.tabDatabase = New System.Windows.Forms.TabPage()
Me.GroupBox4 = New System.Windows.Forms.GroupBox()
Me.pnlSnapshotSQLLogin = New System.Windows.Forms.Panel()
Me.txtSnapshotSQLUser = New System.Windows.Forms.TextBox()
Me.Label11 = New System.Windows.Forms.Label()
Me.Label12 = New System.Windows.Forms.Label()
Me.txtSnapshotSQLPassword = New System.Windows.Forms.TextBox()
Me.btnSnapshotTestSqlConnectionString = New System.Windows.Forms.Button()
Me.cbSnapshotUseSQLLogin = New System.Windows.Forms.CheckBox()
Me.txtSnapshotInitialCatalog = New System.Windows.Forms.TextBox()
Me.Label10 = New System.Windows.Forms.Label()
Me.txtSnapShotSQLDataSource = New System.Windows.Forms.TextBox()
Me.Label2 = New System.Windows.Forms.Label()
Me.tabSecurity = New System.Windows.Forms.TabPage()
Me.GroupBox1 = New System.Windows.Forms.GroupBox()
Me.lblCurrentPassword = New System.Windows.Forms.Label()
Me.btnSetNewPassword = New System.Windows.Forms.Button()
Me.txtNewPassword2 = New System.Windows.Forms.TextBox()
Me.lblNewPassword2 = New System.Windows.Forms.Label()
Me.txtNewPassword1 = New System.Windows.Forms.TextBox()
Me.lblNewPassword1 = New System.Windows.Forms.Label()
Me.txtCurrentPassword = New System.Windows.Forms.TextBox()
Me.GroupBox2 = New System.Windows.Forms.GroupBox()
Me.groupBox6 = New System.Windows.Forms.GroupBox()
Me.txtPassword3Current = New System.Windows.Forms.TextBox()
Me.txtPassword3New1 = New System.Windows.Forms.TextBox()
Me.label37 = New System.Windows.Forms.Label()
Me.txtPassword3New2 = New System.Windows.Forms.TextBox()
Me.label40 = New System.Windows.Forms.Label()
Me.btnSetNewPassword3 = New System.Windows.Forms.Button()
Me.label41 = New System.Windows.Forms.Label()
Me.txtPassword2Current = New System.Windows.Forms.TextBox()
Me.txtPassword2New1 = New System.Windows.Forms.TextBox()
Me.Label4 = New System.Windows.Forms.Label()
Me.txtPassword2New2 = New System.Windows.Forms.TextBox()
Me.Label5 = New System.Windows.Forms.Label()
Me.btnSetNewPassword2 = New System.Windows.Forms.Button()
Me.Label6 = New System.Windows.Forms.Label()
Me.tabCathedral = New System.Windows.Forms.TabPage()
Me.txtCathedralWarningMessage = New System.Windows.Forms.TextBox()
Me.Label3 = New System.Windows.Forms.Label()
Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
Me.txtProductGroupCriteria = New System.Windows.Forms.TextBox()
Me.txtSubType2Criteria = New System.Windows.Forms.TextBox()
Me.txtSubType1Criteria = New System.Windows.Forms.TextBox()
Me.cbProductGroupLogic = New System.Windows.Forms.CheckBox()
Me.cbSubType2Logic = New System.Windows.Forms.CheckBox()
Me.cbSubType1Logic = New System.Windows.Forms.CheckBox()
Me.cbProductGroupEnable = New System.Windows.Forms.CheckBox()
Me.cbSubType2Enable = New System.Windows.Forms.CheckBox()
Me.cbSubType1Enable = New System.Windows.Forms.CheckBox()
Me.cbInsertCharacteristicEnable = New System.Windows.Forms.CheckBox()
Me.txtInsertCharacteristicCriteria = New System.Windows.Forms.TextBox()
Me.cbInsertCharacteristicLogic = New System.Windows.Forms.CheckBox()
Me.btnOK = New System.Windows.Forms.Button()
Me.btnCancel = New System.Windows.Forms.Button()
Me.tlpMenu = New System.Windows.Forms.TableLayoutPanel()
Me.btnCathedral = New System.Windows.Forms.Button()
Me.btnDatabase = New System.Windows.Forms.Button()
Me.btnSecurity = New System.Windows.Forms.Button()
Me.btnRG900RFID = New System.Windows.Forms.Button()
Me.btnShifts = New System.Windows.Forms.Button()
Me.btnTagData = New System.Windows.Forms.Button()
Me.btnGeneral = New System.Windows.Forms.Button()
Me.tabEmailNotification.SuspendLayout()
Me.tabRG900RFID.SuspendLayout()
Me.tabShifts.SuspendLayout()
Me.tabTagData.SuspendLayout()
Me.GroupBox3.SuspendLayout()
Me.tabGeneral.SuspendLayout()
Me.GroupBox5.SuspendLayout()
Me.grpBadgeScanner.SuspendLayout()
Me.tbcOptions.SuspendLayout()
Me.tabDatabase.SuspendLayout()
Me.GroupBox4.SuspendLayout()
Me.pnlSnapshotSQLLogin.SuspendLayout()
Me.tabSecurity.SuspendLayout()
Me.GroupBox1.SuspendLayout()
Me.GroupBox2.SuspendLayout()
Me.groupBox6.SuspendLayout()
Me.tabCathedral.SuspendLayout()
Me.TableLayoutPanel1.SuspendLayout()
Me.tlpMenu.SuspendLayout()
Me.SuspendLayout()
'
'lblOptionName
'
Me.lblOptionName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.lblOptionName.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
Me.lblOptionName.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblOptionName.Location = New System.Drawing.Point(186, 12)
Me.lblOptionName.Margin = New System.Windows.Forms.Padding(3)
Me.lblOptionName.Name = "lblOptionName"
Me.lblOptionName.Size = New System.Drawing.Size(514, 24)
Me.lblOptionName.TabIndex = 1
Me.lblOptionName.Text = "lblOptionName"
'
'lblSeparator
'
Me.lblSeparator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.lblSeparator.Location = New System.Drawing.Point(185, 460)
Me.lblSeparator.Name = "lblSeparator"
Me.lblSeparator.Size = New System.Drawing.Size(515, 2)
Me.lblSeparator.TabIndex = 3
'
'tabEmailNotification
'
Me.tabEmailNotification.Controls.Add(Me.chkEnableEmailNotifications)
Me.tabEmailNotification.Controls.Add(Me.lblSMTPServerName)
Me.tabEmailNotification.Controls.Add(Me.txtSMTPServerName)
Me.tabEmailNotification.Controls.Add(Me.txtFromAddress)
Me.tabEmailNotification.Controls.Add(Me.txtToAddress)
Me.tabEmailNotification.Controls.Add(Me.txtSubject)
Me.tabEmailNotification.Controls.Add(Me.lblFromAdrs)
Me.tabEmailNotification.Controls.Add(Me.lblToAddress)
Me.tabEmailNotification.Controls.Add(Me.lblSubject)
Me.tabEmailNotification.Controls.Add(Me.btnSendTestEmail)
Me.tabEmailNotification.Location = New System.Drawing.Point(4, 5)
Me.tabEmailNotification.Name = "tabEmailNotification"
Me.tabEmailNotification.Size = New System.Drawing.Size(508, 359)
Me.tabEmailNotification.TabIndex = 6
Me.tabEmailNotification.Text = "Email Notification"
Me.tabEmailNotification.UseVisualStyleBackColor = True
'
'chkEnableEmailNotifications
'
Me.chkEnableEmailNotifications.AutoSize = True
Me.chkEnableEmailNotifications.Location = New System.Drawing.Point(12, 18)
Me.chkEnableEmailNotifications.Name = "chkEnableEmailNotifications"
Me.chkEnableEmailNotifications.Size = New System.Drawing.Size(151, 17)
Me.chkEnableEmailNotifications.TabIndex = 0
Me.chkEnableEmailNotifications.Text = "Enable Email Notification"
Me.chkEnableEmailNotifications.UseVisualStyleBackColor = True
'
'lblSMTPServerName
'
Me.lblSMTPServerName.AutoSize = True
Me.lblSMTPServerName.Location = New System.Drawing.Point(28, 45)
Me.lblSMTPServerName.Name = "lblSMTPServerName"
Me.lblSMTPServerName.Size = New System.Drawing.Size(102, 13)
Me.lblSMTPServerName.TabIndex = 1
Me.lblSMTPServerName.Text = "SMTP Server Name:"
'
'txtSMTPServerName
'
Me.txtSMTPServerName.Location = New System.Drawing.Point(31, 63)
Me.txtSMTPServerName.Name = "txtSMTPServerName"
Me.txtSMTPServerName.Size = New System.Drawing.Size(316, 20)
Me.txtSMTPServerName.TabIndex = 2
'
'txtFromAddress
'
Me.txtFromAddress.Location = New System.Drawing.Point(31, 107)
Me.txtFromAddress.Name = "txtFromAddress"
Me.txtFromAddress.Size = New System.Drawing.Size(316, 20)
Me.txtFromAddress.TabIndex = 4
'
'txtToAddress
'
Me.txtToAddress.Location = New System.Drawing.Point(31, 151)
Me.txtToAddress.Name = "txtToAddress"
Me.txtToAddress.Size = New System.Drawing.Size(316, 20)
Me.txtToAddress.TabIndex = 6
'
'txtSubject
'
Me.txtSubject.Location = New System.Drawing.Point(31, 195)
Me.txtSubject.Name = "txtSubject"
Me.txtSubject.Size = New System.Drawing.Size(316, 20)
Me.txtSubject.TabIndex = 8
'
'lblFromAdrs
'
Me.lblFromAdrs.AutoSize = True
Me.lblFromAdrs.Location = New System.Drawing.Point(28, 89)
Me.lblFromAdrs.Name = "lblFromAdrs"
Me.lblFromAdrs.Size = New System.Drawing.Size(74, 13)
Me.lblFromAdrs.TabIndex = 3
Me.lblFromAdrs.Text = "From Address:"
'
'lblToAddress
'
Me.lblToAddress.AutoSize = True
Me.lblToAddress.Location = New System.Drawing.Point(28, 133)
Me.lblToAddress.Name = "lblToAddress"
Me.lblToAddress.Size = New System.Drawing.Size(64, 13)
Me.lblToAddress.TabIndex = 5
Me.lblToAddress.Text = "To Address:"
'
'lblSubject
'
Me.lblSubject.AutoSize = True
Me.lblSubject.Location = New System.Drawing.Point(28, 177)
Me.lblSubject.Name = "lblSubject"
Me.lblSubject.Size = New System.Drawing.Size(46, 13)
Me.lblSubject.TabIndex = 7
Me.lblSubject.Text = "Subject:"
'
'btnSendTestEmail
'
Me.btnSendTestEmail.Location = New System.Drawing.Point(31, 230)
Me.btnSendTestEmail.Name = "btnSendTestEmail"
Me.btnSendTestEmail.Size = New System.Drawing.Size(107, 23)
Me.btnSendTestEmail.TabIndex = 9
Me.btnSendTestEmail.Text = "SendTestEmail"
Me.btnSendTestEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.btnSendTestEmail.UseVisualStyleBackColor = True
'
'tabRG900RFID
'
Me.tabRG900RFID.Controls.Add(Me.lblRG900SerialNumber)
Me.tabRG900RFID.Controls.Add(Me.cboRG900SerialNumber)
Me.tabRG900RFID.Controls.Add(Me.lblRG900Power)
Me.tabRG900RFID.Controls.Add(Me.txtRG900Power)
Me.tabRG900RFID.Controls.Add(Me.lblRG900PowerUoM)
Me.tabRG900RFID.Controls.Add(Me.btnTestConnection)
Me.tabRG900RFID.Controls.Add(Me.lblRG900Status)
Me.tabRG900RFID.Controls.Add(Me.lblRG900Info)
Me.tabRG900RFID.Location = New System.Drawing.Point(4, 5)
Me.tabRG900RFID.Name = "tabRG900RFID"
Me.tabRG900RFID.Padding = New System.Windows.Forms.Padding(3)
Me.tabRG900RFID.Size = New System.Drawing.Size(508, 359)
Me.tabRG900RFID.TabIndex = 4
Me.tabRG900RFID.Text = "RG900 RFID"
Me.tabRG900RFID.UseVisualStyleBackColor = True
'
'lblRG900SerialNumber
'
Me.lblRG900SerialNumber.AutoSize = True
Me.lblRG900SerialNumber.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblRG900SerialNumber.Location = New System.Drawing.Point(98, 21)
Me.lblRG900SerialNumber.Name = "lblRG900SerialNumber"
Me.lblRG900SerialNumber.Size = New System.Drawing.Size(92, 24)
Me.lblRG900SerialNumber.TabIndex = 0
Me.lblRG900SerialNumber.Text = "SerialNo:"
'
'cboRG900SerialNumber
'
Me.cboRG900SerialNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cboRG900SerialNumber.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cboRG900SerialNumber.FormattingEnabled = True
Me.cboRG900SerialNumber.Location = New System.Drawing.Point(196, 18)
Me.cboRG900SerialNumber.Name = "cboRG900SerialNumber"
Me.cboRG900SerialNumber.Size = New System.Drawing.Size(155, 32)
Me.cboRG900SerialNumber.TabIndex = 1
'
'lblRG900Power
'
Me.lblRG900Power.AutoSize = True
Me.lblRG900Power.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblRG900Power.Location = New System.Drawing.Point(136, 71)
Me.lblRG900Power.Name = "lblRG900Power"
Me.lblRG900Power.Size = New System.Drawing.Size(69, 24)
Me.lblRG900Power.TabIndex = 2
Me.lblRG900Power.Text = "Power:"
'
'txtRG900Power
'
Me.txtRG900Power.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtRG900Power.Location = New System.Drawing.Point(211, 68)
Me.txtRG900Power.Name = "txtRG900Power"
Me.txtRG900Power.Size = New System.Drawing.Size(57, 29)
Me.txtRG900Power.TabIndex = 3
'
'lblRG900PowerUoM
'
Me.lblRG900PowerUoM.AutoSize = True
Me.lblRG900PowerUoM.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblRG900PowerUoM.Location = New System.Drawing.Point(274, 71)
Me.lblRG900PowerUoM.Name = "lblRG900PowerUoM"
Me.lblRG900PowerUoM.Size = New System.Drawing.Size(49, 24)
Me.lblRG900PowerUoM.TabIndex = 7
Me.lblRG900PowerUoM.Text = "dBm"
'
'btnTestConnection
'
Me.btnTestConnection.Location = New System.Drawing.Point(110, 118)
Me.btnTestConnection.Name = "btnTestConnection"
Me.btnTestConnection.Size = New System.Drawing.Size(107, 23)
Me.btnTestConnection.TabIndex = 4
Me.btnTestConnection.Text = "Test Connection"
Me.btnTestConnection.UseVisualStyleBackColor = True
'
'lblRG900Status
'
Me.lblRG900Status.AutoSize = True
Me.lblRG900Status.Location = New System.Drawing.Point(107, 157)
Me.lblRG900Status.Name = "lblRG900Status"
Me.lblRG900Status.Size = New System.Drawing.Size(49, 13)
Me.lblRG900Status.TabIndex = 5
Me.lblRG900Status.Text = "(Status)"
'
'lblRG900Info
'
Me.lblRG900Info.Location = New System.Drawing.Point(107, 181)
Me.lblRG900Info.Name = "lblRG900Info"
Me.lblRG900Info.Size = New System.Drawing.Size(327, 108)
Me.lblRG900Info.TabIndex = 6
Me.lblRG900Info.Text = "(Info)"
'
'tabShifts
'
Me.tabShifts.Controls.Add(Me.lblShift1StartTime)
Me.tabShifts.Controls.Add(Me.dtpShift1StartTime)
Me.tabShifts.Controls.Add(Me.lblShift2StartTime)
Me.tabShifts.Controls.Add(Me.dtpShift2StartTime)
Me.tabShifts.Controls.Add(Me.lblShift3StartTime)
Me.tabShifts.Controls.Add(Me.dtpShift3StartTime)
Me.tabShifts.Location = New System.Drawing.Point(4, 5)
Me.tabShifts.Name = "tabShifts"
Me.tabShifts.Padding = New System.Windows.Forms.Padding(3)
Me.tabShifts.Size = New System.Drawing.Size(508, 359)
Me.tabShifts.TabIndex = 0
Me.tabShifts.Text = "Shifts"
Me.tabShifts.UseVisualStyleBackColor = True
'
'lblShift1StartTime
'
Me.lblShift1StartTime.AutoSize = True
Me.lblShift1StartTime.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblShift1StartTime.Location = New System.Drawing.Point(113, 134)
Me.lblShift1StartTime.Name = "lblShift1StartTime"
Me.lblShift1StartTime.Size = New System.Drawing.Size(106, 24)
Me.lblShift1StartTime.TabIndex = 0
Me.lblShift1StartTime.Text = "Shift 1 Start"
'
'dtpShift1StartTime
'
Me.dtpShift1StartTime.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.dtpShift1StartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
Me.dtpShift1StartTime.Location = New System.Drawing.Point(225, 130)
Me.dtpShift1StartTime.Name = "dtpShift1StartTime"
Me.dtpShift1StartTime.ShowUpDown = True
Me.dtpShift1StartTime.Size = New System.Drawing.Size(133, 29)
Me.dtpShift1StartTime.TabIndex = 1
Me.dtpShift1StartTime.Value = New Date(2000, 1, 1, 0, 0, 0, 0)
'
'lblShift2StartTime
'
Me.lblShift2StartTime.AutoSize = True
Me.lblShift2StartTime.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblShift2StartTime.Location = New System.Drawing.Point(113, 169)
Me.lblShift2StartTime.Name = "lblShift2StartTime"
Me.lblShift2StartTime.Size = New System.Drawing.Size(106, 24)
Me.lblShift2StartTime.TabIndex = 2
Me.lblShift2StartTime.Text = "Shift 2 Start"
'
'dtpShift2StartTime
'
Me.dtpShift2StartTime.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.dtpShift2StartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
Me.dtpShift2StartTime.Location = New System.Drawing.Point(225, 165)
Me.dtpShift2StartTime.Name = "dtpShift2StartTime"
Me.dtpShift2StartTime.ShowUpDown = True
Me.dtpShift2StartTime.Size = New System.Drawing.Size(133, 29)
Me.dtpShift2StartTime.TabIndex = 3
Me.dtpShift2StartTime.Value = New Date(2000, 1, 1, 0, 0, 0, 0)
'
'lblShift3StartTime
'
Me.lblShift3StartTime.AutoSize = True
Me.lblShift3StartTime.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblShift3StartTime.Location = New System.Drawing.Point(113, 204)
Me.lblShift3StartTime.Name = "lblShift3StartTime"
Me.lblShift3StartTime.Size = New System.Drawing.Size(106, 24)
Me.lblShift3StartTime.TabIndex = 4
Me.lblShift3StartTime.Text = "Shift 3 Start"
'
'dtpShift3StartTime
'
Me.dtpShift3StartTime.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.dtpShift3StartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
Me.dtpShift3StartTime.Location = New System.Drawing.Point(225, 200)
Me.dtpShift3StartTime.Name = "dtpShift3StartTime"
Me.dtpShift3StartTime.ShowUpDown = True
Me.dtpShift3StartTime.Size = New System.Drawing.Size(133, 29)
Me.dtpShift3StartTime.TabIndex = 5
Me.dtpShift3StartTime.Value = New Date(2000, 1, 1, 0, 0, 0, 0)
'
'tabTagData
'
Me.tabTagData.Controls.Add(Me.GroupBox3)
Me.tabTagData.Controls.Add(Me.txtMfrCode)
Me.tabTagData.Controls.Add(Me.txtStationId)
Me.tabTagData.Controls.Add(Me.txtPlantCode)
Me.tabTagData.Controls.Add(Me.lblStationId)
Me.tabTagData.Controls.Add(Me.lblPlantCode)
Me.tabTagData.Controls.Add(Me.lblMfrCode)
Me.tabTagData.Controls.Add(Me.cboFilterValue)
Me.tabTagData.Controls.Add(Me.lblFilterValue)
Me.tabTagData.Location = New System.Drawing.Point(4, 5)
Me.tabTagData.Name = "tabTagData"
Me.tabTagData.Padding = New System.Windows.Forms.Padding(3)
Me.tabTagData.Size = New System.Drawing.Size(508, 359)
Me.tabTagData.TabIndex = 3
Me.tabTagData.Text = "Tag Data"
Me.tabTagData.UseVisualStyleBackColor = True
'
'GroupBox3
'
Me.GroupBox3.Controls.Add(Me.rdoWarnAndDisable)
Me.GroupBox3.Controls.Add(Me.rdoWarnOnly)
Me.GroupBox3.Font = New System.Drawing.Font("DejaVu Sans Condensed", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.GroupBox3.Location = New System.Drawing.Point(73, 176)
Me.GroupBox3.Name = "GroupBox3"
Me.GroupBox3.Size = New System.Drawing.Size(362, 69)
Me.GroupBox3.TabIndex = 11
Me.GroupBox3.TabStop = False
Me.GroupBox3.Text = "Rewrite Strict Rule"
'
'rdoWarnAndDisable
'
Me.rdoWarnAndDisable.Appearance = System.Windows.Forms.Appearance.Button
Me.rdoWarnAndDisable.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.rdoWarnAndDisable.Image = CType(resources.GetObject("rdoWarnAndDisable.Image"), System.Drawing.Image)
Me.rdoWarnAndDisable.Location = New System.Drawing.Point(7, 19)
Me.rdoWarnAndDisable.Name = "rdoWarnAndDisable"
Me.rdoWarnAndDisable.Size = New System.Drawing.Size(160, 43)
Me.rdoWarnAndDisable.TabIndex = 100
Me.rdoWarnAndDisable.TabStop = True
Me.rdoWarnAndDisable.Text = "Warn & Disable"
Me.rdoWarnAndDisable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.rdoWarnAndDisable.UseVisualStyleBackColor = True
'
'rdoWarnOnly
'
Me.rdoWarnOnly.Appearance = System.Windows.Forms.Appearance.Button
Me.rdoWarnOnly.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.rdoWarnOnly.Image = CType(resources.GetObject("rdoWarnOnly.Image"), System.Drawing.Image)
Me.rdoWarnOnly.Location = New System.Drawing.Point(189, 19)
Me.rdoWarnOnly.Name = "rdoWarnOnly"
Me.rdoWarnOnly.Size = New System.Drawing.Size(160, 43)
Me.rdoWarnOnly.TabIndex = 99
Me.rdoWarnOnly.TabStop = True
Me.rdoWarnOnly.Text = "Warning Only"
Me.rdoWarnOnly.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.rdoWarnOnly.UseVisualStyleBackColor = True
'
'txtMfrCode
'
Me.txtMfrCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtMfrCode.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtMfrCode.Location = New System.Drawing.Point(214, 57)
Me.txtMfrCode.Name = "txtMfrCode"
Me.txtMfrCode.ReadOnly = True
Me.txtMfrCode.Size = New System.Drawing.Size(96, 29)
Me.txtMfrCode.TabIndex = 10
'
'txtStationId
'
Me.txtStationId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtStationId.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtStationId.Location = New System.Drawing.Point(214, 127)
Me.txtStationId.Name = "txtStationId"
Me.txtStationId.ReadOnly = True
Me.txtStationId.Size = New System.Drawing.Size(96, 29)
Me.txtStationId.TabIndex = 9
'
'txtPlantCode
'
Me.txtPlantCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPlantCode.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtPlantCode.Location = New System.Drawing.Point(214, 92)
Me.txtPlantCode.Name = "txtPlantCode"
Me.txtPlantCode.ReadOnly = True
Me.txtPlantCode.Size = New System.Drawing.Size(96, 29)
Me.txtPlantCode.TabIndex = 7
'
'lblStationId
'
Me.lblStationId.AutoSize = True
Me.lblStationId.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblStationId.Location = New System.Drawing.Point(117, 130)
Me.lblStationId.Name = "lblStationId"
Me.lblStationId.Size = New System.Drawing.Size(91, 24)
Me.lblStationId.TabIndex = 8
Me.lblStationId.Text = "LPU/ZPU"
'
'lblPlantCode
'
Me.lblPlantCode.AutoSize = True
Me.lblPlantCode.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblPlantCode.Location = New System.Drawing.Point(101, 95)
Me.lblPlantCode.Name = "lblPlantCode"
Me.lblPlantCode.Size = New System.Drawing.Size(107, 24)
Me.lblPlantCode.TabIndex = 6
Me.lblPlantCode.Text = "PlantCode"
'
'lblMfrCode
'
Me.lblMfrCode.AutoSize = True
Me.lblMfrCode.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblMfrCode.Location = New System.Drawing.Point(116, 60)
Me.lblMfrCode.Name = "lblMfrCode"
Me.lblMfrCode.Size = New System.Drawing.Size(92, 24)
Me.lblMfrCode.TabIndex = 4
Me.lblMfrCode.Text = "MfrCode"
'
'cboFilterValue
'
Me.cboFilterValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cboFilterValue.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cboFilterValue.FormattingEnabled = True
Me.cboFilterValue.Location = New System.Drawing.Point(214, 14)
Me.cboFilterValue.Name = "cboFilterValue"
Me.cboFilterValue.Size = New System.Drawing.Size(197, 32)
Me.cboFilterValue.TabIndex = 1
'
'lblFilterValue
'
Me.lblFilterValue.AutoSize = True
Me.lblFilterValue.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblFilterValue.Location = New System.Drawing.Point(98, 17)
Me.lblFilterValue.Name = "lblFilterValue"
Me.lblFilterValue.Size = New System.Drawing.Size(110, 24)
Me.lblFilterValue.TabIndex = 0
Me.lblFilterValue.Text = "Filter Value:"
'
'tabGeneral
'
Me.tabGeneral.Controls.Add(Me.GroupBox5)
Me.tabGeneral.Controls.Add(Me.cbRecodeReasonRequired)
Me.tabGeneral.Controls.Add(Me.grpBadgeScanner)
Me.tabGeneral.Controls.Add(Me.cbEnableVerboseLogging)
Me.tabGeneral.Controls.Add(Me.Label1)
Me.tabGeneral.Controls.Add(Me.btnDownActivityTimeout)
Me.tabGeneral.Controls.Add(Me.btnUpActivityTimeout)
Me.tabGeneral.Controls.Add(Me.dtpActivityTimeout)
Me.tabGeneral.Controls.Add(Me.lblHostIPAdrs)
Me.tabGeneral.Controls.Add(Me.txtHostIPAdrs)
Me.tabGeneral.Controls.Add(Me.txtStationName)
Me.tabGeneral.Controls.Add(Me.lblStationName)
Me.tabGeneral.Location = New System.Drawing.Point(4, 5)
Me.tabGeneral.Name = "tabGeneral"
Me.tabGeneral.Padding = New System.Windows.Forms.Padding(3)
Me.tabGeneral.Size = New System.Drawing.Size(508, 359)
Me.tabGeneral.TabIndex = 2
Me.tabGeneral.Text = "General"
Me.tabGeneral.UseVisualStyleBackColor = True
'
'GroupBox5
'
Me.GroupBox5.Controls.Add(Me.txtHelpLink)
Me.GroupBox5.Font = New System.Drawing.Font("DejaVu Sans Condensed", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.GroupBox5.Location = New System.Drawing.Point(6, 81)
Me.GroupBox5.Name = "GroupBox5"
Me.GroupBox5.Size = New System.Drawing.Size(496, 49)
Me.GroupBox5.TabIndex = 102
Me.GroupBox5.TabStop = False
Me.GroupBox5.Text = "Help Link"
'
'txtHelpLink
'
Me.txtHelpLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtHelpLink.Font = New System.Drawing.Font("DejaVu Sans Condensed", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtHelpLink.Location = New System.Drawing.Point(6, 19)
Me.txtHelpLink.Name = "txtHelpLink"
Me.txtHelpLink.Size = New System.Drawing.Size(484, 23)
Me.txtHelpLink.TabIndex = 0
Me.txtHelpLink.Text = "file://///helpserver.example/collaboration/CF5-ApplicationT/Ops/Recode%20Help%20File/Re" &
    "code_Training_copy_051513.mht"
'
'cbRecodeReasonRequired
'
Me.cbRecodeReasonRequired.Appearance = System.Windows.Forms.Appearance.Button
Me.cbRecodeReasonRequired.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbRecodeReasonRequired.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbRecodeReasonRequired.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cbRecodeReasonRequired.ImageIndex = 1
Me.cbRecodeReasonRequired.ImageList = Me.ImageList1
Me.cbRecodeReasonRequired.Location = New System.Drawing.Point(6, 304)
Me.cbRecodeReasonRequired.Name = "cbRecodeReasonRequired"
Me.cbRecodeReasonRequired.Size = New System.Drawing.Size(291, 49)
Me.cbRecodeReasonRequired.TabIndex = 101
Me.cbRecodeReasonRequired.Text = "Require Recode Reason"
Me.cbRecodeReasonRequired.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbRecodeReasonRequired.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cbRecodeReasonRequired.UseVisualStyleBackColor = True
'
'ImageList1
'
Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
Me.ImageList1.Images.SetKeyName(0, "cbOff.png")
Me.ImageList1.Images.SetKeyName(1, "cbOn.png")
'
'grpBadgeScanner
'
Me.grpBadgeScanner.Controls.Add(Me.rdoUSBBasedBadge)
Me.grpBadgeScanner.Controls.Add(Me.rdoCOMBasedBadge)
Me.grpBadgeScanner.Controls.Add(Me.cboBadgeReaderPort)
Me.grpBadgeScanner.Location = New System.Drawing.Point(53, 131)
Me.grpBadgeScanner.Name = "grpBadgeScanner"
Me.grpBadgeScanner.Size = New System.Drawing.Size(403, 66)
Me.grpBadgeScanner.TabIndex = 100
Me.grpBadgeScanner.TabStop = False
Me.grpBadgeScanner.Text = "Badge Scanner"
'
'rdoUSBBasedBadge
'
Me.rdoUSBBasedBadge.Appearance = System.Windows.Forms.Appearance.Button
Me.rdoUSBBasedBadge.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.rdoUSBBasedBadge.Image = CType(resources.GetObject("rdoUSBBasedBadge.Image"), System.Drawing.Image)
Me.rdoUSBBasedBadge.Location = New System.Drawing.Point(7, 15)
Me.rdoUSBBasedBadge.Name = "rdoUSBBasedBadge"
Me.rdoUSBBasedBadge.Size = New System.Drawing.Size(121, 43)
Me.rdoUSBBasedBadge.TabIndex = 98
Me.rdoUSBBasedBadge.TabStop = True
Me.rdoUSBBasedBadge.Text = "USB"
Me.rdoUSBBasedBadge.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.rdoUSBBasedBadge.UseVisualStyleBackColor = True
'
'rdoCOMBasedBadge
'
Me.rdoCOMBasedBadge.Appearance = System.Windows.Forms.Appearance.Button
Me.rdoCOMBasedBadge.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.rdoCOMBasedBadge.Image = CType(resources.GetObject("rdoCOMBasedBadge.Image"), System.Drawing.Image)
Me.rdoCOMBasedBadge.Location = New System.Drawing.Point(146, 15)
Me.rdoCOMBasedBadge.Name = "rdoCOMBasedBadge"
Me.rdoCOMBasedBadge.Size = New System.Drawing.Size(121, 43)
Me.rdoCOMBasedBadge.TabIndex = 97
Me.rdoCOMBasedBadge.TabStop = True
Me.rdoCOMBasedBadge.Text = "COM"
Me.rdoCOMBasedBadge.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.rdoCOMBasedBadge.UseVisualStyleBackColor = True
'
'cboBadgeReaderPort
'
Me.cboBadgeReaderPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cboBadgeReaderPort.Enabled = False
Me.cboBadgeReaderPort.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cboBadgeReaderPort.FormattingEnabled = True
Me.cboBadgeReaderPort.Location = New System.Drawing.Point(273, 20)
Me.cboBadgeReaderPort.Name = "cboBadgeReaderPort"
Me.cboBadgeReaderPort.Size = New System.Drawing.Size(121, 32)
Me.cboBadgeReaderPort.TabIndex = 96
'
'cbEnableVerboseLogging
'
Me.cbEnableVerboseLogging.Appearance = System.Windows.Forms.Appearance.Button
Me.cbEnableVerboseLogging.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbEnableVerboseLogging.Font = New System.Drawing.Font("DejaVu Sans Condensed", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbEnableVerboseLogging.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cbEnableVerboseLogging.ImageIndex = 1
Me.cbEnableVerboseLogging.ImageList = Me.ImageList1
Me.cbEnableVerboseLogging.Location = New System.Drawing.Point(303, 311)
Me.cbEnableVerboseLogging.Name = "cbEnableVerboseLogging"
Me.cbEnableVerboseLogging.Size = New System.Drawing.Size(202, 42)
Me.cbEnableVerboseLogging.TabIndex = 11
Me.cbEnableVerboseLogging.Text = "Enable verbose logging"
Me.cbEnableVerboseLogging.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbEnableVerboseLogging.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cbEnableVerboseLogging.UseVisualStyleBackColor = True
'
'Label1
'
Me.Label1.AutoSize = True
Me.Label1.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label1.Location = New System.Drawing.Point(128, 213)
Me.Label1.Name = "Label1"
Me.Label1.Size = New System.Drawing.Size(252, 24)
Me.Label1.TabIndex = 93
Me.Label1.Text = "Activity Timeout mm:ss"
'
'btnDownActivityTimeout
'
Me.btnDownActivityTimeout.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnDownActivityTimeout.Image = My.Resources.Resources.navigate_down
Me.btnDownActivityTimeout.Location = New System.Drawing.Point(132, 243)
Me.btnDownActivityTimeout.Name = "btnDownActivityTimeout"
Me.btnDownActivityTimeout.Size = New System.Drawing.Size(51, 47)
Me.btnDownActivityTimeout.TabIndex = 92
Me.btnDownActivityTimeout.TabStop = False
'
'btnUpActivityTimeout
'
Me.btnUpActivityTimeout.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnUpActivityTimeout.Image = My.Resources.Resources.navigate_up
Me.btnUpActivityTimeout.Location = New System.Drawing.Point(314, 243)
Me.btnUpActivityTimeout.Name = "btnUpActivityTimeout"
Me.btnUpActivityTimeout.Size = New System.Drawing.Size(51, 47)
Me.btnUpActivityTimeout.TabIndex = 91
Me.btnUpActivityTimeout.TabStop = False
'
'dtpActivityTimeout
'
Me.dtpActivityTimeout.CustomFormat = "mm:ss"
Me.dtpActivityTimeout.Font = New System.Drawing.Font("DejaVu Sans Condensed", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.dtpActivityTimeout.Format = System.Windows.Forms.DateTimePickerFormat.Custom
Me.dtpActivityTimeout.Location = New System.Drawing.Point(189, 249)
Me.dtpActivityTimeout.MaxDate = New Date(2000, 1, 1, 12, 0, 0, 0)
Me.dtpActivityTimeout.MinDate = New Date(2000, 1, 1, 0, 0, 30, 0)
Me.dtpActivityTimeout.Name = "dtpActivityTimeout"
Me.dtpActivityTimeout.ShowUpDown = True
Me.dtpActivityTimeout.Size = New System.Drawing.Size(119, 35)
Me.dtpActivityTimeout.TabIndex = 6
Me.dtpActivityTimeout.Value = New Date(2000, 1, 1, 0, 0, 30, 0)
'
'lblHostIPAdrs
'
Me.lblHostIPAdrs.AutoSize = True
Me.lblHostIPAdrs.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblHostIPAdrs.Location = New System.Drawing.Point(33, 14)
Me.lblHostIPAdrs.Name = "lblHostIPAdrs"
Me.lblHostIPAdrs.Size = New System.Drawing.Size(149, 24)
Me.lblHostIPAdrs.TabIndex = 0
Me.lblHostIPAdrs.Text = "Host IP address"
'
'txtHostIPAdrs
'
Me.txtHostIPAdrs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtHostIPAdrs.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtHostIPAdrs.Location = New System.Drawing.Point(188, 11)
Me.txtHostIPAdrs.Name = "txtHostIPAdrs"
Me.txtHostIPAdrs.Size = New System.Drawing.Size(224, 29)
Me.txtHostIPAdrs.TabIndex = 1
'
'txtStationName
'
Me.txtStationName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtStationName.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtStationName.Location = New System.Drawing.Point(188, 46)
Me.txtStationName.Name = "txtStationName"
Me.txtStationName.Size = New System.Drawing.Size(287, 29)
Me.txtStationName.TabIndex = 3
'
'lblStationName
'
Me.lblStationName.AutoSize = True
Me.lblStationName.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblStationName.Location = New System.Drawing.Point(55, 49)
Me.lblStationName.Name = "lblStationName"
Me.lblStationName.Size = New System.Drawing.Size(127, 24)
Me.lblStationName.TabIndex = 2
Me.lblStationName.Text = "Station Name"
'
'tbcOptions
'
Me.tbcOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.tbcOptions.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
Me.tbcOptions.Controls.Add(Me.tabGeneral)
Me.tbcOptions.Controls.Add(Me.tabTagData)
Me.tbcOptions.Controls.Add(Me.tabShifts)
Me.tbcOptions.Controls.Add(Me.tabRG900RFID)
Me.tbcOptions.Controls.Add(Me.tabEmailNotification)
Me.tbcOptions.Controls.Add(Me.tabDatabase)
Me.tbcOptions.Controls.Add(Me.tabSecurity)
Me.tbcOptions.Controls.Add(Me.tabCathedral)
Me.tbcOptions.ItemSize = New System.Drawing.Size(0, 1)
Me.tbcOptions.Location = New System.Drawing.Point(185, 42)
Me.tbcOptions.Name = "tbcOptions"
Me.tbcOptions.SelectedIndex = 0
Me.tbcOptions.Size = New System.Drawing.Size(515, 415)
Me.tbcOptions.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
Me.tbcOptions.TabIndex = 6
Me.tbcOptions.TabStop = False
'
'tabDatabase
'
Me.tabDatabase.Controls.Add(Me.GroupBox4)
Me.tabDatabase.Location = New System.Drawing.Point(4, 5)
Me.tabDatabase.Name = "tabDatabase"
Me.tabDatabase.Size = New System.Drawing.Size(508, 359)
Me.tabDatabase.TabIndex = 7
Me.tabDatabase.Text = "Database"
Me.tabDatabase.UseVisualStyleBackColor = True
'
'GroupBox4
'
Me.GroupBox4.Controls.Add(Me.pnlSnapshotSQLLogin)
Me.GroupBox4.Controls.Add(Me.btnSnapshotTestSqlConnectionString)
Me.GroupBox4.Controls.Add(Me.cbSnapshotUseSQLLogin)
Me.GroupBox4.Controls.Add(Me.txtSnapshotInitialCatalog)
Me.GroupBox4.Controls.Add(Me.Label10)
Me.GroupBox4.Controls.Add(Me.txtSnapShotSQLDataSource)
Me.GroupBox4.Controls.Add(Me.Label2)
Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
Me.GroupBox4.Name = "GroupBox4"
Me.GroupBox4.Size = New System.Drawing.Size(502, 113)
Me.GroupBox4.TabIndex = 10
Me.GroupBox4.TabStop = False
Me.GroupBox4.Text = "Snapshot Database"
'
'pnlSnapshotSQLLogin
'
Me.pnlSnapshotSQLLogin.Controls.Add(Me.txtSnapshotSQLUser)
Me.pnlSnapshotSQLLogin.Controls.Add(Me.Label11)
Me.pnlSnapshotSQLLogin.Controls.Add(Me.Label12)
Me.pnlSnapshotSQLLogin.Controls.Add(Me.txtSnapshotSQLPassword)
Me.pnlSnapshotSQLLogin.Location = New System.Drawing.Point(269, 42)
Me.pnlSnapshotSQLLogin.Name = "pnlSnapshotSQLLogin"
Me.pnlSnapshotSQLLogin.Size = New System.Drawing.Size(228, 60)
Me.pnlSnapshotSQLLogin.TabIndex = 10
'
'txtSnapshotSQLUser
'
Me.txtSnapshotSQLUser.Location = New System.Drawing.Point(65, 3)
Me.txtSnapshotSQLUser.Name = "txtSnapshotSQLUser"
Me.txtSnapshotSQLUser.Size = New System.Drawing.Size(157, 20)
Me.txtSnapshotSQLUser.TabIndex = 5
'
'Label11
'
Me.Label11.AutoSize = True
Me.Label11.Location = New System.Drawing.Point(15, 6)
Me.Label11.Name = "Label11"
Me.Label11.Size = New System.Drawing.Size(44, 13)
Me.Label11.TabIndex = 4
Me.Label11.Text = "User ID"
'
'Label12
'
Me.Label12.AutoSize = True
Me.Label12.Location = New System.Drawing.Point(3, 36)
Me.Label12.Name = "Label12"
Me.Label12.Size = New System.Drawing.Size(56, 13)
Me.Label12.TabIndex = 6
Me.Label12.Text = "Password"
'
'txtSnapshotSQLPassword
'
Me.txtSnapshotSQLPassword.Location = New System.Drawing.Point(65, 33)
Me.txtSnapshotSQLPassword.Name = "txtSnapshotSQLPassword"
Me.txtSnapshotSQLPassword.Size = New System.Drawing.Size(157, 20)
Me.txtSnapshotSQLPassword.TabIndex = 7
Me.txtSnapshotSQLPassword.UseSystemPasswordChar = True
'
'btnSnapshotTestSqlConnectionString
'
Me.btnSnapshotTestSqlConnectionString.Location = New System.Drawing.Point(6, 82)
Me.btnSnapshotTestSqlConnectionString.Name = "btnSnapshotTestSqlConnectionString"
Me.btnSnapshotTestSqlConnectionString.Size = New System.Drawing.Size(148, 23)
Me.btnSnapshotTestSqlConnectionString.TabIndex = 9
Me.btnSnapshotTestSqlConnectionString.Text = "Test Connection String"
Me.btnSnapshotTestSqlConnectionString.UseVisualStyleBackColor = True
'
'cbSnapshotUseSQLLogin
'
Me.cbSnapshotUseSQLLogin.AutoSize = True
Me.cbSnapshotUseSQLLogin.Location = New System.Drawing.Point(269, 19)
Me.cbSnapshotUseSQLLogin.Name = "cbSnapshotUseSQLLogin"
Me.cbSnapshotUseSQLLogin.Size = New System.Drawing.Size(98, 17)
Me.cbSnapshotUseSQLLogin.TabIndex = 8
Me.cbSnapshotUseSQLLogin.Text = "Use SQL Login"
Me.cbSnapshotUseSQLLogin.UseVisualStyleBackColor = True
'
'txtSnapshotInitialCatalog
'
Me.txtSnapshotInitialCatalog.Location = New System.Drawing.Point(85, 49)
Me.txtSnapshotInitialCatalog.Name = "txtSnapshotInitialCatalog"
Me.txtSnapshotInitialCatalog.Size = New System.Drawing.Size(178, 20)
Me.txtSnapshotInitialCatalog.TabIndex = 3
'
'Label10
'
Me.Label10.AutoSize = True
Me.Label10.Location = New System.Drawing.Point(6, 52)
Me.Label10.Name = "Label10"
Me.Label10.Size = New System.Drawing.Size(73, 13)
Me.Label10.TabIndex = 2
Me.Label10.Text = "DB Name/File"
'
'txtSnapShotSQLDataSource
'
Me.txtSnapShotSQLDataSource.Location = New System.Drawing.Point(85, 23)
Me.txtSnapShotSQLDataSource.Name = "txtSnapShotSQLDataSource"
Me.txtSnapShotSQLDataSource.Size = New System.Drawing.Size(178, 20)
Me.txtSnapShotSQLDataSource.TabIndex = 1
'
'Label2
'
Me.Label2.AutoSize = True
Me.Label2.Location = New System.Drawing.Point(9, 26)
Me.Label2.Name = "Label2"
Me.Label2.Size = New System.Drawing.Size(70, 13)
Me.Label2.TabIndex = 0
Me.Label2.Text = "SQL Server - "
'
'tabSecurity
'
Me.tabSecurity.AutoScroll = True
Me.tabSecurity.Controls.Add(Me.groupBox6)
Me.tabSecurity.Controls.Add(Me.GroupBox1)
Me.tabSecurity.Controls.Add(Me.GroupBox2)
Me.tabSecurity.Location = New System.Drawing.Point(4, 5)
Me.tabSecurity.Name = "tabSecurity"
Me.tabSecurity.Padding = New System.Windows.Forms.Padding(3)
Me.tabSecurity.Size = New System.Drawing.Size(507, 406)
Me.tabSecurity.TabIndex = 8
Me.tabSecurity.Text = "Security"
Me.tabSecurity.UseVisualStyleBackColor = True
'
'GroupBox1
'
Me.GroupBox1.Controls.Add(Me.lblCurrentPassword)
Me.GroupBox1.Controls.Add(Me.btnSetNewPassword)
Me.GroupBox1.Controls.Add(Me.txtNewPassword2)
Me.GroupBox1.Controls.Add(Me.lblNewPassword2)
Me.GroupBox1.Controls.Add(Me.txtNewPassword1)
Me.GroupBox1.Controls.Add(Me.lblNewPassword1)
Me.GroupBox1.Controls.Add(Me.txtCurrentPassword)
Me.GroupBox1.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
Me.GroupBox1.Name = "GroupBox1"
Me.GroupBox1.Size = New System.Drawing.Size(461, 173)
Me.GroupBox1.TabIndex = 14
Me.GroupBox1.TabStop = False
Me.GroupBox1.Text = "App Admin Password"
'
'lblCurrentPassword
'
Me.lblCurrentPassword.AutoSize = True
Me.lblCurrentPassword.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblCurrentPassword.Location = New System.Drawing.Point(83, 28)
Me.lblCurrentPassword.Name = "lblCurrentPassword"
Me.lblCurrentPassword.Size = New System.Drawing.Size(139, 20)
Me.lblCurrentPassword.TabIndex = 0
Me.lblCurrentPassword.Text = "Current Password"
'
'btnSetNewPassword
'
Me.btnSetNewPassword.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnSetNewPassword.Location = New System.Drawing.Point(228, 129)
Me.btnSetNewPassword.Name = "btnSetNewPassword"
Me.btnSetNewPassword.Size = New System.Drawing.Size(196, 37)
Me.btnSetNewPassword.TabIndex = 6
Me.btnSetNewPassword.Text = "Set New Password"
Me.btnSetNewPassword.UseVisualStyleBackColor = True
'
'txtNewPassword2
'
Me.txtNewPassword2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtNewPassword2.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtNewPassword2.Location = New System.Drawing.Point(228, 93)
Me.txtNewPassword2.Name = "txtNewPassword2"
Me.txtNewPassword2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtNewPassword2.Size = New System.Drawing.Size(218, 29)
Me.txtNewPassword2.TabIndex = 5
'
'lblNewPassword2
'
Me.lblNewPassword2.AutoSize = True
Me.lblNewPassword2.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblNewPassword2.Location = New System.Drawing.Point(38, 98)
Me.lblNewPassword2.Name = "lblNewPassword2"
Me.lblNewPassword2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblNewPassword2.Size = New System.Drawing.Size(184, 20)
Me.lblNewPassword2.TabIndex = 4
Me.lblNewPassword2.Text = "Re-type New Password"
'
'txtNewPassword1
'
Me.txtNewPassword1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtNewPassword1.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtNewPassword1.Location = New System.Drawing.Point(228, 57)
Me.txtNewPassword1.Name = "txtNewPassword1"
Me.txtNewPassword1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtNewPassword1.Size = New System.Drawing.Size(218, 29)
Me.txtNewPassword1.TabIndex = 3
'
'lblNewPassword1
'
Me.lblNewPassword1.AutoSize = True
Me.lblNewPassword1.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblNewPassword1.Location = New System.Drawing.Point(105, 62)
Me.lblNewPassword1.Name = "lblNewPassword1"
Me.lblNewPassword1.Size = New System.Drawing.Size(117, 20)
Me.lblNewPassword1.TabIndex = 2
Me.lblNewPassword1.Text = "New Password"
'
'txtCurrentPassword
'
Me.txtCurrentPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtCurrentPassword.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtCurrentPassword.Location = New System.Drawing.Point(228, 23)
Me.txtCurrentPassword.Name = "txtCurrentPassword"
Me.txtCurrentPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtCurrentPassword.Size = New System.Drawing.Size(218, 29)
Me.txtCurrentPassword.TabIndex = 1
'
'GroupBox2
'
Me.GroupBox2.Controls.Add(Me.txtPassword2Current)
Me.GroupBox2.Controls.Add(Me.txtPassword2New1)
Me.GroupBox2.Controls.Add(Me.Label4)
Me.GroupBox2.Controls.Add(Me.txtPassword2New2)
Me.GroupBox2.Controls.Add(Me.Label5)
Me.GroupBox2.Controls.Add(Me.btnSetNewPassword2)
Me.GroupBox2.Controls.Add(Me.Label6)
Me.GroupBox2.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.GroupBox2.Location = New System.Drawing.Point(3, 182)
Me.GroupBox2.Name = "GroupBox2"
Me.GroupBox2.Size = New System.Drawing.Size(461, 178)
Me.GroupBox2.TabIndex = 15
Me.GroupBox2.TabStop = False
Me.GroupBox2.Text = "New Password"
'
'groupBox6
'
Me.groupBox6.Controls.Add(Me.txtPassword3Current)
Me.groupBox6.Controls.Add(Me.txtPassword3New1)
Me.groupBox6.Controls.Add(Me.label37)
Me.groupBox6.Controls.Add(Me.txtPassword3New2)
Me.groupBox6.Controls.Add(Me.label40)
Me.groupBox6.Controls.Add(Me.btnSetNewPassword3)
Me.groupBox6.Controls.Add(Me.label41)
Me.groupBox6.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!)
Me.groupBox6.Location = New System.Drawing.Point(3, 375)
Me.groupBox6.Name = "groupBox6"
Me.groupBox6.Size = New System.Drawing.Size(461, 178)
Me.groupBox6.TabIndex = 17
Me.groupBox6.TabStop = False
Me.groupBox6.Text = "Rewrite Strict Password"
'
'txtPassword3Current
'
Me.txtPassword3Current.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPassword3Current.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!)
Me.txtPassword3Current.Location = New System.Drawing.Point(225, 28)
Me.txtPassword3Current.Name = "txtPassword3Current"
Me.txtPassword3Current.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtPassword3Current.Size = New System.Drawing.Size(218, 29)
Me.txtPassword3Current.TabIndex = 8
'
'txtPassword3New1
'
Me.txtPassword3New1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPassword3New1.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!)
Me.txtPassword3New1.Location = New System.Drawing.Point(225, 62)
Me.txtPassword3New1.Name = "txtPassword3New1"
Me.txtPassword3New1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtPassword3New1.Size = New System.Drawing.Size(218, 29)
Me.txtPassword3New1.TabIndex = 10
'
'label37
'
Me.label37.AutoSize = True
Me.label37.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!)
Me.label37.Location = New System.Drawing.Point(80, 33)
Me.label37.Name = "label37"
Me.label37.Size = New System.Drawing.Size(139, 20)
Me.label37.TabIndex = 7
Me.label37.Text = "Current Password"
'
'txtPassword3New2
'
Me.txtPassword3New2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPassword3New2.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!)
Me.txtPassword3New2.Location = New System.Drawing.Point(225, 98)
Me.txtPassword3New2.Name = "txtPassword3New2"
Me.txtPassword3New2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtPassword3New2.Size = New System.Drawing.Size(218, 29)
Me.txtPassword3New2.TabIndex = 12
'
'label40
'
Me.label40.AutoSize = True
Me.label40.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!)
Me.label40.Location = New System.Drawing.Point(35, 103)
Me.label40.Name = "label40"
Me.label40.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.label40.Size = New System.Drawing.Size(184, 20)
Me.label40.TabIndex = 11
Me.label40.Text = "Re-type New Password"
'
'btnSetNewPassword3
'
Me.btnSetNewPassword3.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!)
Me.btnSetNewPassword3.Location = New System.Drawing.Point(225, 134)
Me.btnSetNewPassword3.Name = "btnSetNewPassword3"
Me.btnSetNewPassword3.Size = New System.Drawing.Size(196, 37)
Me.btnSetNewPassword3.TabIndex = 13
Me.btnSetNewPassword3.Text = "Set New Password"
Me.btnSetNewPassword3.UseVisualStyleBackColor = True
'
'label41
'
Me.label41.AutoSize = True
Me.label41.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!)
Me.label41.Location = New System.Drawing.Point(102, 67)
Me.label41.Name = "label41"
Me.label41.Size = New System.Drawing.Size(117, 20)
Me.label41.TabIndex = 9
Me.label41.Text = "New Password"
'
'txtPassword2Current
'
Me.txtPassword2Current.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPassword2Current.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtPassword2Current.Location = New System.Drawing.Point(225, 28)
Me.txtPassword2Current.Name = "txtPassword2Current"
Me.txtPassword2Current.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtPassword2Current.Size = New System.Drawing.Size(218, 29)
Me.txtPassword2Current.TabIndex = 8
'
'txtPassword2New1
'
Me.txtPassword2New1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPassword2New1.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtPassword2New1.Location = New System.Drawing.Point(225, 62)
Me.txtPassword2New1.Name = "txtPassword2New1"
Me.txtPassword2New1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtPassword2New1.Size = New System.Drawing.Size(218, 29)
Me.txtPassword2New1.TabIndex = 10
'
'Label4
'
Me.Label4.AutoSize = True
Me.Label4.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label4.Location = New System.Drawing.Point(80, 33)
Me.Label4.Name = "Label4"
Me.Label4.Size = New System.Drawing.Size(139, 20)
Me.Label4.TabIndex = 7
Me.Label4.Text = "Current Password"
'
'txtPassword2New2
'
Me.txtPassword2New2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.txtPassword2New2.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtPassword2New2.Location = New System.Drawing.Point(225, 98)
Me.txtPassword2New2.Name = "txtPassword2New2"
Me.txtPassword2New2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
Me.txtPassword2New2.Size = New System.Drawing.Size(218, 29)
Me.txtPassword2New2.TabIndex = 12
'
'Label5
'
Me.Label5.AutoSize = True
Me.Label5.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label5.Location = New System.Drawing.Point(35, 103)
Me.Label5.Name = "Label5"
Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label5.Size = New System.Drawing.Size(184, 20)
Me.Label5.TabIndex = 11
Me.Label5.Text = "Re-type New Password"
'
'btnSetNewPassword2
'
Me.btnSetNewPassword2.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnSetNewPassword2.Location = New System.Drawing.Point(225, 134)
Me.btnSetNewPassword2.Name = "btnSetNewPassword2"
Me.btnSetNewPassword2.Size = New System.Drawing.Size(196, 37)
Me.btnSetNewPassword2.TabIndex = 13
Me.btnSetNewPassword2.Text = "Set New Password"
Me.btnSetNewPassword2.UseVisualStyleBackColor = True
'
'Label6
'
Me.Label6.AutoSize = True
Me.Label6.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label6.Location = New System.Drawing.Point(102, 67)
Me.Label6.Name = "Label6"
Me.Label6.Size = New System.Drawing.Size(117, 20)
Me.Label6.TabIndex = 9
Me.Label6.Text = "New Password"
'
'tabCathedral
'
Me.tabCathedral.Controls.Add(Me.txtCathedralWarningMessage)
Me.tabCathedral.Controls.Add(Me.Label3)
Me.tabCathedral.Controls.Add(Me.TableLayoutPanel1)
Me.tabCathedral.Location = New System.Drawing.Point(4, 5)
Me.tabCathedral.Name = "tabCathedral"
Me.tabCathedral.Padding = New System.Windows.Forms.Padding(3)
Me.tabCathedral.Size = New System.Drawing.Size(508, 359)
Me.tabCathedral.TabIndex = 9
Me.tabCathedral.Text = "tabCathedral"
Me.tabCathedral.UseVisualStyleBackColor = True
'
'txtCathedralWarningMessage
'
Me.txtCathedralWarningMessage.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtCathedralWarningMessage.Location = New System.Drawing.Point(11, 250)
Me.txtCathedralWarningMessage.Multiline = True
Me.txtCathedralWarningMessage.Name = "txtCathedralWarningMessage"
Me.txtCathedralWarningMessage.Size = New System.Drawing.Size(483, 89)
Me.txtCathedralWarningMessage.TabIndex = 2
Me.txtCathedralWarningMessage.Text = "Warning"
'
'Label3
'
Me.Label3.AutoSize = True
Me.Label3.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label3.Location = New System.Drawing.Point(6, 222)
Me.Label3.Name = "Label3"
Me.Label3.Size = New System.Drawing.Size(167, 25)
Me.Label3.TabIndex = 1
Me.Label3.Text = "Warning Message:"
'
'TableLayoutPanel1
'
Me.TableLayoutPanel1.ColumnCount = 3
Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.74194!))
Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.69355!))
Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.56452!))
Me.TableLayoutPanel1.Controls.Add(Me.txtProductGroupCriteria, 2, 3)
Me.TableLayoutPanel1.Controls.Add(Me.txtSubType2Criteria, 2, 2)
Me.TableLayoutPanel1.Controls.Add(Me.txtSubType1Criteria, 2, 1)
Me.TableLayoutPanel1.Controls.Add(Me.cbProductGroupLogic, 1, 3)
Me.TableLayoutPanel1.Controls.Add(Me.cbSubType2Logic, 1, 2)
Me.TableLayoutPanel1.Controls.Add(Me.cbSubType1Logic, 1, 1)
Me.TableLayoutPanel1.Controls.Add(Me.cbProductGroupEnable, 0, 3)
Me.TableLayoutPanel1.Controls.Add(Me.cbSubType2Enable, 0, 2)
Me.TableLayoutPanel1.Controls.Add(Me.cbSubType1Enable, 0, 1)
Me.TableLayoutPanel1.Controls.Add(Me.cbInsertCharacteristicEnable, 0, 0)
Me.TableLayoutPanel1.Controls.Add(Me.txtInsertCharacteristicCriteria, 2, 0)
Me.TableLayoutPanel1.Controls.Add(Me.cbInsertCharacteristicLogic, 1, 0)
Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 31)
Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
Me.TableLayoutPanel1.RowCount = 4
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
Me.TableLayoutPanel1.Size = New System.Drawing.Size(496, 180)
Me.TableLayoutPanel1.TabIndex = 0
'
'txtProductGroupCriteria
'
Me.txtProductGroupCriteria.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtProductGroupCriteria.Enabled = False
Me.txtProductGroupCriteria.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtProductGroupCriteria.Location = New System.Drawing.Point(277, 143)
Me.txtProductGroupCriteria.Margin = New System.Windows.Forms.Padding(8)
Me.txtProductGroupCriteria.Name = "txtProductGroupCriteria"
Me.txtProductGroupCriteria.Size = New System.Drawing.Size(211, 29)
Me.txtProductGroupCriteria.TabIndex = 11
Me.txtProductGroupCriteria.Tag = ""
Me.txtProductGroupCriteria.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
'
'txtSubType2Criteria
'
Me.txtSubType2Criteria.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtSubType2Criteria.Enabled = False
Me.txtSubType2Criteria.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtSubType2Criteria.Location = New System.Drawing.Point(277, 98)
Me.txtSubType2Criteria.Margin = New System.Windows.Forms.Padding(8)
Me.txtSubType2Criteria.Name = "txtSubType2Criteria"
Me.txtSubType2Criteria.Size = New System.Drawing.Size(211, 29)
Me.txtSubType2Criteria.TabIndex = 10
Me.txtSubType2Criteria.Tag = ""
Me.txtSubType2Criteria.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
'
'txtSubType1Criteria
'
Me.txtSubType1Criteria.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtSubType1Criteria.Enabled = False
Me.txtSubType1Criteria.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtSubType1Criteria.Location = New System.Drawing.Point(277, 53)
Me.txtSubType1Criteria.Margin = New System.Windows.Forms.Padding(8)
Me.txtSubType1Criteria.Name = "txtSubType1Criteria"
Me.txtSubType1Criteria.Size = New System.Drawing.Size(211, 29)
Me.txtSubType1Criteria.TabIndex = 9
Me.txtSubType1Criteria.Tag = ""
Me.txtSubType1Criteria.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
'
'cbProductGroupLogic
'
Me.cbProductGroupLogic.Appearance = System.Windows.Forms.Appearance.Button
Me.cbProductGroupLogic.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbProductGroupLogic.Enabled = False
Me.cbProductGroupLogic.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbProductGroupLogic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbProductGroupLogic.Font = New System.Drawing.Font("DejaVu Sans Condensed", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbProductGroupLogic.Location = New System.Drawing.Point(214, 138)
Me.cbProductGroupLogic.Name = "cbProductGroupLogic"
Me.cbProductGroupLogic.Size = New System.Drawing.Size(52, 39)
Me.cbProductGroupLogic.TabIndex = 8
Me.cbProductGroupLogic.Tag = ""
Me.cbProductGroupLogic.Text = "+"
Me.cbProductGroupLogic.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
Me.cbProductGroupLogic.UseVisualStyleBackColor = True
'
'cbSubType2Logic
'
Me.cbSubType2Logic.Appearance = System.Windows.Forms.Appearance.Button
Me.cbSubType2Logic.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbSubType2Logic.Enabled = False
Me.cbSubType2Logic.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbSubType2Logic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbSubType2Logic.Font = New System.Drawing.Font("DejaVu Sans Condensed", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbSubType2Logic.Location = New System.Drawing.Point(214, 93)
Me.cbSubType2Logic.Name = "cbSubType2Logic"
Me.cbSubType2Logic.Size = New System.Drawing.Size(52, 39)
Me.cbSubType2Logic.TabIndex = 7
Me.cbSubType2Logic.Tag = ""
Me.cbSubType2Logic.Text = "+"
Me.cbSubType2Logic.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
Me.cbSubType2Logic.UseVisualStyleBackColor = True
'
'cbSubType1Logic
'
Me.cbSubType1Logic.Appearance = System.Windows.Forms.Appearance.Button
Me.cbSubType1Logic.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbSubType1Logic.Enabled = False
Me.cbSubType1Logic.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbSubType1Logic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbSubType1Logic.Font = New System.Drawing.Font("DejaVu Sans Condensed", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbSubType1Logic.Location = New System.Drawing.Point(214, 48)
Me.cbSubType1Logic.Name = "cbSubType1Logic"
Me.cbSubType1Logic.Size = New System.Drawing.Size(52, 39)
Me.cbSubType1Logic.TabIndex = 6
Me.cbSubType1Logic.Tag = ""
Me.cbSubType1Logic.Text = "+"
Me.cbSubType1Logic.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
Me.cbSubType1Logic.UseVisualStyleBackColor = True
'
'cbProductGroupEnable
'
Me.cbProductGroupEnable.Appearance = System.Windows.Forms.Appearance.Button
Me.cbProductGroupEnable.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbProductGroupEnable.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbProductGroupEnable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbProductGroupEnable.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbProductGroupEnable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cbProductGroupEnable.ImageIndex = 1
Me.cbProductGroupEnable.ImageList = Me.ImageList1
Me.cbProductGroupEnable.Location = New System.Drawing.Point(3, 138)
Me.cbProductGroupEnable.Name = "cbProductGroupEnable"
Me.cbProductGroupEnable.Size = New System.Drawing.Size(205, 39)
Me.cbProductGroupEnable.TabIndex = 5
Me.cbProductGroupEnable.Tag = "Product Group"
Me.cbProductGroupEnable.Text = "Product Group:"
Me.cbProductGroupEnable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbProductGroupEnable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cbProductGroupEnable.UseVisualStyleBackColor = True
'
'cbSubType2Enable
'
Me.cbSubType2Enable.Appearance = System.Windows.Forms.Appearance.Button
Me.cbSubType2Enable.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbSubType2Enable.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbSubType2Enable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbSubType2Enable.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbSubType2Enable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cbSubType2Enable.ImageIndex = 1
Me.cbSubType2Enable.ImageList = Me.ImageList1
Me.cbSubType2Enable.Location = New System.Drawing.Point(3, 93)
Me.cbSubType2Enable.Name = "cbSubType2Enable"
Me.cbSubType2Enable.Size = New System.Drawing.Size(205, 39)
Me.cbSubType2Enable.TabIndex = 4
Me.cbSubType2Enable.Tag = "SubType2"
Me.cbSubType2Enable.Text = "SubType2:"
Me.cbSubType2Enable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbSubType2Enable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cbSubType2Enable.UseVisualStyleBackColor = True
'
'cbSubType1Enable
'
Me.cbSubType1Enable.Appearance = System.Windows.Forms.Appearance.Button
Me.cbSubType1Enable.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbSubType1Enable.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbSubType1Enable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbSubType1Enable.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbSubType1Enable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cbSubType1Enable.ImageIndex = 1
Me.cbSubType1Enable.ImageList = Me.ImageList1
Me.cbSubType1Enable.Location = New System.Drawing.Point(3, 48)
Me.cbSubType1Enable.Name = "cbSubType1Enable"
Me.cbSubType1Enable.Size = New System.Drawing.Size(205, 39)
Me.cbSubType1Enable.TabIndex = 3
Me.cbSubType1Enable.Tag = "SubType1"
Me.cbSubType1Enable.Text = "SubType1:"
Me.cbSubType1Enable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbSubType1Enable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cbSubType1Enable.UseVisualStyleBackColor = True
'
'cbInsertCharacteristicEnable
'
Me.cbInsertCharacteristicEnable.Appearance = System.Windows.Forms.Appearance.Button
Me.cbInsertCharacteristicEnable.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbInsertCharacteristicEnable.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbInsertCharacteristicEnable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbInsertCharacteristicEnable.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbInsertCharacteristicEnable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cbInsertCharacteristicEnable.ImageIndex = 1
Me.cbInsertCharacteristicEnable.ImageList = Me.ImageList1
Me.cbInsertCharacteristicEnable.Location = New System.Drawing.Point(3, 3)
Me.cbInsertCharacteristicEnable.Name = "cbInsertCharacteristicEnable"
Me.cbInsertCharacteristicEnable.Size = New System.Drawing.Size(205, 39)
Me.cbInsertCharacteristicEnable.TabIndex = 2
Me.cbInsertCharacteristicEnable.Tag = "Characteristic Value at 606"
Me.cbInsertCharacteristicEnable.Text = "606 Insert:"
Me.cbInsertCharacteristicEnable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbInsertCharacteristicEnable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cbInsertCharacteristicEnable.UseVisualStyleBackColor = True
'
'txtInsertCharacteristicCriteria
'
Me.txtInsertCharacteristicCriteria.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtInsertCharacteristicCriteria.Enabled = False
Me.txtInsertCharacteristicCriteria.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtInsertCharacteristicCriteria.Location = New System.Drawing.Point(277, 8)
Me.txtInsertCharacteristicCriteria.Margin = New System.Windows.Forms.Padding(8)
Me.txtInsertCharacteristicCriteria.Name = "txtInsertCharacteristicCriteria"
Me.txtInsertCharacteristicCriteria.Size = New System.Drawing.Size(211, 29)
Me.txtInsertCharacteristicCriteria.TabIndex = 0
Me.txtInsertCharacteristicCriteria.Tag = "Characteristic Value at 606"
Me.txtInsertCharacteristicCriteria.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
'
'cbInsertCharacteristicLogic
'
Me.cbInsertCharacteristicLogic.Appearance = System.Windows.Forms.Appearance.Button
Me.cbInsertCharacteristicLogic.Dock = System.Windows.Forms.DockStyle.Fill
Me.cbInsertCharacteristicLogic.Enabled = False
Me.cbInsertCharacteristicLogic.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
Me.cbInsertCharacteristicLogic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cbInsertCharacteristicLogic.Font = New System.Drawing.Font("DejaVu Sans Condensed", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cbInsertCharacteristicLogic.Location = New System.Drawing.Point(214, 3)
Me.cbInsertCharacteristicLogic.Name = "cbInsertCharacteristicLogic"
Me.cbInsertCharacteristicLogic.Size = New System.Drawing.Size(52, 39)
Me.cbInsertCharacteristicLogic.TabIndex = 1
Me.cbInsertCharacteristicLogic.Tag = "Characteristic Value at 606"
Me.cbInsertCharacteristicLogic.Text = "+"
Me.cbInsertCharacteristicLogic.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
Me.cbInsertCharacteristicLogic.UseVisualStyleBackColor = True
'
'btnOK
'
Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.btnOK.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnOK.Location = New System.Drawing.Point(479, 469)
Me.btnOK.Name = "btnOK"
Me.btnOK.Size = New System.Drawing.Size(99, 41)
Me.btnOK.TabIndex = 8
Me.btnOK.Text = "OK"
Me.btnOK.UseVisualStyleBackColor = True
'
'btnCancel
'
Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
Me.btnCancel.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnCancel.Location = New System.Drawing.Point(600, 469)
Me.btnCancel.Name = "btnCancel"
Me.btnCancel.Size = New System.Drawing.Size(99, 41)
Me.btnCancel.TabIndex = 9
Me.btnCancel.Text = "Cancel"
Me.btnCancel.UseVisualStyleBackColor = True
'
'tlpMenu
'
Me.tlpMenu.ColumnCount = 1
Me.tlpMenu.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
Me.tlpMenu.Controls.Add(Me.btnCathedral, 0, 6)
Me.tlpMenu.Controls.Add(Me.btnDatabase, 0, 4)
Me.tlpMenu.Controls.Add(Me.btnSecurity, 0, 5)
Me.tlpMenu.Controls.Add(Me.btnRG900RFID, 0, 3)
Me.tlpMenu.Controls.Add(Me.btnShifts, 0, 2)
Me.tlpMenu.Controls.Add(Me.btnTagData, 0, 1)
Me.tlpMenu.Controls.Add(Me.btnGeneral, 0, 0)
Me.tlpMenu.Location = New System.Drawing.Point(12, 12)
Me.tlpMenu.Name = "tlpMenu"
Me.tlpMenu.RowCount = 7
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 14.28571!))
Me.tlpMenu.Size = New System.Drawing.Size(160, 350)
Me.tlpMenu.TabIndex = 10
'
'btnCathedral
'
Me.btnCathedral.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnCathedral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnCathedral.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnCathedral.Location = New System.Drawing.Point(3, 297)
Me.btnCathedral.Name = "btnCathedral"
Me.btnCathedral.Size = New System.Drawing.Size(154, 50)
Me.btnCathedral.TabIndex = 6
Me.btnCathedral.Text = "Cathedral"
Me.btnCathedral.UseVisualStyleBackColor = True
'
'btnDatabase
'
Me.btnDatabase.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnDatabase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnDatabase.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnDatabase.Location = New System.Drawing.Point(3, 199)
Me.btnDatabase.Name = "btnDatabase"
Me.btnDatabase.Size = New System.Drawing.Size(154, 43)
Me.btnDatabase.TabIndex = 5
Me.btnDatabase.Text = "Database"
Me.btnDatabase.UseVisualStyleBackColor = True
'
'btnSecurity
'
Me.btnSecurity.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnSecurity.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnSecurity.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnSecurity.Location = New System.Drawing.Point(3, 248)
Me.btnSecurity.Name = "btnSecurity"
Me.btnSecurity.Size = New System.Drawing.Size(154, 43)
Me.btnSecurity.TabIndex = 4
Me.btnSecurity.Text = "Security"
Me.btnSecurity.UseVisualStyleBackColor = True
'
'btnRG900RFID
'
Me.btnRG900RFID.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnRG900RFID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnRG900RFID.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnRG900RFID.Location = New System.Drawing.Point(3, 150)
Me.btnRG900RFID.Name = "btnRG900RFID"
Me.btnRG900RFID.Size = New System.Drawing.Size(154, 43)
Me.btnRG900RFID.TabIndex = 3
Me.btnRG900RFID.Text = "RG900 RFID"
Me.btnRG900RFID.UseVisualStyleBackColor = True
'
'btnShifts
'
Me.btnShifts.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnShifts.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnShifts.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnShifts.Location = New System.Drawing.Point(3, 101)
Me.btnShifts.Name = "btnShifts"
Me.btnShifts.Size = New System.Drawing.Size(154, 43)
Me.btnShifts.TabIndex = 2
Me.btnShifts.Text = "Shifts"
Me.btnShifts.UseVisualStyleBackColor = True
'
'btnTagData
'
Me.btnTagData.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnTagData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnTagData.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnTagData.Location = New System.Drawing.Point(3, 52)
Me.btnTagData.Name = "btnTagData"
Me.btnTagData.Size = New System.Drawing.Size(154, 43)
Me.btnTagData.TabIndex = 1
Me.btnTagData.Text = "Tag Data"
Me.btnTagData.UseVisualStyleBackColor = True
'
'btnGeneral
'
Me.btnGeneral.Dock = System.Windows.Forms.DockStyle.Fill
Me.btnGeneral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.btnGeneral.Font = New System.Drawing.Font("DejaVu Sans Condensed", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.btnGeneral.Location = New System.Drawing.Point(3, 3)
Me.btnGeneral.Name = "btnGeneral"
Me.btnGeneral.Size = New System.Drawing.Size(154, 43)
Me.btnGeneral.TabIndex = 0
Me.btnGeneral.Text = "General"
Me.btnGeneral.UseVisualStyleBackColor = True
'
'frmOptions
'
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
Me.ClientSize = New System.Drawing.Size(711, 529)
Me.Controls.Add(Me.tlpMenu)
Me.Controls.Add(Me.btnOK)
Me.Controls.Add(Me.btnCancel)
Me.Controls.Add(Me.tbcOptions)
Me.Controls.Add(Me.lblOptionName)
Me.Controls.Add(Me.lblSeparator)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "frmOptions"
Me.ShowInTaskbar = False
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
Me.Text = "Options"
Me.tabEmailNotification.ResumeLayout(False)
Me.tabEmailNotification.PerformLayout()
Me.tabRG900RFID.ResumeLayout(False)
Me.tabRG900RFID.PerformLayout()
Me.tabShifts.ResumeLayout(False)
Me.tabShifts.PerformLayout()
Me.tabTagData.ResumeLayout(False)
Me.tabTagData.PerformLayout()
Me.GroupBox3.ResumeLayout(False)
Me.tabGeneral.ResumeLayout(False)
Me.tabGeneral.PerformLayout()
Me.GroupBox5.ResumeLayout(False)
Me.GroupBox5.PerformLayout()
Me.grpBadgeScanner.ResumeLayout(False)
Me.tbcOptions.ResumeLayout(False)
Me.tabDatabase.ResumeLayout(False)
Me.GroupBox4.ResumeLayout(False)
Me.GroupBox4.PerformLayout()
Me.pnlSnapshotSQLLogin.ResumeLayout(False)
Me.pnlSnapshotSQLLogin.PerformLayout()
Me.tabSecurity.ResumeLayout(False)
Me.GroupBox1.ResumeLayout(False)
Me.GroupBox1.PerformLayout()
Me.GroupBox2.ResumeLayout(False)
Me.GroupBox2.PerformLayout()
Me.groupBox6.ResumeLayout(False)
Me.groupBox6.PerformLayout()
Me.tabCathedral.ResumeLayout(False)
Me.tabCathedral.PerformLayout()
Me.TableLayoutPanel1.ResumeLayout(False)
Me.TableLayoutPanel1.PerformLayout()
Me.tlpMenu.ResumeLayout(False)
Me.ResumeLayout(False)

End Sub

End Class
