<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.LblIp = New System.Windows.Forms.Label
        Me.MaskedTxtIp = New System.Windows.Forms.MaskedTextBox
        Me.LblProgress = New System.Windows.Forms.Label
        Me.BtnWrite = New System.Windows.Forms.Button
        Me.BtnExit = New System.Windows.Forms.Button
        Me.PrgBarUpdate = New System.Windows.Forms.ProgressBar
        Me.TimWait = New System.Windows.Forms.Timer(Me.components)
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GUIVersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblIp
        '
        Me.LblIp.AutoSize = True
        Me.LblIp.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIp.Location = New System.Drawing.Point(19, 50)
        Me.LblIp.Name = "LblIp"
        Me.LblIp.Size = New System.Drawing.Size(69, 15)
        Me.LblIp.TabIndex = 1
        Me.LblIp.Text = "IP Address"
        '
        'MaskedTxtIp
        '
        Me.MaskedTxtIp.Location = New System.Drawing.Point(126, 46)
        Me.MaskedTxtIp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaskedTxtIp.Mask = "000.000.000.000"
        Me.MaskedTxtIp.Name = "MaskedTxtIp"
        Me.MaskedTxtIp.Size = New System.Drawing.Size(109, 21)
        Me.MaskedTxtIp.TabIndex = 2
        Me.MaskedTxtIp.Text = "192168000001"
        '
        'LblProgress
        '
        Me.LblProgress.Location = New System.Drawing.Point(17, 76)
        Me.LblProgress.Name = "LblProgress"
        Me.LblProgress.Size = New System.Drawing.Size(218, 35)
        Me.LblProgress.TabIndex = 3
        '
        'BtnWrite
        '
        Me.BtnWrite.Location = New System.Drawing.Point(21, 112)
        Me.BtnWrite.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnWrite.Name = "BtnWrite"
        Me.BtnWrite.Size = New System.Drawing.Size(77, 25)
        Me.BtnWrite.TabIndex = 4
        Me.BtnWrite.Text = "Write"
        Me.BtnWrite.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Location = New System.Drawing.Point(159, 112)
        Me.BtnExit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(77, 25)
        Me.BtnExit.TabIndex = 5
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'PrgBarUpdate
        '
        Me.PrgBarUpdate.Location = New System.Drawing.Point(20, 115)
        Me.PrgBarUpdate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PrgBarUpdate.Name = "PrgBarUpdate"
        Me.PrgBarUpdate.Size = New System.Drawing.Size(215, 19)
        Me.PrgBarUpdate.TabIndex = 6
        Me.PrgBarUpdate.Visible = False
        '
        'TimWait
        '
        Me.TimWait.Enabled = True
        Me.TimWait.Interval = 1000
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GUIVersionToolStripMenuItem})
        Me.HelpToolStripMenuItem.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.HelpToolStripMenuItem.Text = "Version"
        '
        'GUIVersionToolStripMenuItem
        '
        Me.GUIVersionToolStripMenuItem.Name = "GUIVersionToolStripMenuItem"
        Me.GUIVersionToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.GUIVersionToolStripMenuItem.Text = "GUI Version"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(252, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(252, 147)
        Me.ControlBox = False
        Me.Controls.Add(Me.PrgBarUpdate)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnWrite)
        Me.Controls.Add(Me.LblProgress)
        Me.Controls.Add(Me.MaskedTxtIp)
        Me.Controls.Add(Me.LblIp)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DWR-R01D_Updater"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblIp As System.Windows.Forms.Label
    Friend WithEvents MaskedTxtIp As System.Windows.Forms.MaskedTextBox
    Friend WithEvents LblProgress As System.Windows.Forms.Label
    Friend WithEvents BtnWrite As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents PrgBarUpdate As System.Windows.Forms.ProgressBar
    Friend WithEvents TimWait As System.Windows.Forms.Timer
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GUIVersionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip

End Class
