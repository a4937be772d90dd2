<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.Tabs = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer
        Me.DGHead = New System.Windows.Forms.DataGridView
        Me.DGCNum = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCCredit = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.DGCDate = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCStatus = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCAdj = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCCheck = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label1 = New System.Windows.Forms.Label
        Me.DGDetail = New System.Windows.Forms.DataGridView
        Me.DGCIndex = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCUPC = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DCGDesc = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCQty = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCUOM = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCCost = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCPack = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label2 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.DGRecords = New System.Windows.Forms.DataGridView
        Me.DGCRRecNum = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCRSeq = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCRDate = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCRType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DGCRCredit = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.DGCRRec = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.TxtRecord = New System.Windows.Forms.TextBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.LBFiles = New System.Windows.Forms.ListBox
        Me.TxtFileInfo = New System.Windows.Forms.TextBox
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblPath = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblInvCnt = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblRecCnt = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblFileCnt = New System.Windows.Forms.ToolStripStatusLabel
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewSessionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenFileBox = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileBox = New System.Windows.Forms.SaveFileDialog
        Me.Tabs.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.DGHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.DGRecords, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.TabPage1)
        Me.Tabs.Controls.Add(Me.TabPage2)
        Me.Tabs.Controls.Add(Me.TabPage3)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Location = New System.Drawing.Point(0, 24)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(292, 227)
        Me.Tabs.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.SplitContainer3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(284, 201)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Invoices"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.DGHead)
        Me.SplitContainer3.Panel1.Controls.Add(Me.Label1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.DGDetail)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Label2)
        Me.SplitContainer3.Size = New System.Drawing.Size(278, 195)
        Me.SplitContainer3.SplitterDistance = 92
        Me.SplitContainer3.TabIndex = 0
        '
        'DGHead
        '
        Me.DGHead.AllowUserToAddRows = False
        Me.DGHead.AllowUserToDeleteRows = False
        Me.DGHead.AllowUserToResizeColumns = False
        Me.DGHead.AllowUserToResizeRows = False
        Me.DGHead.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGHead.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGCNum, Me.DGCCredit, Me.DGCDate, Me.DGCStatus, Me.DGCAdj, Me.DGCCheck})
        Me.DGHead.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGHead.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGHead.Location = New System.Drawing.Point(0, 13)
        Me.DGHead.MultiSelect = False
        Me.DGHead.Name = "DGHead"
        Me.DGHead.ReadOnly = True
        Me.DGHead.RowHeadersVisible = False
        Me.DGHead.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGHead.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGHead.Size = New System.Drawing.Size(278, 79)
        Me.DGHead.TabIndex = 1
        '
        'DGCNum
        '
        Me.DGCNum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCNum.DataPropertyName = "RecNum"
        Me.DGCNum.HeaderText = "Invoice #"
        Me.DGCNum.Name = "DGCNum"
        Me.DGCNum.ReadOnly = True
        Me.DGCNum.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCNum.Width = 77
        '
        'DGCCredit
        '
        Me.DGCCredit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCCredit.DataPropertyName = "IsCredit"
        Me.DGCCredit.FalseValue = "No"
        Me.DGCCredit.HeaderText = "Credit"
        Me.DGCCredit.Name = "DGCCredit"
        Me.DGCCredit.ReadOnly = True
        Me.DGCCredit.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCCredit.TrueValue = "Yes"
        Me.DGCCredit.Width = 40
        '
        'DGCDate
        '
        Me.DGCDate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCDate.DataPropertyName = "Date"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.Format = "d"
        Me.DGCDate.DefaultCellStyle = DataGridViewCellStyle1
        Me.DGCDate.HeaderText = "Date"
        Me.DGCDate.Name = "DGCDate"
        Me.DGCDate.ReadOnly = True
        Me.DGCDate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCDate.Width = 55
        '
        'DGCStatus
        '
        Me.DGCStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCStatus.DataPropertyName = "StatusText"
        Me.DGCStatus.HeaderText = "Status"
        Me.DGCStatus.Name = "DGCStatus"
        Me.DGCStatus.ReadOnly = True
        Me.DGCStatus.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCStatus.Width = 62
        '
        'DGCAdj
        '
        Me.DGCAdj.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCAdj.DataPropertyName = "LastAdj"
        Me.DGCAdj.HeaderText = "Adjust #"
        Me.DGCAdj.Name = "DGCAdj"
        Me.DGCAdj.ReadOnly = True
        Me.DGCAdj.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCAdj.Width = 71
        '
        'DGCCheck
        '
        Me.DGCCheck.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCCheck.DataPropertyName = "LastCheckValue"
        Me.DGCCheck.HeaderText = "Check"
        Me.DGCCheck.Name = "DGCCheck"
        Me.DGCCheck.ReadOnly = True
        Me.DGCCheck.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCCheck.Width = 63
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(278, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Invoice Header:"
        '
        'DGDetail
        '
        Me.DGDetail.AllowUserToAddRows = False
        Me.DGDetail.AllowUserToDeleteRows = False
        Me.DGDetail.AllowUserToResizeColumns = False
        Me.DGDetail.AllowUserToResizeRows = False
        Me.DGDetail.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGDetail.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGCIndex, Me.DGCUPC, Me.DCGDesc, Me.DGCQty, Me.DGCUOM, Me.DGCCost, Me.DGCPack})
        Me.DGDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGDetail.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGDetail.Location = New System.Drawing.Point(0, 13)
        Me.DGDetail.MultiSelect = False
        Me.DGDetail.Name = "DGDetail"
        Me.DGDetail.ReadOnly = True
        Me.DGDetail.RowHeadersVisible = False
        Me.DGDetail.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGDetail.Size = New System.Drawing.Size(278, 86)
        Me.DGDetail.TabIndex = 2
        '
        'DGCIndex
        '
        Me.DGCIndex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCIndex.DataPropertyName = "Index"
        Me.DGCIndex.HeaderText = "Index"
        Me.DGCIndex.Name = "DGCIndex"
        Me.DGCIndex.ReadOnly = True
        Me.DGCIndex.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCIndex.Width = 58
        '
        'DGCUPC
        '
        Me.DGCUPC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCUPC.DataPropertyName = "UPC"
        Me.DGCUPC.HeaderText = "UPC"
        Me.DGCUPC.Name = "DGCUPC"
        Me.DGCUPC.ReadOnly = True
        Me.DGCUPC.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCUPC.Width = 54
        '
        'DCGDesc
        '
        Me.DCGDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DCGDesc.DataPropertyName = "Description"
        Me.DCGDesc.HeaderText = "Description"
        Me.DCGDesc.Name = "DCGDesc"
        Me.DCGDesc.ReadOnly = True
        Me.DCGDesc.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DCGDesc.Width = 85
        '
        'DGCQty
        '
        Me.DGCQty.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCQty.DataPropertyName = "Qty"
        Me.DGCQty.HeaderText = "Qty"
        Me.DGCQty.Name = "DGCQty"
        Me.DGCQty.ReadOnly = True
        Me.DGCQty.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCQty.Width = 48
        '
        'DGCUOM
        '
        Me.DGCUOM.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCUOM.DataPropertyName = "UOM"
        Me.DGCUOM.HeaderText = "UOM"
        Me.DGCUOM.Name = "DGCUOM"
        Me.DGCUOM.ReadOnly = True
        Me.DGCUOM.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCUOM.Width = 57
        '
        'DGCCost
        '
        Me.DGCCost.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCCost.DataPropertyName = "Cost"
        DataGridViewCellStyle2.Format = "C2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.DGCCost.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGCCost.HeaderText = "Cost"
        Me.DGCCost.Name = "DGCCost"
        Me.DGCCost.ReadOnly = True
        Me.DGCCost.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCCost.Width = 53
        '
        'DGCPack
        '
        Me.DGCPack.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCPack.DataPropertyName = "Pack"
        Me.DGCPack.HeaderText = "Pack"
        Me.DGCPack.Name = "DGCPack"
        Me.DGCPack.ReadOnly = True
        Me.DGCPack.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCPack.Width = 57
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(278, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Invoice Details:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.SplitContainer2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(284, 201)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Records"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.DGRecords)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TxtRecord)
        Me.SplitContainer2.Size = New System.Drawing.Size(278, 195)
        Me.SplitContainer2.SplitterDistance = 92
        Me.SplitContainer2.TabIndex = 0
        '
        'DGRecords
        '
        Me.DGRecords.AllowUserToAddRows = False
        Me.DGRecords.AllowUserToDeleteRows = False
        Me.DGRecords.AllowUserToResizeColumns = False
        Me.DGRecords.AllowUserToResizeRows = False
        Me.DGRecords.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGRecords.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGCRRecNum, Me.DGCRSeq, Me.DGCRDate, Me.DGCRType, Me.DGCRCredit, Me.DGCRRec})
        Me.DGRecords.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGRecords.Location = New System.Drawing.Point(0, 0)
        Me.DGRecords.MultiSelect = False
        Me.DGRecords.Name = "DGRecords"
        Me.DGRecords.ReadOnly = True
        Me.DGRecords.RowHeadersVisible = False
        Me.DGRecords.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGRecords.Size = New System.Drawing.Size(278, 92)
        Me.DGRecords.TabIndex = 0
        '
        'DGCRRecNum
        '
        Me.DGCRRecNum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCRRecNum.DataPropertyName = "RecNum"
        Me.DGCRRecNum.HeaderText = "Invoice #"
        Me.DGCRRecNum.Name = "DGCRRecNum"
        Me.DGCRRecNum.ReadOnly = True
        Me.DGCRRecNum.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCRRecNum.Width = 77
        '
        'DGCRSeq
        '
        Me.DGCRSeq.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCRSeq.DataPropertyName = "Sequence"
        Me.DGCRSeq.HeaderText = "Sequence"
        Me.DGCRSeq.Name = "DGCRSeq"
        Me.DGCRSeq.ReadOnly = True
        Me.DGCRSeq.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCRSeq.Width = 81
        '
        'DGCRDate
        '
        Me.DGCRDate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCRDate.DataPropertyName = "FixedDate"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.Format = "d"
        DataGridViewCellStyle3.NullValue = "[No Date]"
        Me.DGCRDate.DefaultCellStyle = DataGridViewCellStyle3
        Me.DGCRDate.HeaderText = "Date"
        Me.DGCRDate.Name = "DGCRDate"
        Me.DGCRDate.ReadOnly = True
        Me.DGCRDate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCRDate.Width = 55
        '
        'DGCRType
        '
        Me.DGCRType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCRType.DataPropertyName = "SetID"
        Me.DGCRType.HeaderText = "Type"
        Me.DGCRType.Name = "DGCRType"
        Me.DGCRType.ReadOnly = True
        Me.DGCRType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCRType.Width = 56
        '
        'DGCRCredit
        '
        Me.DGCRCredit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCRCredit.DataPropertyName = "IsCredit"
        Me.DGCRCredit.FalseValue = "No"
        Me.DGCRCredit.HeaderText = "Credit"
        Me.DGCRCredit.Name = "DGCRCredit"
        Me.DGCRCredit.ReadOnly = True
        Me.DGCRCredit.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCRCredit.TrueValue = "Yes"
        Me.DGCRCredit.Width = 40
        '
        'DGCRRec
        '
        Me.DGCRRec.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGCRRec.DataPropertyName = "IsReceiver"
        Me.DGCRRec.FalseValue = "No"
        Me.DGCRRec.HeaderText = "Receiver"
        Me.DGCRRec.Name = "DGCRRec"
        Me.DGCRRec.ReadOnly = True
        Me.DGCRRec.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCRRec.TrueValue = "Yes"
        Me.DGCRRec.Width = 56
        '
        'TxtRecord
        '
        Me.TxtRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtRecord.Location = New System.Drawing.Point(0, 0)
        Me.TxtRecord.Multiline = True
        Me.TxtRecord.Name = "TxtRecord"
        Me.TxtRecord.ReadOnly = True
        Me.TxtRecord.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtRecord.Size = New System.Drawing.Size(278, 99)
        Me.TxtRecord.TabIndex = 1
        Me.TxtRecord.WordWrap = False
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.SplitContainer1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(284, 201)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Files"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.LBFiles)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TxtFileInfo)
        Me.SplitContainer1.Size = New System.Drawing.Size(278, 195)
        Me.SplitContainer1.SplitterDistance = 104
        Me.SplitContainer1.TabIndex = 0
        '
        'LBFiles
        '
        Me.LBFiles.DisplayMember = "FullName"
        Me.LBFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LBFiles.FormattingEnabled = True
        Me.LBFiles.Location = New System.Drawing.Point(0, 0)
        Me.LBFiles.Name = "LBFiles"
        Me.LBFiles.Size = New System.Drawing.Size(104, 186)
        Me.LBFiles.TabIndex = 0
        Me.LBFiles.ValueMember = "FullName"
        '
        'TxtFileInfo
        '
        Me.TxtFileInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtFileInfo.Location = New System.Drawing.Point(0, 0)
        Me.TxtFileInfo.Multiline = True
        Me.TxtFileInfo.Name = "TxtFileInfo"
        Me.TxtFileInfo.ReadOnly = True
        Me.TxtFileInfo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtFileInfo.Size = New System.Drawing.Size(170, 195)
        Me.TxtFileInfo.TabIndex = 0
        Me.TxtFileInfo.WordWrap = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.LblPath, Me.LblInvCnt, Me.LblRecCnt, Me.LblFileCnt})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 251)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(292, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(31, 17)
        Me.ToolStripStatusLabel1.Text = "SRC:"
        '
        'LblPath
        '
        Me.LblPath.AutoToolTip = True
        Me.LblPath.Name = "LblPath"
        Me.LblPath.Size = New System.Drawing.Size(157, 17)
        Me.LblPath.Spring = True
        Me.LblPath.Text = "ToolStripStatusLabel2"
        Me.LblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblInvCnt
        '
        Me.LblInvCnt.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.LblInvCnt.Name = "LblInvCnt"
        Me.LblInvCnt.Size = New System.Drawing.Size(28, 17)
        Me.LblInvCnt.Text = "I: 0"
        '
        'LblRecCnt
        '
        Me.LblRecCnt.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.LblRecCnt.Name = "LblRecCnt"
        Me.LblRecCnt.Size = New System.Drawing.Size(31, 17)
        Me.LblRecCnt.Text = "R: 0"
        '
        'LblFileCnt
        '
        Me.LblFileCnt.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.LblFileCnt.Name = "LblFileCnt"
        Me.LblFileCnt.Size = New System.Drawing.Size(30, 17)
        Me.LblFileCnt.Text = "F: 0"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(292, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "Mu"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewSessionToolStripMenuItem, Me.ExportToolStripMenuItem, Me.ToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewSessionToolStripMenuItem
        '
        Me.NewSessionToolStripMenuItem.Image = My.Resources.Resources.openfileshs
        Me.NewSessionToolStripMenuItem.Name = "NewSessionToolStripMenuItem"
        Me.NewSessionToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.NewSessionToolStripMenuItem.Text = "Load &New Session"
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.Image = My.Resources.Resources.saveHS
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.ExportToolStripMenuItem.Text = "&Export"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(168, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Image = My.Resources.Resources.BreakpointHS
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'OpenFileBox
        '
        Me.OpenFileBox.DefaultExt = "894"
        Me.OpenFileBox.Filter = "DEX Invoice File|*.894|Dex Adjustment File|*.895|Dex Files|*.894;*.895|All Files|" & _
            "*.*"
        Me.OpenFileBox.FilterIndex = 3
        '
        'SaveFileBox
        '
        Me.SaveFileBox.AddExtension = False
        Me.SaveFileBox.Filter = "XML File (*.xml)|*xml|Tab Delimited Text (*.txt)|*.txt|All Files|*.*"
        Me.SaveFileBox.SupportMultiDottedExtensions = True
        Me.SaveFileBox.Title = "Export Invoices"
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.Text = "Dex File Viewer"
        Me.Tabs.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        CType(Me.DGHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.DGRecords, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewSessionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents LBFiles As System.Windows.Forms.ListBox
    Friend WithEvents TxtFileInfo As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileBox As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents DGRecords As System.Windows.Forms.DataGridView
    Friend WithEvents TxtRecord As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents NumDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SequenceDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DateDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TypeDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IsCreditDataGridViewCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsReceiverDataGridViewCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGHead As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents IndexDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UPCDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents QtyDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UOMDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CostDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PackDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NumDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IsCreditDataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DateDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AdjCountDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LastCheckDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileBox As System.Windows.Forms.SaveFileDialog
    Protected WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents LblPath As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents LblInvCnt As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents LblRecCnt As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents LblFileCnt As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents DGDetail As System.Windows.Forms.DataGridView
    Friend WithEvents DGCNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCCredit As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGCDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCAdj As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCCheck As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCIndex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCUPC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DCGDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCUOM As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCCost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCPack As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCRRecNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCRSeq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCRDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCRType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGCRCredit As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGCRRec As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
