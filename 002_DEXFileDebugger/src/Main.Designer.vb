<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.Txt = New System.Windows.Forms.RichTextBox
        Me.DGErr = New System.Windows.Forms.DataGridView
        Me.Line = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.EMSG = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.LblErr = New System.Windows.Forms.Label
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.MuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.MuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.MuRec = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.MuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.LblSrc = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblPath = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblVerLbl = New System.Windows.Forms.ToolStripStatusLabel
        Me.LblVersion = New System.Windows.Forms.ToolStripStatusLabel
        Me.PB = New System.Windows.Forms.ToolStripProgressBar
        Me.LblLoading = New System.Windows.Forms.ToolStripStatusLabel
        Me.OpenFileBox = New System.Windows.Forms.OpenFileDialog
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DGErr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Txt)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DGErr)
        Me.SplitContainer1.Panel2.Controls.Add(Me.LblErr)
        Me.SplitContainer1.Size = New System.Drawing.Size(472, 303)
        Me.SplitContainer1.SplitterDistance = 189
        Me.SplitContainer1.TabIndex = 0
        '
        'Txt
        '
        Me.Txt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Txt.HideSelection = False
        Me.Txt.Location = New System.Drawing.Point(0, 0)
        Me.Txt.Name = "Txt"
        Me.Txt.ReadOnly = True
        Me.Txt.Size = New System.Drawing.Size(472, 189)
        Me.Txt.TabIndex = 0
        Me.Txt.Text = ""
        Me.Txt.WordWrap = False
        '
        'DGErr
        '
        Me.DGErr.AllowUserToAddRows = False
        Me.DGErr.AllowUserToDeleteRows = False
        Me.DGErr.AllowUserToResizeColumns = False
        Me.DGErr.AllowUserToResizeRows = False
        Me.DGErr.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGErr.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Line, Me.EMSG})
        Me.DGErr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGErr.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGErr.Location = New System.Drawing.Point(0, 13)
        Me.DGErr.MultiSelect = False
        Me.DGErr.Name = "DGErr"
        Me.DGErr.ReadOnly = True
        Me.DGErr.RowHeadersVisible = False
        Me.DGErr.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGErr.Size = New System.Drawing.Size(472, 97)
        Me.DGErr.TabIndex = 2
        '
        'Line
        '
        Me.Line.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Line.DataPropertyName = "Line"
        Me.Line.HeaderText = "LN#"
        Me.Line.Name = "Line"
        Me.Line.ReadOnly = True
        Me.Line.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Line.Width = 34
        '
        'EMSG
        '
        Me.EMSG.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.EMSG.DataPropertyName = "Msg"
        Me.EMSG.HeaderText = "Error"
        Me.EMSG.Name = "EMSG"
        Me.EMSG.ReadOnly = True
        Me.EMSG.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'LblErr
        '
        Me.LblErr.AutoSize = True
        Me.LblErr.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblErr.Location = New System.Drawing.Point(0, 0)
        Me.LblErr.Name = "LblErr"
        Me.LblErr.Size = New System.Drawing.Size(103, 13)
        Me.LblErr.TabIndex = 1
        Me.LblErr.Text = "File Errors Detected:"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MuFile})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(472, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MuFile
        '
        Me.MuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MuOpen, Me.MuRec, Me.ToolStripMenuItem1, Me.MuExit})
        Me.MuFile.Name = "MuFile"
        Me.MuFile.Size = New System.Drawing.Size(35, 20)
        Me.MuFile.Text = "&File"
        '
        'MuOpen
        '
        Me.MuOpen.Image = Global.DEXFileDebugger.My.Resources.Resources.openHS
        Me.MuOpen.Name = "MuOpen"
        Me.MuOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.MuOpen.Size = New System.Drawing.Size(192, 22)
        Me.MuOpen.Text = "&Open Dex File"
        '
        'MuRec
        '
        Me.MuRec.Image = Global.DEXFileDebugger.My.Resources.Resources.openfileshs
        Me.MuRec.Name = "MuRec"
        Me.MuRec.Size = New System.Drawing.Size(192, 22)
        Me.MuRec.Text = "&Recent Files"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(189, 6)
        '
        'MuExit
        '
        Me.MuExit.Image = Global.DEXFileDebugger.My.Resources.Resources.BreakpointHS
        Me.MuExit.Name = "MuExit"
        Me.MuExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.MuExit.Size = New System.Drawing.Size(192, 22)
        Me.MuExit.Text = "E&xit"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LblSrc, Me.LblPath, Me.LblVerLbl, Me.LblVersion, Me.PB, Me.LblLoading})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 327)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(472, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'LblSrc
        '
        Me.LblSrc.Name = "LblSrc"
        Me.LblSrc.Size = New System.Drawing.Size(31, 17)
        Me.LblSrc.Text = "SRC:"
        '
        'LblPath
        '
        Me.LblPath.AutoToolTip = True
        Me.LblPath.Name = "LblPath"
        Me.LblPath.Size = New System.Drawing.Size(120, 17)
        Me.LblPath.Spring = True
        Me.LblPath.Text = "ToolStripStatusLabel2"
        Me.LblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblVerLbl
        '
        Me.LblVerLbl.Name = "LblVerLbl"
        Me.LblVerLbl.Size = New System.Drawing.Size(68, 17)
        Me.LblVerLbl.Text = "DEX Version:"
        '
        'LblVersion
        '
        Me.LblVersion.Name = "LblVersion"
        Me.LblVersion.Size = New System.Drawing.Size(63, 17)
        Me.LblVersion.Text = "004010UCS"
        '
        'PB
        '
        Me.PB.AutoSize = False
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(100, 16)
        Me.PB.Step = 1
        Me.PB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'LblLoading
        '
        Me.LblLoading.Name = "LblLoading"
        Me.LblLoading.Size = New System.Drawing.Size(73, 17)
        Me.LblLoading.Text = "Testing File..."
        '
        'OpenFileBox
        '
        Me.OpenFileBox.DefaultExt = "894"
        Me.OpenFileBox.Filter = "DEX Invoice File|*.894|Dex Adjustment File|*.895|Dex Files|*.894;*.895|All Files" & _
            "|*.*"
        Me.OpenFileBox.FilterIndex = 3
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 349)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.Text = "Dex File Debugger"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DGErr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Txt As System.Windows.Forms.RichTextBox
    Friend WithEvents LblErr As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents MuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Protected WithEvents LblSrc As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents LblPath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LblVerLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LblVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OpenFileBox As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MuRec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DGErr As System.Windows.Forms.DataGridView
    Friend WithEvents PB As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents LblLoading As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LineDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MessageDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Line As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EMSG As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
