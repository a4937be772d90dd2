Partial Class UIIcon
    Inherits System.Windows.Forms.Control

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIIcon))
        Me.NI = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Mu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MuQuit = New System.Windows.Forms.ToolStripMenuItem
        Me.MuContinue = New System.Windows.Forms.ToolStripMenuItem
        Me.Mu.SuspendLayout()
        Me.SuspendLayout()
        '
        'NI
        '
        Me.NI.ContextMenuStrip = Me.Mu
        Me.NI.Icon = CType(resources.GetObject("NI.Icon"), System.Drawing.Icon)
        '
        'Mu
        '
        Me.Mu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MuContinue, Me.MuQuit})
        Me.Mu.Name = "Mu"
        Me.Mu.Size = New System.Drawing.Size(129, 48)
        '
        'MuQuit
        '
        Me.MuQuit.Image = CType(resources.GetObject("MuQuit.Image"), System.Drawing.Image)
        Me.MuQuit.Name = "MuQuit"
        Me.MuQuit.Size = New System.Drawing.Size(128, 22)
        Me.MuQuit.Text = "Exit"
        '
        'MuContinue
        '
        Me.MuContinue.Image = CType(resources.GetObject("MuContinue.Image"), System.Drawing.Image)
        Me.MuContinue.Name = "MuContinue"
        Me.MuContinue.Size = New System.Drawing.Size(128, 22)
        Me.MuContinue.Text = "Continue"
        Me.Mu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NI As System.Windows.Forms.NotifyIcon
    Friend WithEvents Mu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MuQuit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MuContinue As System.Windows.Forms.ToolStripMenuItem

End Class
