<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StatusForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StatusForm))
        Me.BtOk = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LblPath = New System.Windows.Forms.Label
        Me.BtBrowse = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.LblStatus = New System.Windows.Forms.Label
        Me.PB = New System.Windows.Forms.PictureBox
        Me.BrowseBox = New System.Windows.Forms.FolderBrowserDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.nudDelay = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtOk
        '
        Me.BtOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtOk.Image = Global.AutoAdjusterServiceController.My.Resources.Resources.ExitDoor
        Me.BtOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtOk.Location = New System.Drawing.Point(304, 145)
        Me.BtOk.Name = "BtOk"
        Me.BtOk.Size = New System.Drawing.Size(121, 24)
        Me.BtOk.TabIndex = 1
        Me.BtOk.Text = "&Ok"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LblPath)
        Me.GroupBox1.Controls.Add(Me.BtBrowse)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 96)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(413, 43)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Input Path:"
        '
        'LblPath
        '
        Me.LblPath.AutoEllipsis = True
        Me.LblPath.Location = New System.Drawing.Point(9, 16)
        Me.LblPath.Name = "LblPath"
        Me.LblPath.Size = New System.Drawing.Size(274, 21)
        Me.LblPath.TabIndex = 3
        Me.LblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtBrowse
        '
        Me.BtBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtBrowse.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtBrowse.Image = Global.AutoAdjusterServiceController.My.Resources.Resources.OPENFOLD
        Me.BtBrowse.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtBrowse.Location = New System.Drawing.Point(292, 13)
        Me.BtBrowse.Name = "BtBrowse"
        Me.BtBrowse.Size = New System.Drawing.Size(115, 24)
        Me.BtBrowse.TabIndex = 2
        Me.BtBrowse.Text = "&Browse"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LblStatus)
        Me.GroupBox2.Controls.Add(Me.PB)
        Me.GroupBox2.Location = New System.Drawing.Point(14, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(411, 84)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Status:"
        '
        'LblStatus
        '
        Me.LblStatus.Location = New System.Drawing.Point(76, 16)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(329, 62)
        Me.LblStatus.TabIndex = 1
        Me.LblStatus.Text = "Status"
        Me.LblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PB
        '
        Me.PB.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PB.Location = New System.Drawing.Point(6, 14)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(64, 64)
        Me.PB.TabIndex = 0
        Me.PB.TabStop = False
        '
        'BrowseBox
        '
        Me.BrowseBox.Description = "Select Input Folder"
        Me.BrowseBox.RootFolder = System.Environment.SpecialFolder.CommonApplicationData
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 151)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Delay Between Checks: "
        '
        'nudDelay
        '
        Me.nudDelay.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudDelay.Location = New System.Drawing.Point(137, 149)
        Me.nudDelay.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudDelay.Minimum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudDelay.Name = "nudDelay"
        Me.nudDelay.Size = New System.Drawing.Size(85, 20)
        Me.nudDelay.TabIndex = 5
        Me.nudDelay.Value = New Decimal(New Integer() {5000, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(229, 155)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "ms"
        '
        'StatusForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 181)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nudDelay)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BtOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StatusForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "AutoAdjuster Status"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.PB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtOk As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BtBrowse As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents PB As System.Windows.Forms.PictureBox
    Friend WithEvents LblPath As System.Windows.Forms.Label
    Friend WithEvents BrowseBox As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
