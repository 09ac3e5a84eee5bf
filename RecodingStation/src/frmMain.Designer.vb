Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnReadTagsStartStop = New System.Windows.Forms.Button()
        Me.txtItemNumber = New System.Windows.Forms.TextBox()
        Me.btnWriteTag = New System.Windows.Forms.Button()
        Me.lblItemNumber = New System.Windows.Forms.Label()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.tsslRG900Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslHostStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslCurrentShift = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblNextTagId = New System.Windows.Forms.Label()
        Me.btnTagInitStartStop = New System.Windows.Forms.Button()
        Me.lblMessageValue = New System.Windows.Forms.Label()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.lblLastTagId = New System.Windows.Forms.Label()
        Me.lblResultValue = New System.Windows.Forms.Label()
        Me.lblNextTagIdValue = New System.Windows.Forms.Label()
        Me.lblLastTagIdValue = New System.Windows.Forms.Label()
        Me.lblSeparator1 = New System.Windows.Forms.Label()
        Me.lblSeparator2 = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.txtQuantity = New System.Windows.Forms.TextBox()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.lblCountStatus = New System.Windows.Forms.Label()
        Me.btnClearInventory = New System.Windows.Forms.Button()
        Me.tmrInventoryColorUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.tbcModes = New System.Windows.Forms.TabControl()
        Me.tbpRecodeTags = New System.Windows.Forms.TabPage()
        Me.pnlRecodeConfig = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbRecodeReasonCode = New System.Windows.Forms.ComboBox()
        Me.txtRecodeQty = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtRecodeNewItemNumber = New System.Windows.Forms.TextBox()
        Me.lblRecodeNewItemNumDescription = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblRecodeCurrentItemNumDescription = New System.Windows.Forms.Label()
        Me.txtRecodeCurrentItemNumber = New System.Windows.Forms.TextBox()
        Me.btnRecodeRead = New System.Windows.Forms.Button()
        Me.lsvRecodeRecords = New System.Windows.Forms.ListView()
        Me.colRecodeTagId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRecodeRecodedTagId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRecodeStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblRecodeMessage = New System.Windows.Forms.Label()
        Me.lblRecodeResult = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblRecodeCountStatus = New System.Windows.Forms.Label()
        Me.btnRecodeStartStop = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tbpKillTags = New System.Windows.Forms.TabPage()
        Me.chkShareCode = New System.Windows.Forms.CheckBox()
        Me.btnEnableMultiKill = New System.Windows.Forms.Button()
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.dgvTags = New System.Windows.Forms.DataGridView()
        Me.colSelected = CType(New System.Windows.Forms.DataGridViewCheckBoxColumn(), System.Windows.Forms.DataGridViewCheckBoxColumn)
        Me.colTagEPC = CType(New System.Windows.Forms.DataGridViewTextBoxColumn(), System.Windows.Forms.DataGridViewTextBoxColumn)
        Me.colCode = CType(New System.Windows.Forms.DataGridViewComboBoxColumn(), System.Windows.Forms.DataGridViewComboBoxColumn)
        Me.colStatus = CType(New System.Windows.Forms.DataGridViewTextBoxColumn(), System.Windows.Forms.DataGridViewTextBoxColumn)
        Me.cbKillReasonCode = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblKillMessage = New System.Windows.Forms.Label()
        Me.lblKillLastTagId = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblKillResult = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblKillTagId = New System.Windows.Forms.Label()
        Me.btnKillTag = New System.Windows.Forms.Button()
        Me.btnKillScanTag = New System.Windows.Forms.Button()
        Me.tbpTagInitializing = New System.Windows.Forms.TabPage()
        Me.lblTagDataValue = New System.Windows.Forms.Label()
        Me.pnlInitConfig = New System.Windows.Forms.Panel()
        Me.cbInitReasonCode = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblInitItemNumDescription = New System.Windows.Forms.Label()
        Me.tbpRepairTags = New System.Windows.Forms.TabPage()
        Me.cbRepairReasonCode = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btnRFTRepair = New System.Windows.Forms.Button()
        Me.lblRFTStatus = New System.Windows.Forms.Label()
        Me.lsvRFTHistory = New System.Windows.Forms.ListView()
        Me.colRFTTimestamp = New System.Windows.Forms.ColumnHeader()
        Me.colRFTObsType = New System.Windows.Forms.ColumnHeader()
        Me.colRFTColorCode = New System.Windows.Forms.ColumnHeader()
        Me.colRFTWWItemNumber = New System.Windows.Forms.ColumnHeader()
        Me.colRFTParentItemNumber = New System.Windows.Forms.ColumnHeader()
        Me.btnRFTScan = New System.Windows.Forms.Button()
        Me.lblRFTTagId = New System.Windows.Forms.Label()
        Me.tbpReadTags = New System.Windows.Forms.TabPage()
        Me.lblReadTagCount = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lvwInventory = New System.Windows.Forms.ListView()
        Me.colTagId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCount = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tbpPaintedRecode = New System.Windows.Forms.TabPage()
        Me.pnlPaintConfig = New System.Windows.Forms.Panel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbPaintReasonCode = New System.Windows.Forms.ComboBox()
        Me.txtPaintQty = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbPaintColorCode = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkFIUnRecode = New System.Windows.Forms.CheckBox()
        Me.lsvFITagList = New System.Windows.Forms.ListView()
        Me.colFIAWCTag = New System.Windows.Forms.ColumnHeader()
        Me.colFIVisibility = New System.Windows.Forms.ColumnHeader()
        Me.colFIVISRSSI = New System.Windows.Forms.ColumnHeader()
        Me.colFISeperator = New System.Windows.Forms.ColumnHeader()
        Me.colFIRecoded = New System.Windows.Forms.ColumnHeader()
        Me.lblPaintShiftCount = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblPaintCountStatus = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblFIColor = New System.Windows.Forms.Label()
        Me.btnFIStopProduction = New System.Windows.Forms.Button()
        Me.btnFIStartProduction = New System.Windows.Forms.Button()
        Me.tbpEmployeeTag = New System.Windows.Forms.TabPage()
        Me.lblEmployeeInfo = New System.Windows.Forms.Label()
        Me.lblEmployeeStatus = New System.Windows.Forms.Label()
        Me.btnEmployeeWriteTag = New System.Windows.Forms.Button()
        Me.lblEmployeeEmployee = New System.Windows.Forms.Label()
        Me.tbpAisle = New System.Windows.Forms.TabPage()
        Me.txtBayNumber = New System.Windows.Forms.TextBox()
        Me.lblBayResult = New System.Windows.Forms.Label()
        Me.btnBayWriteTag = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.tbpRewrite = New System.Windows.Forms.TabPage()
        Me.lblRWCountStatus = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.lsvRWRecords = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnlRWWriting = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.lblRWCurrentItemNumDescription = New System.Windows.Forms.Label()
        Me.txtRWCurrentItemNumber = New System.Windows.Forms.TextBox()
        Me.txtRWQuantity = New System.Windows.Forms.TextBox()
        Me.btnRWScanTag = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cbRWSubstitutionCode = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.lblRWItemNumDescription = New System.Windows.Forms.Label()
        Me.txtRWItemNumber = New System.Windows.Forms.TextBox()
        Me.lblRWReasonCode = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lblRWMessage = New System.Windows.Forms.Label()
        Me.lblRWResult = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.btnRWStartStop = New System.Windows.Forms.Button()
        Me.btnMenuRecodeTag = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnMenuRewrite = New System.Windows.Forms.Button()
        Me.btnMenuBayTag = New System.Windows.Forms.Button()
        Me.btnMenuEmployeeTag = New System.Windows.Forms.Button()
        Me.btnMenuPaintedRecode = New System.Windows.Forms.Button()
        Me.btnMenuReadTag = New System.Windows.Forms.Button()
        Me.btnMenuRepairTag = New System.Windows.Forms.Button()
        Me.btnMenuInitTag = New System.Windows.Forms.Button()
        Me.btnMenuKillTag = New System.Windows.Forms.Button()
        Me.btnLogOut = New System.Windows.Forms.Button()
        Me.pnlLogIn = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.llbHelp = New System.Windows.Forms.LinkLabel()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.LogInToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInstalledResource = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblTagInitDisabled = New System.Windows.Forms.Label()
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.StatusStrip.SuspendLayout()
        Me.tbcModes.SuspendLayout()
        Me.tbpRecodeTags.SuspendLayout()
        Me.pnlRecodeConfig.SuspendLayout()
        Me.tbpKillTags.SuspendLayout()
        CType(Me.dgvTags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpTagInitializing.SuspendLayout()
        Me.pnlInitConfig.SuspendLayout()
        Me.tbpRepairTags.SuspendLayout()
        Me.tbpReadTags.SuspendLayout()
        Me.tbpPaintedRecode.SuspendLayout()
        Me.pnlPaintConfig.SuspendLayout()
        Me.tbpEmployeeTag.SuspendLayout()
        Me.tbpAisle.SuspendLayout()
        Me.tbpRewrite.SuspendLayout()
        Me.pnlRWWriting.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlLogIn.SuspendLayout()
        Me.cmsMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnReadTagsStartStop
        '
        Me.btnReadTagsStartStop.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReadTagsStartStop.Location = New System.Drawing.Point(6, 6)
        Me.btnReadTagsStartStop.Name = "btnReadTagsStartStop"
        Me.btnReadTagsStartStop.Size = New System.Drawing.Size(117, 67)
        Me.btnReadTagsStartStop.TabIndex = 0
        Me.btnReadTagsStartStop.Text = "Start"
        Me.btnReadTagsStartStop.UseVisualStyleBackColor = True
        '
        'txtItemNumber
        '
        Me.txtItemNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtItemNumber.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtItemNumber.Location = New System.Drawing.Point(105, 13)
        Me.txtItemNumber.MaxLength = 13
        Me.txtItemNumber.Name = "txtItemNumber"
        Me.txtItemNumber.Size = New System.Drawing.Size(129, 22)
        Me.txtItemNumber.TabIndex = 1
        Me.txtItemNumber.Tag = ""
        '
        'btnWriteTag
        '
        Me.btnWriteTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWriteTag.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWriteTag.Location = New System.Drawing.Point(521, 143)
        Me.btnWriteTag.Name = "btnWriteTag"
        Me.btnWriteTag.Size = New System.Drawing.Size(117, 68)
        Me.btnWriteTag.TabIndex = 18
        Me.btnWriteTag.Text = "Write Tag"
        Me.btnWriteTag.UseVisualStyleBackColor = True
        '
        'lblItemNumber
        '
        Me.lblItemNumber.AutoSize = True
        Me.lblItemNumber.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemNumber.Location = New System.Drawing.Point(12, 16)
        Me.lblItemNumber.Name = "lblItemNumber"
        Me.lblItemNumber.Size = New System.Drawing.Size(86, 16)
        Me.lblItemNumber.TabIndex = 0
        Me.lblItemNumber.Text = "Item Number"
        '
        'StatusStrip
        '
        Me.StatusStrip.AutoSize = False
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslRG900Status, Me.tsslHostStatus, Me.tsslCurrentShift, Me.tsslVersion})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 627)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(894, 22)
        Me.StatusStrip.SizingGrip = False
        Me.StatusStrip.TabIndex = 3
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'tsslRG900Status
        '
        Me.tsslRG900Status.AutoSize = False
        Me.tsslRG900Status.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslRG900Status.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslRG900Status.Name = "tsslRG900Status"
        Me.tsslRG900Status.Size = New System.Drawing.Size(130, 17)
        Me.tsslRG900Status.Text = "RG900 Disconnected"
        Me.tsslRG900Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsslHostStatus
        '
        Me.tsslHostStatus.AutoSize = False
        Me.tsslHostStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslHostStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslHostStatus.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsslHostStatus.Name = "tsslHostStatus"
        Me.tsslHostStatus.Size = New System.Drawing.Size(120, 17)
        Me.tsslHostStatus.Text = "Host Disconnected"
        Me.tsslHostStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsslCurrentShift
        '
        Me.tsslCurrentShift.AutoSize = False
        Me.tsslCurrentShift.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslCurrentShift.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslCurrentShift.Name = "tsslCurrentShift"
        Me.tsslCurrentShift.Size = New System.Drawing.Size(180, 17)
        Me.tsslCurrentShift.Text = "Current Shift"
        Me.tsslCurrentShift.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsslVersion
        '
        Me.tsslVersion.AutoSize = False
        Me.tsslVersion.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslVersion.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslVersion.Name = "tsslVersion"
        Me.tsslVersion.Size = New System.Drawing.Size(449, 17)
        Me.tsslVersion.Spring = True
        Me.tsslVersion.Text = "Version: 3.1.0.0"
        Me.tsslVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblNextTagId
        '
        Me.lblNextTagId.AutoSize = True
        Me.lblNextTagId.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNextTagId.Location = New System.Drawing.Point(13, 150)
        Me.lblNextTagId.Name = "lblNextTagId"
        Me.lblNextTagId.Size = New System.Drawing.Size(79, 16)
        Me.lblNextTagId.TabIndex = 9
        Me.lblNextTagId.Text = "Next Tag ID"
        '
        'btnTagInitStartStop
        '
        Me.btnTagInitStartStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTagInitStartStop.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTagInitStartStop.Location = New System.Drawing.Point(521, 14)
        Me.btnTagInitStartStop.Name = "btnTagInitStartStop"
        Me.btnTagInitStartStop.Size = New System.Drawing.Size(117, 68)
        Me.btnTagInitStartStop.TabIndex = 7
        Me.btnTagInitStartStop.Text = "Start"
        Me.btnTagInitStartStop.UseVisualStyleBackColor = True
        '
        'lblMessageValue
        '
        Me.lblMessageValue.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageValue.Location = New System.Drawing.Point(99, 297)
        Me.lblMessageValue.Name = "lblMessageValue"
        Me.lblMessageValue.Size = New System.Drawing.Size(415, 72)
        Me.lblMessageValue.TabIndex = 17
        Me.lblMessageValue.Text = ""
        '
        'lblResult
        '
        Me.lblResult.AutoSize = True
        Me.lblResult.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResult.Location = New System.Drawing.Point(44, 234)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(48, 16)
        Me.lblResult.TabIndex = 13
        Me.lblResult.Text = "Result"
        '
        'lblLastTagId
        '
        Me.lblLastTagId.AutoSize = True
        Me.lblLastTagId.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastTagId.Location = New System.Drawing.Point(15, 260)
        Me.lblLastTagId.Name = "lblLastTagId"
        Me.lblLastTagId.Size = New System.Drawing.Size(77, 16)
        Me.lblLastTagId.TabIndex = 15
        Me.lblLastTagId.Text = "Last Tag ID"
        '
        'lblResultValue
        '
        Me.lblResultValue.AutoSize = True
        Me.lblResultValue.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResultValue.Location = New System.Drawing.Point(99, 234)
        Me.lblResultValue.Name = "lblResultValue"
        Me.lblResultValue.Size = New System.Drawing.Size(59, 16)
        Me.lblResultValue.TabIndex = 14
        Me.lblResultValue.Text = "Initialize"
        '
        'lblNextTagIdValue
        '
        Me.lblNextTagIdValue.AutoSize = True
        Me.lblNextTagIdValue.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNextTagIdValue.Location = New System.Drawing.Point(99, 150)
        Me.lblNextTagIdValue.Name = "lblNextTagIdValue"
        Me.lblNextTagIdValue.Size = New System.Drawing.Size(57, 16)
        Me.lblNextTagIdValue.TabIndex = 10
        Me.lblNextTagIdValue.Text = "9999999"
        '
        'lblLastTagIdValue
        '
        Me.lblLastTagIdValue.AutoSize = True
        Me.lblLastTagIdValue.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastTagIdValue.Location = New System.Drawing.Point(99, 260)
        Me.lblLastTagIdValue.Name = "lblLastTagIdValue"
        Me.lblLastTagIdValue.Size = New System.Drawing.Size(57, 16)
        Me.lblLastTagIdValue.TabIndex = 16
        Me.lblLastTagIdValue.Text = "9999999"
        '
        'lblSeparator1
        '
        Me.lblSeparator1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator1.Location = New System.Drawing.Point(6, 129)
        Me.lblSeparator1.Name = "lblSeparator1"
        Me.lblSeparator1.Size = New System.Drawing.Size(632, 2)
        Me.lblSeparator1.TabIndex = 8
        '
        'lblSeparator2
        '
        Me.lblSeparator2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator2.Location = New System.Drawing.Point(12, 574)
        Me.lblSeparator2.Name = "lblSeparator2"
        Me.lblSeparator2.Size = New System.Drawing.Size(870, 2)
        Me.lblSeparator2.TabIndex = 1
        '
        'txtComment
        '
        Me.txtComment.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComment.Location = New System.Drawing.Point(105, 41)
        Me.txtComment.MaxLength = 50
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(307, 22)
        Me.txtComment.TabIndex = 3
        Me.txtComment.Visible = True
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComment.Location = New System.Drawing.Point(31, 44)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(67, 16)
        Me.lblComment.TabIndex = 2
        Me.lblComment.Text = "Comment"
        Me.lblComment.Visible = True
        '
        'txtQuantity
        '
        Me.txtQuantity.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtQuantity.Location = New System.Drawing.Point(105, 69)
        Me.txtQuantity.MaxLength = 3
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(55, 22)
        Me.txtQuantity.TabIndex = 5
        '
        'lblQuantity
        '
        Me.lblQuantity.AutoSize = True
        Me.lblQuantity.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuantity.Location = New System.Drawing.Point(40, 72)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Size = New System.Drawing.Size(58, 16)
        Me.lblQuantity.TabIndex = 4
        Me.lblQuantity.Text = "Quantity"
        '
        'lblCount
        '
        Me.lblCount.AutoSize = True
        Me.lblCount.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCount.Location = New System.Drawing.Point(48, 194)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(44, 16)
        Me.lblCount.TabIndex = 11
        Me.lblCount.Text = "Count"
        '
        'lblCountStatus
        '
        Me.lblCountStatus.AutoSize = True
        Me.lblCountStatus.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountStatus.Location = New System.Drawing.Point(99, 194)
        Me.lblCountStatus.Name = "lblCountStatus"
        Me.lblCountStatus.Size = New System.Drawing.Size(95, 16)
        Me.lblCountStatus.TabIndex = 12
        Me.lblCountStatus.Text = "Not Started"
        '
        'btnClearInventory
        '
        Me.btnClearInventory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearInventory.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearInventory.Location = New System.Drawing.Point(521, 6)
        Me.btnClearInventory.Name = "btnClearInventory"
        Me.btnClearInventory.Size = New System.Drawing.Size(117, 67)
        Me.btnClearInventory.TabIndex = 1
        Me.btnClearInventory.Text = "Clear"
        Me.btnClearInventory.UseVisualStyleBackColor = True
        '
        'tmrInventoryColorUpdate
        '
        '
        'tbcModes
        '
        Me.tbcModes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcModes.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tbcModes.Controls.Add(Me.tbpRecodeTags)
        Me.tbcModes.Controls.Add(Me.tbpKillTags)
        Me.tbcModes.Controls.Add(Me.tbpTagInitializing)
        Me.tbcModes.Controls.Add(Me.tbpRepairTags)
        Me.tbcModes.Controls.Add(Me.tbpReadTags)
        Me.tbcModes.Controls.Add(Me.tbpPaintedRecode)
        Me.tbcModes.Controls.Add(Me.tbpEmployeeTag)
        Me.tbcModes.Controls.Add(Me.tbpAisle)
        Me.tbcModes.Controls.Add(Me.tbpRewrite)
        Me.tbcModes.ItemSize = New System.Drawing.Size(0, 1)
        Me.tbcModes.Location = New System.Drawing.Point(155, 12)
        Me.tbcModes.Name = "tbcModes"
        Me.tbcModes.SelectedIndex = 0
        Me.tbcModes.Size = New System.Drawing.Size(727, 559)
        Me.tbcModes.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbcModes.TabIndex = 0
        Me.tbcModes.TabStop = False
        '
        'tbpRecodeTags
        '
        Me.tbpRecodeTags.Controls.Add(Me.pnlRecodeConfig)
        Me.tbpRecodeTags.Controls.Add(Me.lsvRecodeRecords)
        Me.tbpRecodeTags.Controls.Add(Me.lblRecodeMessage)
        Me.tbpRecodeTags.Controls.Add(Me.lblRecodeResult)
        Me.tbpRecodeTags.Controls.Add(Me.Label7)
        Me.tbpRecodeTags.Controls.Add(Me.lblRecodeCountStatus)
        Me.tbpRecodeTags.Controls.Add(Me.btnRecodeStartStop)
        Me.tbpRecodeTags.Controls.Add(Me.Label11)
        Me.tbpRecodeTags.Controls.Add(Me.Label12)
        Me.tbpRecodeTags.Location = New System.Drawing.Point(4, 5)
        Me.tbpRecodeTags.Name = "tbpRecodeTags"
        Me.tbpRecodeTags.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpRecodeTags.Size = New System.Drawing.Size(719, 550)
        Me.tbpRecodeTags.TabIndex = 2
        Me.tbpRecodeTags.Text = "Recode Tag"
        Me.tbpRecodeTags.UseVisualStyleBackColor = True
        '
        'pnlRecodeConfig
        '
        Me.pnlRecodeConfig.Controls.Add(Me.Label1)
        Me.pnlRecodeConfig.Controls.Add(Me.cbRecodeReasonCode)
        Me.pnlRecodeConfig.Controls.Add(Me.txtRecodeQty)
        Me.pnlRecodeConfig.Controls.Add(Me.Label17)
        Me.pnlRecodeConfig.Controls.Add(Me.Label8)
        Me.pnlRecodeConfig.Controls.Add(Me.txtRecodeNewItemNumber)
        Me.pnlRecodeConfig.Controls.Add(Me.lblRecodeNewItemNumDescription)
        Me.pnlRecodeConfig.Controls.Add(Me.Label6)
        Me.pnlRecodeConfig.Controls.Add(Me.lblRecodeCurrentItemNumDescription)
        Me.pnlRecodeConfig.Controls.Add(Me.txtRecodeCurrentItemNumber)
        Me.pnlRecodeConfig.Controls.Add(Me.btnRecodeRead)
        Me.pnlRecodeConfig.Location = New System.Drawing.Point(0, 0)
        Me.pnlRecodeConfig.Name = "pnlRecodeConfig"
        Me.pnlRecodeConfig.Size = New System.Drawing.Size(587, 165)
        Me.pnlRecodeConfig.TabIndex = 60
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(131, 16)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Current item number"
        '
        'cbRecodeReasonCode
        '
        Me.cbRecodeReasonCode.DropDownHeight = 400
        Me.cbRecodeReasonCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRecodeReasonCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbRecodeReasonCode.FormattingEnabled = True
        Me.cbRecodeReasonCode.IntegralHeight = False
        Me.cbRecodeReasonCode.Location = New System.Drawing.Point(141, 125)
        Me.cbRecodeReasonCode.Name = "cbRecodeReasonCode"
        Me.cbRecodeReasonCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbRecodeReasonCode.Size = New System.Drawing.Size(282, 24)
        Me.cbRecodeReasonCode.TabIndex = 59
        '
        'txtRecodeQty
        '
        Me.txtRecodeQty.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRecodeQty.Location = New System.Drawing.Point(141, 97)
        Me.txtRecodeQty.MaxLength = 3
        Me.txtRecodeQty.Name = "txtRecodeQty"
        Me.txtRecodeQty.Size = New System.Drawing.Size(48, 22)
        Me.txtRecodeQty.TabIndex = 24
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(40, 128)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(94, 16)
        Me.Label17.TabIndex = 58
        Me.Label17.Text = "Reason Code"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(76, 100)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 16)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Quantity"
        '
        'txtRecodeNewItemNumber
        '
        Me.txtRecodeNewItemNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRecodeNewItemNumber.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRecodeNewItemNumber.Location = New System.Drawing.Point(141, 71)
        Me.txtRecodeNewItemNumber.MaxLength = 13
        Me.txtRecodeNewItemNumber.Name = "txtRecodeNewItemNumber"
        Me.txtRecodeNewItemNumber.Size = New System.Drawing.Size(135, 22)
        Me.txtRecodeNewItemNumber.TabIndex = 22
        Me.txtRecodeNewItemNumber.Tag = ""
        '
        'lblRecodeNewItemNumDescription
        '
        Me.lblRecodeNewItemNumDescription.AutoSize = True
        Me.lblRecodeNewItemNumDescription.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecodeNewItemNumDescription.Location = New System.Drawing.Point(282, 74)
        Me.lblRecodeNewItemNumDescription.Name = "lblRecodeNewItemNumDescription"
        Me.lblRecodeNewItemNumDescription.Size = New System.Drawing.Size(59, 16)
        Me.lblRecodeNewItemNumDescription.TabIndex = 40
        Me.lblRecodeNewItemNumDescription.Text = "Not Valid"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(18, 74)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 16)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Replacement item number"
        '
        'lblRecodeCurrentItemNumDescription
        '
        Me.lblRecodeCurrentItemNumDescription.AutoSize = True
        Me.lblRecodeCurrentItemNumDescription.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecodeCurrentItemNumDescription.Location = New System.Drawing.Point(282, 8)
        Me.lblRecodeCurrentItemNumDescription.Name = "lblRecodeCurrentItemNumDescription"
        Me.lblRecodeCurrentItemNumDescription.Size = New System.Drawing.Size(59, 16)
        Me.lblRecodeCurrentItemNumDescription.TabIndex = 39
        Me.lblRecodeCurrentItemNumDescription.Text = "Not Valid"
        '
        'txtRecodeCurrentItemNumber
        '
        Me.txtRecodeCurrentItemNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRecodeCurrentItemNumber.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRecodeCurrentItemNumber.Location = New System.Drawing.Point(141, 5)
        Me.txtRecodeCurrentItemNumber.MaxLength = 13
        Me.txtRecodeCurrentItemNumber.Name = "txtRecodeCurrentItemNumber"
        Me.txtRecodeCurrentItemNumber.Size = New System.Drawing.Size(135, 22)
        Me.txtRecodeCurrentItemNumber.TabIndex = 20
        '
        'btnRecodeRead
        '
        Me.btnRecodeRead.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRecodeRead.Location = New System.Drawing.Point(141, 33)
        Me.btnRecodeRead.Name = "btnRecodeRead"
        Me.btnRecodeRead.Size = New System.Drawing.Size(83, 27)
        Me.btnRecodeRead.TabIndex = 38
        Me.btnRecodeRead.Text = "Read"
        Me.btnRecodeRead.UseVisualStyleBackColor = True
        '
        'lsvRecodeRecords
        '
        Me.lsvRecodeRecords.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRecodeTagId, Me.colRecodeRecodedTagId, Me.colRecodeStatus})
        Me.lsvRecodeRecords.HideSelection = False
        Me.lsvRecodeRecords.Location = New System.Drawing.Point(24, 289)
        Me.lsvRecodeRecords.Name = "lsvRecodeRecords"
        Me.lsvRecodeRecords.Size = New System.Drawing.Size(673, 205)
        Me.lsvRecodeRecords.TabIndex = 41
        Me.lsvRecodeRecords.UseCompatibleStateImageBehavior = False
        Me.lsvRecodeRecords.View = System.Windows.Forms.View.Details
        '
        'colRecodeTagId
        '
        Me.colRecodeTagId.Text = "Tag ID"
        Me.colRecodeTagId.Width = 210
        '
        'colRecodeRecodedTagId
        '
        Me.colRecodeRecodedTagId.Text = "Replacement Tag ID"
        Me.colRecodeRecodedTagId.Width = 210
        '
        'colRecodeStatus
        '
        Me.colRecodeStatus.Text = "Status"
        Me.colRecodeStatus.Width = 228
        '
        'lblRecodeMessage
        '
        Me.lblRecodeMessage.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecodeMessage.Location = New System.Drawing.Point(96, 224)
        Me.lblRecodeMessage.Name = "lblRecodeMessage"
        Me.lblRecodeMessage.Size = New System.Drawing.Size(415, 49)
        Me.lblRecodeMessage.TabIndex = 36
        Me.lblRecodeMessage.Text = ""
        '
        'lblRecodeResult
        '
        Me.lblRecodeResult.AutoSize = True
        Me.lblRecodeResult.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecodeResult.Location = New System.Drawing.Point(96, 203)
        Me.lblRecodeResult.Name = "lblRecodeResult"
        Me.lblRecodeResult.Size = New System.Drawing.Size(59, 16)
        Me.lblRecodeResult.TabIndex = 33
        Me.lblRecodeResult.Text = "Initialize"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(41, 203)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 16)
        Me.Label7.TabIndex = 32
        Me.Label7.Text = "Result"
        '
        'lblRecodeCountStatus
        '
        Me.lblRecodeCountStatus.AutoSize = True
        Me.lblRecodeCountStatus.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecodeCountStatus.Location = New System.Drawing.Point(96, 179)
        Me.lblRecodeCountStatus.Name = "lblRecodeCountStatus"
        Me.lblRecodeCountStatus.Size = New System.Drawing.Size(95, 16)
        Me.lblRecodeCountStatus.TabIndex = 31
        Me.lblRecodeCountStatus.Text = "Not Started"
        '
        'btnRecodeStartStop
        '
        Me.btnRecodeStartStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRecodeStartStop.Font = New System.Drawing.Font("Arial Unicode MS", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRecodeStartStop.Location = New System.Drawing.Point(593, 15)
        Me.btnRecodeStartStop.Name = "btnRecodeStartStop"
        Me.btnRecodeStartStop.Size = New System.Drawing.Size(117, 68)
        Me.btnRecodeStartStop.TabIndex = 26
        Me.btnRecodeStartStop.Text = "Start"
        Me.btnRecodeStartStop.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(45, 179)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(44, 16)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = "Count"
        '
        'Label12
        '
        Me.Label12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label12.Location = New System.Drawing.Point(3, 168)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(707, 2)
        Me.Label12.TabIndex = 27
        '
        'tbpKillTags
        '
        Me.tbpKillTags.Controls.Add(Me.chkShareCode)
        Me.tbpKillTags.Controls.Add(Me.btnEnableMultiKill)
        Me.tbpKillTags.Controls.Add(Me.chkSelectAll)
        Me.tbpKillTags.Controls.Add(Me.dgvTags)
        Me.tbpKillTags.Controls.Add(Me.cbKillReasonCode)
        Me.tbpKillTags.Controls.Add(Me.Label20)
        Me.tbpKillTags.Controls.Add(Me.lblKillMessage)
        Me.tbpKillTags.Controls.Add(Me.lblKillLastTagId)
        Me.tbpKillTags.Controls.Add(Me.Label9)
        Me.tbpKillTags.Controls.Add(Me.lblKillResult)
        Me.tbpKillTags.Controls.Add(Me.Label14)
        Me.tbpKillTags.Controls.Add(Me.lblKillTagId)
        Me.tbpKillTags.Controls.Add(Me.btnKillTag)
        Me.tbpKillTags.Controls.Add(Me.btnKillScanTag)
        Me.tbpKillTags.Location = New System.Drawing.Point(4, 5)
        Me.tbpKillTags.Name = "tbpKillTags"
        Me.tbpKillTags.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpKillTags.Size = New System.Drawing.Size(719, 550)
        Me.tbpKillTags.TabIndex = 3
        Me.tbpKillTags.Text = "Kill Tag"
        Me.tbpKillTags.UseVisualStyleBackColor = True
        '
        'chkShareCode
        '
        Me.chkShareCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkShareCode.AutoSize = True
        Me.chkShareCode.Enabled = False
        Me.chkShareCode.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShareCode.Location = New System.Drawing.Point(28, 274)
        Me.chkShareCode.Name = "chkShareCode"
        Me.chkShareCode.Size = New System.Drawing.Size(225, 29)
        Me.chkShareCode.TabIndex = 111
        Me.chkShareCode.Text = "Use for all tags?"
        Me.chkShareCode.UseVisualStyleBackColor = True
        '
        'btnEnableMultiKill
        '
        Me.btnEnableMultiKill.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEnableMultiKill.BackColor = System.Drawing.Color.LightSalmon
        Me.btnEnableMultiKill.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnableMultiKill.Location = New System.Drawing.Point(28, 335)
        Me.btnEnableMultiKill.Name = "btnEnableMultiKill"
        Me.btnEnableMultiKill.Size = New System.Drawing.Size(145, 58)
        Me.btnEnableMultiKill.TabIndex = 110
        Me.btnEnableMultiKill.Text = "Enable Multi Kill"
        Me.btnEnableMultiKill.UseVisualStyleBackColor = False
        '
        'chkSelectAll
        '
        Me.chkSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.Enabled = False
        Me.chkSelectAll.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAll.Location = New System.Drawing.Point(28, 303)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.Size = New System.Drawing.Size(121, 29)
        Me.chkSelectAll.TabIndex = 108
        Me.chkSelectAll.Text = "Select All"
        Me.chkSelectAll.UseVisualStyleBackColor = True
        '
        'dgvTags
        '
        Me.dgvTags.AllowUserToAddRows = False
        Me.dgvTags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvTags.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvTags.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvTags.BackgroundColor = System.Drawing.Color.LightSteelBlue
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial Unicode MS", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvTags.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvTags.ColumnHeadersHeight = 47
        Me.dgvTags.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvTags.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelected, Me.colTagEPC, Me.colCode, Me.colStatus})
        Me.dgvTags.Enabled = False
        Me.dgvTags.Location = New System.Drawing.Point(8, 8)
        Me.dgvTags.MultiSelect = False
        Me.dgvTags.Name = "dgvTags"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvTags.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvTags.RowHeadersWidth = 30
        Me.dgvTags.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvTags.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvTags.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvTags.Size = New System.Drawing.Size(703, 220)
        Me.dgvTags.TabIndex = 107
        '
        'colSelected
        '
        Me.colSelected.FillWeight = 17.21943!
        Me.colSelected.HeaderText = ""
        Me.colSelected.MinimumWidth = 6
        Me.colSelected.Name = "colSelected"
        Me.colSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSelected.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colTagEPC
        '
        Me.colTagEPC.FillWeight = 133.6941!
        Me.colTagEPC.HeaderText = "Tag Code"
        Me.colTagEPC.Name = "colTagEPC"
        Me.colTagEPC.ReadOnly = True
        '
        'colCode
        '
        Me.colCode.FillWeight = 148.6807!
        Me.colCode.HeaderText = "Code"
        Me.colCode.MinimumWidth = 6
        Me.colCode.Name = "colCode"
        Me.colCode.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colStatus
        '
        Me.colStatus.FillWeight = 76.65925!
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.MaxInputLength = 4
        Me.colStatus.MinimumWidth = 6
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colStatus.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cbKillReasonCode
        '
        Me.cbKillReasonCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbKillReasonCode.DropDownHeight = 400
        Me.cbKillReasonCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbKillReasonCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbKillReasonCode.FormattingEnabled = True
        Me.cbKillReasonCode.IntegralHeight = False
        Me.cbKillReasonCode.Location = New System.Drawing.Point(398, 284)
        Me.cbKillReasonCode.Name = "cbKillReasonCode"
        Me.cbKillReasonCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbKillReasonCode.Size = New System.Drawing.Size(282, 24)
        Me.cbKillReasonCode.TabIndex = 61
        '
        'Label20
        '
        Me.Label20.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(297, 287)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(94, 16)
        Me.Label20.TabIndex = 60
        Me.Label20.Text = "Reason Code"
        '
        'lblKillMessage
        '
        Me.lblKillMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKillMessage.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKillMessage.Location = New System.Drawing.Point(192, 465)
        Me.lblKillMessage.Name = "lblKillMessage"
        Me.lblKillMessage.Size = New System.Drawing.Size(415, 72)
        Me.lblKillMessage.TabIndex = 41
        Me.lblKillMessage.Text = ""
        '
        'lblKillLastTagId
        '
        Me.lblKillLastTagId.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKillLastTagId.AutoSize = True
        Me.lblKillLastTagId.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKillLastTagId.Location = New System.Drawing.Point(192, 441)
        Me.lblKillLastTagId.Name = "lblKillLastTagId"
        Me.lblKillLastTagId.Size = New System.Drawing.Size(57, 16)
        Me.lblKillLastTagId.TabIndex = 40
        Me.lblKillLastTagId.Text = "9999999"
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(108, 441)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(77, 16)
        Me.Label9.TabIndex = 39
        Me.Label9.Text = "Last Tag ID"
        '
        'lblKillResult
        '
        Me.lblKillResult.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKillResult.AutoSize = True
        Me.lblKillResult.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKillResult.Location = New System.Drawing.Point(192, 415)
        Me.lblKillResult.Name = "lblKillResult"
        Me.lblKillResult.Size = New System.Drawing.Size(59, 16)
        Me.lblKillResult.TabIndex = 38
        Me.lblKillResult.Text = "Initialize"
        '
        'Label14
        '
        Me.Label14.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(137, 415)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(48, 16)
        Me.Label14.TabIndex = 37
        Me.Label14.Text = "Result"
        '
        'lblKillTagId
        '
        Me.lblKillTagId.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKillTagId.AutoSize = True
        Me.lblKillTagId.Font = New System.Drawing.Font("Arial Unicode MS", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKillTagId.Location = New System.Drawing.Point(91, 243)
        Me.lblKillTagId.Name = "lblKillTagId"
        Me.lblKillTagId.Size = New System.Drawing.Size(95, 24)
        Me.lblKillTagId.TabIndex = 4
        Me.lblKillTagId.Text = "9999999"
        '
        'btnKillTag
        '
        Me.btnKillTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKillTag.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnKillTag.Location = New System.Drawing.Point(535, 335)
        Me.btnKillTag.Name = "btnKillTag"
        Me.btnKillTag.Size = New System.Drawing.Size(145, 58)
        Me.btnKillTag.TabIndex = 1
        Me.btnKillTag.Text = "Kill"
        Me.btnKillTag.UseVisualStyleBackColor = True
        '
        'btnKillScanTag
        '
        Me.btnKillScanTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKillScanTag.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnKillScanTag.Location = New System.Drawing.Point(272, 335)
        Me.btnKillScanTag.Name = "btnKillScanTag"
        Me.btnKillScanTag.Size = New System.Drawing.Size(145, 58)
        Me.btnKillScanTag.TabIndex = 0
        Me.btnKillScanTag.Text = "Scan Tag"
        Me.btnKillScanTag.UseVisualStyleBackColor = True
        '
        'tbpTagInitializing
        '
        Me.tbpTagInitializing.Controls.Add(Me.lblTagDataValue)
        Me.tbpTagInitializing.Controls.Add(Me.pnlInitConfig)
        Me.tbpTagInitializing.Controls.Add(Me.lblMessageValue)
        Me.tbpTagInitializing.Controls.Add(Me.lblLastTagIdValue)
        Me.tbpTagInitializing.Controls.Add(Me.lblLastTagId)
        Me.tbpTagInitializing.Controls.Add(Me.lblResultValue)
        Me.tbpTagInitializing.Controls.Add(Me.lblResult)
        Me.tbpTagInitializing.Controls.Add(Me.btnWriteTag)
        Me.tbpTagInitializing.Controls.Add(Me.lblNextTagIdValue)
        Me.tbpTagInitializing.Controls.Add(Me.lblCountStatus)
        Me.tbpTagInitializing.Controls.Add(Me.btnTagInitStartStop)
        Me.tbpTagInitializing.Controls.Add(Me.lblCount)
        Me.tbpTagInitializing.Controls.Add(Me.lblSeparator1)
        Me.tbpTagInitializing.Controls.Add(Me.lblNextTagId)
        Me.tbpTagInitializing.Location = New System.Drawing.Point(4, 5)
        Me.tbpTagInitializing.Name = "tbpTagInitializing"
        Me.tbpTagInitializing.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpTagInitializing.Size = New System.Drawing.Size(719, 550)
        Me.tbpTagInitializing.TabIndex = 0
        Me.tbpTagInitializing.Text = "Initialize Tag"
        Me.tbpTagInitializing.UseVisualStyleBackColor = True
        '
        'lblTagDataValue
        '
        Me.lblTagDataValue.AutoSize = True
        Me.lblTagDataValue.Font = New System.Drawing.Font("Arial Unicode MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTagDataValue.Location = New System.Drawing.Point(4, 485)
        Me.lblTagDataValue.Name = "lblTagDataValue"
        Me.lblTagDataValue.Size = New System.Drawing.Size(55, 13)
        Me.lblTagDataValue.TabIndex = 61
        Me.lblTagDataValue.Text = "[Tag Data]"
        '
        'pnlInitConfig
        '
        Me.pnlInitConfig.Controls.Add(Me.lblItemNumber)
        Me.pnlInitConfig.Controls.Add(Me.cbInitReasonCode)
        Me.pnlInitConfig.Controls.Add(Me.txtQuantity)
        Me.pnlInitConfig.Controls.Add(Me.Label18)
        Me.pnlInitConfig.Controls.Add(Me.lblQuantity)
        Me.pnlInitConfig.Controls.Add(Me.lblInitItemNumDescription)
        Me.pnlInitConfig.Controls.Add(Me.txtComment)
        Me.pnlInitConfig.Controls.Add(Me.lblComment)
        Me.pnlInitConfig.Controls.Add(Me.txtItemNumber)
        Me.pnlInitConfig.Location = New System.Drawing.Point(1, 1)
        Me.pnlInitConfig.Name = "pnlInitConfig"
        Me.pnlInitConfig.Size = New System.Drawing.Size(514, 126)
        Me.pnlInitConfig.TabIndex = 60
        '
        'cbInitReasonCode
        '
        Me.cbInitReasonCode.DropDownHeight = 400
        Me.cbInitReasonCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbInitReasonCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbInitReasonCode.FormattingEnabled = True
        Me.cbInitReasonCode.IntegralHeight = False
        Me.cbInitReasonCode.Location = New System.Drawing.Point(105, 97)
        Me.cbInitReasonCode.Name = "cbInitReasonCode"
        Me.cbInitReasonCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbInitReasonCode.Size = New System.Drawing.Size(282, 24)
        Me.cbInitReasonCode.TabIndex = 59
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(4, 100)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(94, 16)
        Me.Label18.TabIndex = 58
        Me.Label18.Text = "Reason Code"
        '
        'lblInitItemNumDescription
        '
        Me.lblInitItemNumDescription.AutoSize = True
        Me.lblInitItemNumDescription.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInitItemNumDescription.Location = New System.Drawing.Point(240, 16)
        Me.lblInitItemNumDescription.Name = "lblInitItemNumDescription"
        Me.lblInitItemNumDescription.Size = New System.Drawing.Size(59, 16)
        Me.lblInitItemNumDescription.TabIndex = 40
        Me.lblInitItemNumDescription.Text = "Not Valid"
        '
        'tbpRepairTags
        '
        Me.tbpRepairTags.Controls.Add(Me.cbRepairReasonCode)
        Me.tbpRepairTags.Controls.Add(Me.Label19)
        Me.tbpRepairTags.Controls.Add(Me.btnRFTRepair)
        Me.tbpRepairTags.Controls.Add(Me.lblRFTStatus)
        Me.tbpRepairTags.Controls.Add(Me.lsvRFTHistory)
        Me.tbpRepairTags.Controls.Add(Me.btnRFTScan)
        Me.tbpRepairTags.Controls.Add(Me.lblRFTTagId)
        Me.tbpRepairTags.Location = New System.Drawing.Point(4, 5)
        Me.tbpRepairTags.Name = "tbpRepairTags"
        Me.tbpRepairTags.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpRepairTags.Size = New System.Drawing.Size(719, 550)
        Me.tbpRepairTags.TabIndex = 4
        Me.tbpRepairTags.Text = "Repair Tag"
        Me.tbpRepairTags.UseVisualStyleBackColor = True
        '
        'cbRepairReasonCode
        '
        Me.cbRepairReasonCode.DropDownHeight = 400
        Me.cbRepairReasonCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRepairReasonCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbRepairReasonCode.FormattingEnabled = True
        Me.cbRepairReasonCode.IntegralHeight = False
        Me.cbRepairReasonCode.Location = New System.Drawing.Point(311, 95)
        Me.cbRepairReasonCode.Name = "cbRepairReasonCode"
        Me.cbRepairReasonCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbRepairReasonCode.Size = New System.Drawing.Size(282, 24)
        Me.cbRepairReasonCode.TabIndex = 59
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(210, 98)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(94, 16)
        Me.Label19.TabIndex = 58
        Me.Label19.Text = "Reason Code"
        '
        'btnRFTRepair
        '
        Me.btnRFTRepair.Enabled = False
        Me.btnRFTRepair.Font = New System.Drawing.Font("Arial Unicode MS", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRFTRepair.Location = New System.Drawing.Point(6, 148)
        Me.btnRFTRepair.Name = "btnRFTRepair"
        Me.btnRFTRepair.Size = New System.Drawing.Size(175, 57)
        Me.btnRFTRepair.TabIndex = 50
        Me.btnRFTRepair.Text = "Repair"
        Me.btnRFTRepair.UseVisualStyleBackColor = True
        '
        'lblRFTStatus
        '
        Me.lblRFTStatus.AutoSize = True
        Me.lblRFTStatus.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRFTStatus.Location = New System.Drawing.Point(206, 159)
        Me.lblRFTStatus.Name = "lblRFTStatus"
        Me.lblRFTStatus.Size = New System.Drawing.Size(109, 25)
        Me.lblRFTStatus.TabIndex = 49
        Me.lblRFTStatus.Text = "Result Text"
        '
        'lsvRFTHistory
        '
        Me.lsvRFTHistory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRFTTimestamp, Me.colRFTObsType, Me.colRFTColorCode, Me.colRFTWWItemNumber, Me.colRFTParentItemNumber})
        Me.lsvRFTHistory.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lsvRFTHistory.HideSelection = False
        Me.lsvRFTHistory.Location = New System.Drawing.Point(6, 250)
        Me.lsvRFTHistory.Name = "lsvRFTHistory"
        Me.lsvRFTHistory.Size = New System.Drawing.Size(707, 217)
        Me.lsvRFTHistory.TabIndex = 48
        Me.lsvRFTHistory.UseCompatibleStateImageBehavior = False
        Me.lsvRFTHistory.View = System.Windows.Forms.View.Details
        '
        'colRFTTimestamp
        '
        Me.colRFTTimestamp.Text = "Timestamp"
        Me.colRFTTimestamp.Width = 191
        '
        'colRFTObsType
        '
        Me.colRFTObsType.Text = "Observation Type"
        Me.colRFTObsType.Width = 140
        '
        'colRFTColorCode
        '
        Me.colRFTColorCode.Text = "Color Code"
        Me.colRFTColorCode.Width = 86
        '
        'colRFTWWItemNumber
        '
        Me.colRFTWWItemNumber.Text = "WW Item#"
        Me.colRFTWWItemNumber.Width = 122
        '
        'colRFTParentItemNumber
        '
        Me.colRFTParentItemNumber.Text = "Original Item#"
        Me.colRFTParentItemNumber.Width = 148
        '
        'btnRFTScan
        '
        Me.btnRFTScan.Font = New System.Drawing.Font("Arial Unicode MS", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRFTScan.Location = New System.Drawing.Point(6, 75)
        Me.btnRFTScan.Name = "btnRFTScan"
        Me.btnRFTScan.Size = New System.Drawing.Size(175, 57)
        Me.btnRFTScan.TabIndex = 47
        Me.btnRFTScan.Text = "Scan Tag"
        Me.btnRFTScan.UseVisualStyleBackColor = True
        '
        'lblRFTTagId
        '
        Me.lblRFTTagId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRFTTagId.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRFTTagId.Location = New System.Drawing.Point(6, 14)
        Me.lblRFTTagId.Name = "lblRFTTagId"
        Me.lblRFTTagId.Size = New System.Drawing.Size(707, 48)
        Me.lblRFTTagId.TabIndex = 44
        Me.lblRFTTagId.Text = "9999999"
        Me.lblRFTTagId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbpReadTags
        '
        Me.tbpReadTags.Controls.Add(Me.lblReadTagCount)
        Me.tbpReadTags.Controls.Add(Me.Label4)
        Me.tbpReadTags.Controls.Add(Me.lvwInventory)
        Me.tbpReadTags.Controls.Add(Me.btnReadTagsStartStop)
        Me.tbpReadTags.Controls.Add(Me.btnClearInventory)
        Me.tbpReadTags.Location = New System.Drawing.Point(4, 5)
        Me.tbpReadTags.Name = "tbpReadTags"
        Me.tbpReadTags.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpReadTags.Size = New System.Drawing.Size(719, 550)
        Me.tbpReadTags.TabIndex = 1
        Me.tbpReadTags.Text = "Read Tags"
        Me.tbpReadTags.UseVisualStyleBackColor = True
        '
        'lblReadTagCount
        '
        Me.lblReadTagCount.AutoSize = True
        Me.lblReadTagCount.Font = New System.Drawing.Font("Arial Unicode MS", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReadTagCount.Location = New System.Drawing.Point(222, 53)
        Me.lblReadTagCount.Name = "lblReadTagCount"
        Me.lblReadTagCount.Size = New System.Drawing.Size(18, 20)
        Me.lblReadTagCount.TabIndex = 4
        Me.lblReadTagCount.Text = "0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial Unicode MS", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(129, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 20)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Unique Tags"
        '
        'lvwInventory
        '
        Me.lvwInventory.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwInventory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTagId, Me.colDescription, Me.colCount})
        Me.lvwInventory.FullRowSelect = True
        Me.lvwInventory.GridLines = True
        Me.lvwInventory.HideSelection = False
        Me.lvwInventory.Location = New System.Drawing.Point(6, 79)
        Me.lvwInventory.Name = "lvwInventory"
        Me.lvwInventory.Size = New System.Drawing.Size(707, 385)
        Me.lvwInventory.TabIndex = 2
        Me.lvwInventory.UseCompatibleStateImageBehavior = False
        Me.lvwInventory.View = System.Windows.Forms.View.Details
        '
        'colTagId
        '
        Me.colTagId.Text = "Tag ID"
        Me.colTagId.Width = 400
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 220
        '
        'colCount
        '
        Me.colCount.Text = "Count"
        Me.colCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colCount.Width = 65
        '
        'tbpPaintedRecode
        '
        Me.tbpPaintedRecode.Controls.Add(Me.pnlPaintConfig)
        Me.tbpPaintedRecode.Controls.Add(Me.lsvFITagList)
        Me.tbpPaintedRecode.Controls.Add(Me.lblPaintShiftCount)
        Me.tbpPaintedRecode.Controls.Add(Me.Label13)
        Me.tbpPaintedRecode.Controls.Add(Me.lblPaintCountStatus)
        Me.tbpPaintedRecode.Controls.Add(Me.Label10)
        Me.tbpPaintedRecode.Controls.Add(Me.lblFIColor)
        Me.tbpPaintedRecode.Controls.Add(Me.btnFIStopProduction)
        Me.tbpPaintedRecode.Controls.Add(Me.btnFIStartProduction)
        Me.tbpPaintedRecode.Location = New System.Drawing.Point(4, 5)
        Me.tbpPaintedRecode.Name = "tbpPaintedRecode"
        Me.tbpPaintedRecode.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpPaintedRecode.Size = New System.Drawing.Size(719, 550)
        Me.tbpPaintedRecode.TabIndex = 5
        Me.tbpPaintedRecode.Text = "Painted Recode"
        Me.tbpPaintedRecode.UseVisualStyleBackColor = True
        '
        'pnlPaintConfig
        '
        Me.pnlPaintConfig.Controls.Add(Me.Label15)
        Me.pnlPaintConfig.Controls.Add(Me.cbPaintReasonCode)
        Me.pnlPaintConfig.Controls.Add(Me.txtPaintQty)
        Me.pnlPaintConfig.Controls.Add(Me.Label3)
        Me.pnlPaintConfig.Controls.Add(Me.cmbPaintColorCode)
        Me.pnlPaintConfig.Controls.Add(Me.Label5)
        Me.pnlPaintConfig.Controls.Add(Me.chkFIUnRecode)
        Me.pnlPaintConfig.Location = New System.Drawing.Point(2, 2)
        Me.pnlPaintConfig.Name = "pnlPaintConfig"
        Me.pnlPaintConfig.Size = New System.Drawing.Size(489, 116)
        Me.pnlPaintConfig.TabIndex = 58
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(3, 73)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(94, 16)
        Me.Label15.TabIndex = 56
        Me.Label15.Text = "Reason Code"
        '
        'cbPaintReasonCode
        '
        Me.cbPaintReasonCode.DropDownHeight = 400
        Me.cbPaintReasonCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbPaintReasonCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbPaintReasonCode.FormattingEnabled = True
        Me.cbPaintReasonCode.IntegralHeight = False
        Me.cbPaintReasonCode.Location = New System.Drawing.Point(104, 70)
        Me.cbPaintReasonCode.Name = "cbPaintReasonCode"
        Me.cbPaintReasonCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbPaintReasonCode.Size = New System.Drawing.Size(282, 24)
        Me.cbPaintReasonCode.TabIndex = 57
        '
        'txtPaintQty
        '
        Me.txtPaintQty.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPaintQty.Location = New System.Drawing.Point(104, 42)
        Me.txtPaintQty.MaxLength = 3
        Me.txtPaintQty.Name = "txtPaintQty"
        Me.txtPaintQty.Size = New System.Drawing.Size(48, 22)
        Me.txtPaintQty.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(39, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 16)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "Quantity"
        '
        'cmbPaintColorCode
        '
        Me.cmbPaintColorCode.DropDownHeight = 400
        Me.cmbPaintColorCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPaintColorCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbPaintColorCode.FormattingEnabled = True
        Me.cmbPaintColorCode.IntegralHeight = False
        Me.cmbPaintColorCode.Location = New System.Drawing.Point(104, 5)
        Me.cmbPaintColorCode.Name = "cmbPaintColorCode"
        Me.cmbPaintColorCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbPaintColorCode.Size = New System.Drawing.Size(282, 24)
        Me.cmbPaintColorCode.TabIndex = 55
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(22, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(75, 16)
        Me.Label5.TabIndex = 46
        Me.Label5.Text = "Item Color"
        '
        'chkFIUnRecode
        '
        Me.chkFIUnRecode.AutoSize = True
        Me.chkFIUnRecode.Location = New System.Drawing.Point(180, 47)
        Me.chkFIUnRecode.Name = "chkFIUnRecode"
        Me.chkFIUnRecode.Size = New System.Drawing.Size(81, 17)
        Me.chkFIUnRecode.TabIndex = 54
        Me.chkFIUnRecode.Text = "UnRecode"
        Me.chkFIUnRecode.UseVisualStyleBackColor = True
        Me.chkFIUnRecode.Visible = False
        '
        'lsvFITagList
        '
        Me.lsvFITagList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFIAWCTag, Me.colFIVisibility, Me.colFIVISRSSI, Me.colFISeperator, Me.colFIRecoded})
        Me.lsvFITagList.Font = New System.Drawing.Font("Arial Unicode MS", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lsvFITagList.FullRowSelect = True
        Me.lsvFITagList.HideSelection = False
        Me.lsvFITagList.Location = New System.Drawing.Point(6, 213)
        Me.lsvFITagList.Name = "lsvFITagList"
        Me.lsvFITagList.Size = New System.Drawing.Size(707, 160)
        Me.lsvFITagList.TabIndex = 53
        Me.lsvFITagList.UseCompatibleStateImageBehavior = False
        Me.lsvFITagList.View = System.Windows.Forms.View.Details
        '
        'colFIAWCTag
        '
        Me.colFIAWCTag.Text = "Tag ID"
        Me.colFIAWCTag.Width = 260
        '
        'colFIVisibility
        '
        Me.colFIVisibility.Text = "Visibility"
        Me.colFIVisibility.Width = 160
        '
        'colFIVISRSSI
        '
        Me.colFIVISRSSI.Text = "VIS RSSI"
        Me.colFIVISRSSI.Width = 55
        '
        'colFISeperator
        '
        Me.colFISeperator.Width = 44
        '
        'colFIRecoded
        '
        Me.colFIRecoded.Text = "Recoded"
        Me.colFIRecoded.Width = 160
        '
        'lblPaintShiftCount
        '
        Me.lblPaintShiftCount.AutoSize = True
        Me.lblPaintShiftCount.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPaintShiftCount.Location = New System.Drawing.Point(232, 445)
        Me.lblPaintShiftCount.Name = "lblPaintShiftCount"
        Me.lblPaintShiftCount.Size = New System.Drawing.Size(195, 31)
        Me.lblPaintShiftCount.TabIndex = 52
        Me.lblPaintShiftCount.Text = "CalledDisplayed"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(69, 445)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(157, 31)
        Me.Label13.TabIndex = 51
        Me.Label13.Text = "Shift Count"
        '
        'lblPaintCountStatus
        '
        Me.lblPaintCountStatus.AutoSize = True
        Me.lblPaintCountStatus.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPaintCountStatus.Location = New System.Drawing.Point(232, 396)
        Me.lblPaintCountStatus.Name = "lblPaintCountStatus"
        Me.lblPaintCountStatus.Size = New System.Drawing.Size(204, 31)
        Me.lblPaintCountStatus.TabIndex = 50
        Me.lblPaintCountStatus.Text = "Not Started"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(54, 396)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(172, 31)
        Me.Label10.TabIndex = 49
        Me.Label10.Text = "Read Count"
        '
        'lblFIColor
        '
        Me.lblFIColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFIColor.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFIColor.Location = New System.Drawing.Point(26, 124)
        Me.lblFIColor.Name = "lblFIColor"
        Me.lblFIColor.Size = New System.Drawing.Size(361, 75)
        Me.lblFIColor.TabIndex = 43
        Me.lblFIColor.Text = "Orchid"
        Me.lblFIColor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnFIStopProduction
        '
        Me.btnFIStopProduction.BackColor = System.Drawing.Color.LightPink
        Me.btnFIStopProduction.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFIStopProduction.Location = New System.Drawing.Point(497, 97)
        Me.btnFIStopProduction.Name = "btnFIStopProduction"
        Me.btnFIStopProduction.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnFIStopProduction.Size = New System.Drawing.Size(195, 75)
        Me.btnFIStopProduction.TabIndex = 41
        Me.btnFIStopProduction.Text = "Stop"
        Me.btnFIStopProduction.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnFIStopProduction.UseVisualStyleBackColor = False
        Me.btnFIStopProduction.Visible = False
        '
        'btnFIStartProduction
        '
        Me.btnFIStartProduction.BackColor = System.Drawing.Color.LightGreen
        Me.btnFIStartProduction.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFIStartProduction.Location = New System.Drawing.Point(497, 13)
        Me.btnFIStartProduction.Name = "btnFIStartProduction"
        Me.btnFIStartProduction.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnFIStartProduction.Size = New System.Drawing.Size(195, 75)
        Me.btnFIStartProduction.TabIndex = 2
        Me.btnFIStartProduction.Text = "Start"
        Me.btnFIStartProduction.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnFIStartProduction.UseVisualStyleBackColor = False
        '
        'tbpEmployeeTag
        '
        Me.tbpEmployeeTag.Controls.Add(Me.lblEmployeeInfo)
        Me.tbpEmployeeTag.Controls.Add(Me.lblEmployeeStatus)
        Me.tbpEmployeeTag.Controls.Add(Me.btnEmployeeWriteTag)
        Me.tbpEmployeeTag.Controls.Add(Me.lblEmployeeEmployee)
        Me.tbpEmployeeTag.Location = New System.Drawing.Point(4, 5)
        Me.tbpEmployeeTag.Name = "tbpEmployeeTag"
        Me.tbpEmployeeTag.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpEmployeeTag.Size = New System.Drawing.Size(719, 550)
        Me.tbpEmployeeTag.TabIndex = 6
        Me.tbpEmployeeTag.Text = "Employee Tag"
        Me.tbpEmployeeTag.UseVisualStyleBackColor = True
        '
        'lblEmployeeInfo
        '
        Me.lblEmployeeInfo.AutoSize = True
        Me.lblEmployeeInfo.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmployeeInfo.Location = New System.Drawing.Point(61, 47)
        Me.lblEmployeeInfo.Name = "lblEmployeeInfo"
        Me.lblEmployeeInfo.Size = New System.Drawing.Size(184, 25)
        Me.lblEmployeeInfo.TabIndex = 38
        Me.lblEmployeeInfo.Text = "Initialize Employee"
        Me.lblEmployeeInfo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblEmployeeStatus
        '
        Me.lblEmployeeStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEmployeeStatus.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmployeeStatus.Location = New System.Drawing.Point(18, 235)
        Me.lblEmployeeStatus.Name = "lblEmployeeStatus"
        Me.lblEmployeeStatus.Size = New System.Drawing.Size(683, 48)
        Me.lblEmployeeStatus.TabIndex = 37
        Me.lblEmployeeStatus.Text = ""
        Me.lblEmployeeStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnEmployeeWriteTag
        '
        Me.btnEmployeeWriteTag.BackColor = System.Drawing.Color.Yellow
        Me.btnEmployeeWriteTag.Font = New System.Drawing.Font("Arial Unicode MS", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEmployeeWriteTag.Location = New System.Drawing.Point(224, 126)
        Me.btnEmployeeWriteTag.Name = "btnEmployeeWriteTag"
        Me.btnEmployeeWriteTag.Size = New System.Drawing.Size(270, 72)
        Me.btnEmployeeWriteTag.TabIndex = 36
        Me.btnEmployeeWriteTag.Text = "Write"
        Me.btnEmployeeWriteTag.UseVisualStyleBackColor = False
        '
        'lblEmployeeEmployee
        '
        Me.lblEmployeeEmployee.AutoSize = True
        Me.lblEmployeeEmployee.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmployeeEmployee.Location = New System.Drawing.Point(33, 17)
        Me.lblEmployeeEmployee.Name = "lblEmployeeEmployee"
        Me.lblEmployeeEmployee.Size = New System.Drawing.Size(113, 25)
        Me.lblEmployeeEmployee.TabIndex = 33
        Me.lblEmployeeEmployee.Text = "Employee"
        Me.lblEmployeeEmployee.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbpAisle
        '
        Me.tbpAisle.Controls.Add(Me.txtBayNumber)
        Me.tbpAisle.Controls.Add(Me.lblBayResult)
        Me.tbpAisle.Controls.Add(Me.btnBayWriteTag)
        Me.tbpAisle.Controls.Add(Me.Label16)
        Me.tbpAisle.Location = New System.Drawing.Point(4, 5)
        Me.tbpAisle.Name = "tbpAisle"
        Me.tbpAisle.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpAisle.Size = New System.Drawing.Size(719, 550)
        Me.tbpAisle.TabIndex = 7
        Me.tbpAisle.Text = "Bay Tag"
        Me.tbpAisle.UseVisualStyleBackColor = True
        '
        'txtBayNumber
        '
        Me.txtBayNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtBayNumber.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBayNumber.Location = New System.Drawing.Point(301, 47)
        Me.txtBayNumber.Name = "txtBayNumber"
        Me.txtBayNumber.Size = New System.Drawing.Size(178, 31)
        Me.txtBayNumber.TabIndex = 42
        '
        'lblBayResult
        '
        Me.lblBayResult.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBayResult.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBayResult.Location = New System.Drawing.Point(18, 234)
        Me.lblBayResult.Name = "lblBayResult"
        Me.lblBayResult.Size = New System.Drawing.Size(683, 48)
        Me.lblBayResult.TabIndex = 41
        Me.lblBayResult.Text = ""
        Me.lblBayResult.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnBayWriteTag
        '
        Me.btnBayWriteTag.BackColor = System.Drawing.Color.Yellow
        Me.btnBayWriteTag.Font = New System.Drawing.Font("Arial Unicode MS", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBayWriteTag.Location = New System.Drawing.Point(224, 125)
        Me.btnBayWriteTag.Name = "btnBayWriteTag"
        Me.btnBayWriteTag.Size = New System.Drawing.Size(270, 72)
        Me.btnBayWriteTag.TabIndex = 40
        Me.btnBayWriteTag.Text = "Write"
        Me.btnBayWriteTag.UseVisualStyleBackColor = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(240, 50)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(55, 25)
        Me.Label16.TabIndex = 39
        Me.Label16.Text = "Bay #"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbpRewrite
        '
        Me.tbpRewrite.Controls.Add(Me.lblRWCountStatus)
        Me.tbpRewrite.Controls.Add(Me.Label25)
        Me.tbpRewrite.Controls.Add(Me.lsvRWRecords)
        Me.tbpRewrite.Controls.Add(Me.pnlRWWriting)
        Me.tbpRewrite.Controls.Add(Me.lblRWMessage)
        Me.tbpRewrite.Controls.Add(Me.lblRWResult)
        Me.tbpRewrite.Controls.Add(Me.Label26)
        Me.tbpRewrite.Controls.Add(Me.btnRWStartStop)
        Me.tbpRewrite.Location = New System.Drawing.Point(4, 5)
        Me.tbpRewrite.Name = "tbpRewrite"
        Me.tbpRewrite.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpRewrite.Size = New System.Drawing.Size(719, 550)
        Me.tbpRewrite.TabIndex = 8
        Me.tbpRewrite.Text = "Rewrite"
        Me.tbpRewrite.UseVisualStyleBackColor = True
        '
        'lblRWCountStatus
        '
        Me.lblRWCountStatus.AutoSize = True
        Me.lblRWCountStatus.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRWCountStatus.Location = New System.Drawing.Point(78, 184)
        Me.lblRWCountStatus.Name = "lblRWCountStatus"
        Me.lblRWCountStatus.Size = New System.Drawing.Size(95, 16)
        Me.lblRWCountStatus.TabIndex = 66
        Me.lblRWCountStatus.Text = "Not Started"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(27, 184)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(44, 16)
        Me.Label25.TabIndex = 65
        Me.Label25.Text = "Count"
        '
        'lsvRWRecords
        '
        Me.lsvRWRecords.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lsvRWRecords.HideSelection = False
        Me.lsvRWRecords.Location = New System.Drawing.Point(23, 295)
        Me.lsvRWRecords.Name = "lsvRWRecords"
        Me.lsvRWRecords.Size = New System.Drawing.Size(673, 249)
        Me.lsvRWRecords.TabIndex = 64
        Me.lsvRWRecords.UseCompatibleStateImageBehavior = False
        Me.lsvRWRecords.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Tag ID"
        Me.ColumnHeader1.Width = 210
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Rewrite Recode Tag ID"
        Me.ColumnHeader2.Width = 210
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Status"
        Me.ColumnHeader3.Width = 228
        '
        'pnlRWWriting
        '
        Me.pnlRWWriting.Controls.Add(Me.Label27)
        Me.pnlRWWriting.Controls.Add(Me.lblRWCurrentItemNumDescription)
        Me.pnlRWWriting.Controls.Add(Me.txtRWCurrentItemNumber)
        Me.pnlRWWriting.Controls.Add(Me.txtRWQuantity)
        Me.pnlRWWriting.Controls.Add(Me.btnRWScanTag)
        Me.pnlRWWriting.Controls.Add(Me.Label22)
        Me.pnlRWWriting.Controls.Add(Me.cbRWSubstitutionCode)
        Me.pnlRWWriting.Controls.Add(Me.Label23)
        Me.pnlRWWriting.Controls.Add(Me.lblRWItemNumDescription)
        Me.pnlRWWriting.Controls.Add(Me.txtRWItemNumber)
        Me.pnlRWWriting.Controls.Add(Me.lblRWReasonCode)
        Me.pnlRWWriting.Controls.Add(Me.Label21)
        Me.pnlRWWriting.Location = New System.Drawing.Point(5, 6)
        Me.pnlRWWriting.Name = "pnlRWWriting"
        Me.pnlRWWriting.Size = New System.Drawing.Size(542, 168)
        Me.pnlRWWriting.TabIndex = 63
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(6, 10)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(131, 16)
        Me.Label27.TabIndex = 68
        Me.Label27.Text = "Current item number"
        '
        'lblRWCurrentItemNumDescription
        '
        Me.lblRWCurrentItemNumDescription.AutoSize = True
        Me.lblRWCurrentItemNumDescription.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRWCurrentItemNumDescription.Location = New System.Drawing.Point(279, 10)
        Me.lblRWCurrentItemNumDescription.Name = "lblRWCurrentItemNumDescription"
        Me.lblRWCurrentItemNumDescription.Size = New System.Drawing.Size(59, 16)
        Me.lblRWCurrentItemNumDescription.TabIndex = 70
        Me.lblRWCurrentItemNumDescription.Text = "Not Valid"
        '
        'txtRWCurrentItemNumber
        '
        Me.txtRWCurrentItemNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRWCurrentItemNumber.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRWCurrentItemNumber.Location = New System.Drawing.Point(144, 7)
        Me.txtRWCurrentItemNumber.MaxLength = 13
        Me.txtRWCurrentItemNumber.Name = "txtRWCurrentItemNumber"
        Me.txtRWCurrentItemNumber.Size = New System.Drawing.Size(129, 22)
        Me.txtRWCurrentItemNumber.TabIndex = 0
        '
        'txtRWQuantity
        '
        Me.txtRWQuantity.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRWQuantity.Location = New System.Drawing.Point(144, 103)
        Me.txtRWQuantity.MaxLength = 3
        Me.txtRWQuantity.Name = "txtRWQuantity"
        Me.txtRWQuantity.Size = New System.Drawing.Size(55, 22)
        Me.txtRWQuantity.TabIndex = 3
        '
        'btnRWScanTag
        '
        Me.btnRWScanTag.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRWScanTag.Location = New System.Drawing.Point(144, 35)
        Me.btnRWScanTag.Name = "btnRWScanTag"
        Me.btnRWScanTag.Size = New System.Drawing.Size(129, 30)
        Me.btnRWScanTag.TabIndex = 1
        Me.btnRWScanTag.Text = "Read"
        Me.btnRWScanTag.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(79, 106)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(58, 16)
        Me.Label22.TabIndex = 66
        Me.Label22.Text = "Quantity"
        '
        'cbRWSubstitutionCode
        '
        Me.cbRWSubstitutionCode.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbRWSubstitutionCode.AutoSize = True
        Me.cbRWSubstitutionCode.Location = New System.Drawing.Point(353, 134)
        Me.cbRWSubstitutionCode.Name = "cbRWSubstitutionCode"
        Me.cbRWSubstitutionCode.Size = New System.Drawing.Size(110, 23)
        Me.cbRWSubstitutionCode.TabIndex = 65
        Me.cbRWSubstitutionCode.TabStop = False
        Me.cbRWSubstitutionCode.Text = "Substitution"
        Me.cbRWSubstitutionCode.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(51, 77)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(86, 16)
        Me.Label23.TabIndex = 62
        Me.Label23.Text = "Item Number"
        '
        'lblRWItemNumDescription
        '
        Me.lblRWItemNumDescription.AutoSize = True
        Me.lblRWItemNumDescription.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRWItemNumDescription.Location = New System.Drawing.Point(279, 77)
        Me.lblRWItemNumDescription.Name = "lblRWItemNumDescription"
        Me.lblRWItemNumDescription.Size = New System.Drawing.Size(59, 16)
        Me.lblRWItemNumDescription.TabIndex = 64
        Me.lblRWItemNumDescription.Text = "Not Valid"
        '
        'txtRWItemNumber
        '
        Me.txtRWItemNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRWItemNumber.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRWItemNumber.Location = New System.Drawing.Point(144, 74)
        Me.txtRWItemNumber.MaxLength = 13
        Me.txtRWItemNumber.Name = "txtRWItemNumber"
        Me.txtRWItemNumber.Size = New System.Drawing.Size(129, 22)
        Me.txtRWItemNumber.TabIndex = 2
        '
        'lblRWReasonCode
        '
        Me.lblRWReasonCode.BackColor = System.Drawing.Color.White
        Me.lblRWReasonCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRWReasonCode.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRWReasonCode.Location = New System.Drawing.Point(144, 134)
        Me.lblRWReasonCode.Name = "lblRWReasonCode"
        Me.lblRWReasonCode.Size = New System.Drawing.Size(203, 23)
        Me.lblRWReasonCode.TabIndex = 61
        Me.lblRWReasonCode.Text = "SKxxxx"
        Me.lblRWReasonCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(43, 137)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(94, 16)
        Me.Label21.TabIndex = 60
        Me.Label21.Text = "Reason Code"
        '
        'lblRWMessage
        '
        Me.lblRWMessage.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRWMessage.Location = New System.Drawing.Point(78, 225)
        Me.lblRWMessage.Name = "lblRWMessage"
        Me.lblRWMessage.Size = New System.Drawing.Size(415, 67)
        Me.lblRWMessage.TabIndex = 41
        Me.lblRWMessage.Text = ""
        '
        'lblRWResult
        '
        Me.lblRWResult.AutoSize = True
        Me.lblRWResult.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRWResult.Location = New System.Drawing.Point(78, 205)
        Me.lblRWResult.Name = "lblRWResult"
        Me.lblRWResult.Size = New System.Drawing.Size(59, 16)
        Me.lblRWResult.TabIndex = 38
        Me.lblRWResult.Text = "Initialize"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(23, 205)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(48, 16)
        Me.Label26.TabIndex = 37
        Me.Label26.Text = "Result"
        '
        'btnRWStartStop
        '
        Me.btnRWStartStop.Font = New System.Drawing.Font("Arial Unicode MS", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRWStartStop.Location = New System.Drawing.Point(553, 6)
        Me.btnRWStartStop.Name = "btnRWStartStop"
        Me.btnRWStartStop.Size = New System.Drawing.Size(158, 58)
        Me.btnRWStartStop.TabIndex = 0
        Me.btnRWStartStop.Text = "Start"
        Me.btnRWStartStop.UseVisualStyleBackColor = True
        '
        'btnMenuRecodeTag
        '
        Me.btnMenuRecodeTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuRecodeTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuRecodeTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuRecodeTag.Location = New System.Drawing.Point(3, 3)
        Me.btnMenuRecodeTag.Name = "btnMenuRecodeTag"
        Me.btnMenuRecodeTag.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuRecodeTag.TabIndex = 0
        Me.btnMenuRecodeTag.Tag = "Recode"
        Me.btnMenuRecodeTag.Text = "Recode Tag"
        Me.btnMenuRecodeTag.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuRewrite, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuBayTag, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuEmployeeTag, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuPaintedRecode, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuReadTag, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuRepairTag, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuInitTag, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuKillTag, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenuRecodeTag, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 13)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 9
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(153, 433)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'btnMenuRewrite
        '
        Me.btnMenuRewrite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuRewrite.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuRewrite.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuRewrite.Location = New System.Drawing.Point(3, 99)
        Me.btnMenuRewrite.Name = "btnMenuRewrite"
        Me.btnMenuRewrite.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuRewrite.TabIndex = 2
        Me.btnMenuRewrite.Tag = "RewriteTag"
        Me.btnMenuRewrite.Text = "Rewrite"
        Me.btnMenuRewrite.UseVisualStyleBackColor = True
        '
        'btnMenuBayTag
        '
        Me.btnMenuBayTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuBayTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuBayTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuBayTag.Location = New System.Drawing.Point(3, 387)
        Me.btnMenuBayTag.Name = "btnMenuBayTag"
        Me.btnMenuBayTag.Size = New System.Drawing.Size(147, 43)
        Me.btnMenuBayTag.TabIndex = 8
        Me.btnMenuBayTag.Tag = "BayTagInit"
        Me.btnMenuBayTag.Text = "Bay Tag"
        Me.btnMenuBayTag.UseVisualStyleBackColor = True
        '
        'btnMenuEmployeeTag
        '
        Me.btnMenuEmployeeTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuEmployeeTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuEmployeeTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuEmployeeTag.Location = New System.Drawing.Point(3, 339)
        Me.btnMenuEmployeeTag.Name = "btnMenuEmployeeTag"
        Me.btnMenuEmployeeTag.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuEmployeeTag.TabIndex = 7
        Me.btnMenuEmployeeTag.Tag = "EmployeeTagInit"
        Me.btnMenuEmployeeTag.Text = "Employee Tag"
        Me.btnMenuEmployeeTag.UseVisualStyleBackColor = True
        '
        'btnMenuPaintedRecode
        '
        Me.btnMenuPaintedRecode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuPaintedRecode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuPaintedRecode.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuPaintedRecode.Location = New System.Drawing.Point(3, 291)
        Me.btnMenuPaintedRecode.Name = "btnMenuPaintedRecode"
        Me.btnMenuPaintedRecode.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuPaintedRecode.TabIndex = 6
        Me.btnMenuPaintedRecode.Tag = "PaintRecode"
        Me.btnMenuPaintedRecode.Text = "Painted Recode"
        Me.btnMenuPaintedRecode.UseVisualStyleBackColor = True
        '
        'btnMenuReadTag
        '
        Me.btnMenuReadTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuReadTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuReadTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuReadTag.Location = New System.Drawing.Point(3, 147)
        Me.btnMenuReadTag.Name = "btnMenuReadTag"
        Me.btnMenuReadTag.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuReadTag.TabIndex = 3
        Me.btnMenuReadTag.Tag = "ReadTag"
        Me.btnMenuReadTag.Text = "Read"
        Me.btnMenuReadTag.UseVisualStyleBackColor = True
        '
        'btnMenuRepairTag
        '
        Me.btnMenuRepairTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuRepairTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuRepairTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuRepairTag.Location = New System.Drawing.Point(3, 195)
        Me.btnMenuRepairTag.Name = "btnMenuRepairTag"
        Me.btnMenuRepairTag.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuRepairTag.TabIndex = 4
        Me.btnMenuRepairTag.Tag = "RepairTag"
        Me.btnMenuRepairTag.Text = "Repair Tag"
        Me.btnMenuRepairTag.UseVisualStyleBackColor = True
        '
        'btnMenuInitTag
        '
        Me.btnMenuInitTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuInitTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuInitTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuInitTag.Location = New System.Drawing.Point(3, 51)
        Me.btnMenuInitTag.Name = "btnMenuInitTag"
        Me.btnMenuInitTag.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuInitTag.TabIndex = 1
        Me.btnMenuInitTag.Tag = "InitializeTag"
        Me.btnMenuInitTag.Text = "Initialize Tag"
        Me.btnMenuInitTag.UseVisualStyleBackColor = True
        '
        'btnMenuKillTag
        '
        Me.btnMenuKillTag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenuKillTag.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuKillTag.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuKillTag.Location = New System.Drawing.Point(3, 243)
        Me.btnMenuKillTag.Name = "btnMenuKillTag"
        Me.btnMenuKillTag.Size = New System.Drawing.Size(147, 42)
        Me.btnMenuKillTag.TabIndex = 5
        Me.btnMenuKillTag.Tag = "Kill"
        Me.btnMenuKillTag.Text = "Kill Tag"
        Me.btnMenuKillTag.UseVisualStyleBackColor = True
        '
        'btnLogOut
        '
        Me.btnLogOut.BackColor = System.Drawing.Color.LightPink
        Me.btnLogOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLogOut.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLogOut.Location = New System.Drawing.Point(6, 453)
        Me.btnLogOut.Name = "btnLogOut"
        Me.btnLogOut.Size = New System.Drawing.Size(147, 42)
        Me.btnLogOut.TabIndex = 6
        Me.btnLogOut.Text = "Log Out"
        Me.btnLogOut.UseVisualStyleBackColor = False
        '
        'pnlLogIn
        '
        Me.pnlLogIn.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlLogIn.Controls.Add(Me.Label2)
        Me.pnlLogIn.Location = New System.Drawing.Point(0, 9)
        Me.pnlLogIn.Name = "pnlLogIn"
        Me.pnlLogIn.Size = New System.Drawing.Size(894, 562)
        Me.pnlLogIn.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Font = New System.Drawing.Font("Arial Unicode MS", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 127)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(888, 273)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Please Log In"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(10, 504)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(132, 54)
        Me.lblUser.TabIndex = 8
        Me.lblUser.Text = "Current user JSmith"
        '
        'llbHelp
        '
        Me.llbHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llbHelp.Image = My.Resources.Resources.help2
        Me.llbHelp.Location = New System.Drawing.Point(705, 584)
        Me.llbHelp.Name = "llbHelp"
        Me.llbHelp.Size = New System.Drawing.Size(32, 32)
        Me.llbHelp.TabIndex = 44
        '
        'cmsMenu
        '
        Me.cmsMenu.Font = New System.Drawing.Font("Arial Unicode MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.mnuSep2, Me.LogInToolStripMenuItem, Me.ToolStripMenuItem1, Me.mnuExit})
        Me.cmsMenu.Name = "cmsMenu"
        Me.cmsMenu.Size = New System.Drawing.Size(206, 142)
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(205, 42)
        Me.mnuOptions.Text = "Options"
        '
        'mnuSep2
        '
        Me.mnuSep2.Name = "mnuSep2"
        Me.mnuSep2.Size = New System.Drawing.Size(202, 6)
        '
        'LogInToolStripMenuItem
        '
        Me.LogInToolStripMenuItem.Name = "LogInToolStripMenuItem"
        Me.LogInToolStripMenuItem.Size = New System.Drawing.Size(205, 42)
        Me.LogInToolStripMenuItem.Text = "Log Out"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(202, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(205, 42)
        Me.mnuExit.Text = "Exit"
        '
        'lblTagInitDisabled
        '
        Me.lblTagInitDisabled.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTagInitDisabled.BackColor = System.Drawing.Color.Red
        Me.lblTagInitDisabled.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTagInitDisabled.Font = New System.Drawing.Font("Arial Unicode MS", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTagInitDisabled.ForeColor = System.Drawing.Color.White
        Me.lblTagInitDisabled.Location = New System.Drawing.Point(6, 579)
        Me.lblTagInitDisabled.Name = "lblTagInitDisabled"
        Me.lblTagInitDisabled.Size = New System.Drawing.Size(693, 43)
        Me.lblTagInitDisabled.TabIndex = 41
        Me.lblTagInitDisabled.Text = "Testings"
        Me.lblTagInitDisabled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTagInitDisabled.Visible = False
        '
        'btnMenu
        '
        Me.btnMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenu.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnMenu.Font = New System.Drawing.Font("Arial Unicode MS", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenu.Image = CType(resources.GetObject("btnMenu.Image"), System.Drawing.Image)
        Me.btnMenu.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMenu.Location = New System.Drawing.Point(743, 579)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnMenu.Size = New System.Drawing.Size(139, 43)
        Me.btnMenu.TabIndex = 24
        Me.btnMenu.Text = "Menu"
        Me.btnMenu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMenu.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMenu.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(894, 649)
        Me.Controls.Add(Me.llbHelp)
        Me.Controls.Add(Me.lblTagInitDisabled)
        Me.Controls.Add(Me.btnMenu)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.tbcModes)
        Me.Controls.Add(Me.lblSeparator2)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.btnLogOut)
        Me.Controls.Add(Me.pnlLogIn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(910, 687)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Recoding Station"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.tbcModes.ResumeLayout(False)
        Me.tbpRecodeTags.ResumeLayout(False)
        Me.tbpRecodeTags.PerformLayout()
        Me.pnlRecodeConfig.ResumeLayout(False)
        Me.pnlRecodeConfig.PerformLayout()
        Me.tbpKillTags.ResumeLayout(False)
        Me.tbpKillTags.PerformLayout()
        CType(Me.dgvTags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpTagInitializing.ResumeLayout(False)
        Me.tbpTagInitializing.PerformLayout()
        Me.pnlInitConfig.ResumeLayout(False)
        Me.pnlInitConfig.PerformLayout()
        Me.tbpRepairTags.ResumeLayout(False)
        Me.tbpRepairTags.PerformLayout()
        Me.tbpReadTags.ResumeLayout(False)
        Me.tbpReadTags.PerformLayout()
        Me.tbpPaintedRecode.ResumeLayout(False)
        Me.tbpPaintedRecode.PerformLayout()
        Me.pnlPaintConfig.ResumeLayout(False)
        Me.pnlPaintConfig.PerformLayout()
        Me.tbpEmployeeTag.ResumeLayout(False)
        Me.tbpEmployeeTag.PerformLayout()
        Me.tbpAisle.ResumeLayout(False)
        Me.tbpAisle.PerformLayout()
        Me.tbpRewrite.ResumeLayout(False)
        Me.tbpRewrite.PerformLayout()
        Me.pnlRWWriting.ResumeLayout(False)
        Me.pnlRWWriting.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlLogIn.ResumeLayout(False)
        Me.cmsMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
