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
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.GUIVersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblIp = New System.Windows.Forms.Label()
        Me.MaskedTxtIp = New System.Windows.Forms.MaskedTextBox()
        Me.BtnWrite = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.LblProgress = New System.Windows.Forms.Label()
        Me.PrgBarUpdate = New System.Windows.Forms.ProgressBar()
        Me.TimWait = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GUIVersionToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(324, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'GUIVersionToolStripMenuItem
        '
        Me.GUIVersionToolStripMenuItem.Name = "GUIVersionToolStripMenuItem"
        Me.GUIVersionToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.GUIVersionToolStripMenuItem.Text = "Version"
        '
        'LblIp
        '
        Me.LblIp.AutoSize = True
        Me.LblIp.Location = New System.Drawing.Point(12, 43)
        Me.LblIp.Name = "LblIp"
        Me.LblIp.Size = New System.Drawing.Size(58, 13)
        Me.LblIp.TabIndex = 1
        Me.LblIp.Text = "IP Address"
        '
        'MaskedTxtIp
        '
        Me.MaskedTxtIp.Location = New System.Drawing.Point(90, 40)
        Me.MaskedTxtIp.Mask = "000\.000\.000\.000"
        Me.MaskedTxtIp.Name = "MaskedTxtIp"
        Me.MaskedTxtIp.Size = New System.Drawing.Size(120, 20)
        Me.MaskedTxtIp.TabIndex = 2
        '
        'BtnWrite
        '
        Me.BtnWrite.Location = New System.Drawing.Point(90, 150)
        Me.BtnWrite.Name = "BtnWrite"
        Me.BtnWrite.Size = New System.Drawing.Size(100, 30)
        Me.BtnWrite.TabIndex = 3
        Me.BtnWrite.Text = "Write"
        Me.BtnWrite.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Location = New System.Drawing.Point(210, 150)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(100, 30)
        Me.BtnExit.TabIndex = 4
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'LblProgress
        '
        Me.LblProgress.Location = New System.Drawing.Point(12, 72)
        Me.LblProgress.Name = "LblProgress"
        Me.LblProgress.Size = New System.Drawing.Size(298, 36)
        Me.LblProgress.TabIndex = 5
        '
        'PrgBarUpdate
        '
        Me.PrgBarUpdate.Location = New System.Drawing.Point(12, 114)
        Me.PrgBarUpdate.Name = "PrgBarUpdate"
        Me.PrgBarUpdate.Size = New System.Drawing.Size(298, 23)
        Me.PrgBarUpdate.TabIndex = 6
        '
        'TimWait
        '
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 192)
        Me.Controls.Add(Me.PrgBarUpdate)
        Me.Controls.Add(Me.LblProgress)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnWrite)
        Me.Controls.Add(Me.MaskedTxtIp)
        Me.Controls.Add(Me.LblIp)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "FrmMain"
        Me.Text = "PB-01 Updater"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents GUIVersionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblIp As System.Windows.Forms.Label
    Friend WithEvents MaskedTxtIp As System.Windows.Forms.MaskedTextBox
    Friend WithEvents BtnWrite As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents LblProgress As System.Windows.Forms.Label
    Friend WithEvents PrgBarUpdate As System.Windows.Forms.ProgressBar
    Friend WithEvents TimWait As System.Windows.Forms.Timer

End Class
