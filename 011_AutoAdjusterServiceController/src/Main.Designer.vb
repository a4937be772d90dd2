<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Control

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.SC = New System.ServiceProcess.ServiceController()
        Me.CMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MuShow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MuReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.MuStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.MuStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.NI = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'SC
        '
        Me.SC.ServiceName = "AutoAdjusterService"
        '
        'CMenu
        '
        Me.CMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MuShow, Me.ToolStripSeparator1, Me.MuReset, Me.MuStop, Me.MuStart, Me.ToolStripSeparator2, Me.MuClose})
        Me.CMenu.Name = "CMenu"
        Me.CMenu.Size = New System.Drawing.Size(181, 126)
        '
        'MuShow
        '
        Me.MuShow.Image = CType(resources.GetObject("MuShow.Image"), System.Drawing.Image)
        Me.MuShow.Name = "MuShow"
        Me.MuShow.Size = New System.Drawing.Size(180, 22)
        Me.MuShow.Text = "Show Status"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(177, 6)
        '
        'MuReset
        '
        Me.MuReset.Image = Global.AutoAdjusterServiceController.My.Resources.Resources.KEY04
        Me.MuReset.Name = "MuReset"
        Me.MuReset.Size = New System.Drawing.Size(180, 22)
        Me.MuReset.Text = "Reset AutoAdjuster"
        Me.MuReset.ToolTipText = "Reloads StoreDex Settings And Restarts AutoAdjuster"
        '
        'MuStop
        '
        Me.MuStop.Image = Global.AutoAdjusterServiceController.My.Resources.Resources.TRFFC14
        Me.MuStop.Name = "MuStop"
        Me.MuStop.Size = New System.Drawing.Size(180, 22)
        Me.MuStop.Text = "Stop AutoAdjuster"
        Me.MuStop.ToolTipText = "Stops AutoAdjuster"
        '
        'MuStart
        '
        Me.MuStart.Image = Global.AutoAdjusterServiceController.My.Resources.Resources.ARW07RT
        Me.MuStart.Name = "MuStart"
        Me.MuStart.Size = New System.Drawing.Size(180, 22)
        Me.MuStart.Text = "Start AutoAdjuster"
        Me.MuStart.ToolTipText = "Starts AutoAdjuster"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(177, 6)
        '
        'MuClose
        '
        Me.MuClose.Image = Global.AutoAdjusterServiceController.My.Resources.Resources.ExitDoor
        Me.MuClose.Name = "MuClose"
        Me.MuClose.Size = New System.Drawing.Size(180, 22)
        Me.MuClose.Text = "Close AutoAdjuster"
        Me.MuClose.ToolTipText = "Stops AutoAdjuster And Hides This Icon"
        '
        'NI
        '
        Me.NI.ContextMenuStrip = Me.CMenu
        Me.NI.Visible = True
        '
        'Main
        '
        Me.CMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SC As System.ServiceProcess.ServiceController
    Friend WithEvents CMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MuReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MuStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NI As System.Windows.Forms.NotifyIcon
    Friend WithEvents MuShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

End Class
