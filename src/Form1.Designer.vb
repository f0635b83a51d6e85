<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.desactivacionBoton = New System.Windows.Forms.PictureBox()
        Me.activacionBoton = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.RevertirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.InformacionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.desactivacionBoton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.activacionBoton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'desactivacionBoton
        '
        Me.desactivacionBoton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.desactivacionBoton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.desactivacionBoton.Image = Global.UsbProtect.My.Resources.Resources._889731
        Me.desactivacionBoton.Location = New System.Drawing.Point(179, 31)
        Me.desactivacionBoton.Name = "desactivacionBoton"
        Me.desactivacionBoton.Size = New System.Drawing.Size(154, 167)
        Me.desactivacionBoton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.desactivacionBoton.TabIndex = 1
        Me.desactivacionBoton.TabStop = False
        '
        'activacionBoton
        '
        Me.activacionBoton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.activacionBoton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.activacionBoton.Image = Global.UsbProtect.My.Resources.Resources._4115431
        Me.activacionBoton.Location = New System.Drawing.Point(12, 31)
        Me.activacionBoton.Name = "activacionBoton"
        Me.activacionBoton.Size = New System.Drawing.Size(154, 167)
        Me.activacionBoton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.activacionBoton.TabIndex = 0
        Me.activacionBoton.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RevertirToolStripMenuItem, Me.InformacionToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(340, 28)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'RevertirToolStripMenuItem
        '
        Me.RevertirToolStripMenuItem.Name = "RevertirToolStripMenuItem"
        Me.RevertirToolStripMenuItem.Size = New System.Drawing.Size(72, 24)
        Me.RevertirToolStripMenuItem.Text = "Revertir"
        '
        'InformacionToolStripMenuItem
        '
        Me.InformacionToolStripMenuItem.Name = "InformacionToolStripMenuItem"
        Me.InformacionToolStripMenuItem.Size = New System.Drawing.Size(101, 24)
        Me.InformacionToolStripMenuItem.Text = "Informacion"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 209)
        Me.Controls.Add(Me.desactivacionBoton)
        Me.Controls.Add(Me.activacionBoton)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Usb Protect"
        CType(Me.desactivacionBoton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.activacionBoton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents activacionBoton As System.Windows.Forms.PictureBox
    Friend WithEvents desactivacionBoton As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents RevertirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents InformacionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
