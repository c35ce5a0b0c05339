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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TrackBarG = New System.Windows.Forms.TrackBar
        Me.trayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenBrightnessControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tmrCheckWMI = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonG_On = New System.Windows.Forms.Button
        Me.ButtonG_Off = New System.Windows.Forms.Button
        Me.ButtonInfoG = New System.Windows.Forms.Button
        Me.ButtonInfoB = New System.Windows.Forms.Button
        Me.TrackBarB = New System.Windows.Forms.TrackBar
        Me.ButtonB_On = New System.Windows.Forms.Button
        Me.ButtonB_Off = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me.TrackBarG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.TrackBarB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TrackBarG
        '
        Me.TrackBarG.LargeChange = 20
        Me.TrackBarG.Location = New System.Drawing.Point(16, 66)
        Me.TrackBarG.Maximum = 100
        Me.TrackBarG.Name = "TrackBarG"
        Me.TrackBarG.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TrackBarG.Size = New System.Drawing.Size(45, 131)
        Me.TrackBarG.TabIndex = 0
        Me.TrackBarG.TickFrequency = 25
        Me.TrackBarG.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.TrackBarG.Value = 100
        '
        'trayIcon
        '
        Me.trayIcon.ContextMenuStrip = Me.ContextMenuStrip1
        Me.trayIcon.Icon = CType(resources.GetObject("trayIcon.Icon"), System.Drawing.Icon)
        Me.trayIcon.Text = "Brightness: 100%"
        Me.trayIcon.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenBrightnessControlToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(185, 48)
        '
        'OpenBrightnessControlToolStripMenuItem
        '
        Me.OpenBrightnessControlToolStripMenuItem.Image = CType(resources.GetObject("OpenBrightnessControlToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenBrightnessControlToolStripMenuItem.Name = "OpenBrightnessControlToolStripMenuItem"
        Me.OpenBrightnessControlToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.OpenBrightnessControlToolStripMenuItem.Text = "Open TrayBrightness"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Image = CType(resources.GetObject("ExitToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'tmrCheckWMI
        '
        Me.tmrCheckWMI.Enabled = True
        Me.tmrCheckWMI.Interval = 1000
        '
        'ButtonG_On
        '
        Me.ButtonG_On.FlatAppearance.BorderSize = 0
        Me.ButtonG_On.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonG_On.Image = CType(resources.GetObject("ButtonG_On.Image"), System.Drawing.Image)
        Me.ButtonG_On.Location = New System.Drawing.Point(16, 203)
        Me.ButtonG_On.Name = "ButtonG_On"
        Me.ButtonG_On.Size = New System.Drawing.Size(40, 37)
        Me.ButtonG_On.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.ButtonG_On, "Dim the gamma value")
        Me.ButtonG_On.UseVisualStyleBackColor = True
        '
        'ButtonG_Off
        '
        Me.ButtonG_Off.FlatAppearance.BorderSize = 0
        Me.ButtonG_Off.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonG_Off.Image = CType(resources.GetObject("ButtonG_Off.Image"), System.Drawing.Image)
        Me.ButtonG_Off.Location = New System.Drawing.Point(16, 203)
        Me.ButtonG_Off.Name = "ButtonG_Off"
        Me.ButtonG_Off.Size = New System.Drawing.Size(40, 37)
        Me.ButtonG_Off.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.ButtonG_Off, "Undim the gamma value")
        Me.ButtonG_Off.UseVisualStyleBackColor = True
        Me.ButtonG_Off.Visible = False
        '
        'ButtonInfoG
        '
        Me.ButtonInfoG.FlatAppearance.BorderSize = 0
        Me.ButtonInfoG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonInfoG.Image = CType(resources.GetObject("ButtonInfoG.Image"), System.Drawing.Image)
        Me.ButtonInfoG.Location = New System.Drawing.Point(16, 12)
        Me.ButtonInfoG.Name = "ButtonInfoG"
        Me.ButtonInfoG.Size = New System.Drawing.Size(40, 37)
        Me.ButtonInfoG.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.ButtonInfoG, "Information about this program")
        Me.ButtonInfoG.UseVisualStyleBackColor = True
        '
        'ButtonInfoB
        '
        Me.ButtonInfoB.FlatAppearance.BorderSize = 0
        Me.ButtonInfoB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonInfoB.Image = CType(resources.GetObject("ButtonInfoB.Image"), System.Drawing.Image)
        Me.ButtonInfoB.Location = New System.Drawing.Point(17, 12)
        Me.ButtonInfoB.Name = "ButtonInfoB"
        Me.ButtonInfoB.Size = New System.Drawing.Size(40, 37)
        Me.ButtonInfoB.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.ButtonInfoB, "Open Power Management Settings")
        Me.ButtonInfoB.UseVisualStyleBackColor = True
        '
        'TrackBarB
        '
        Me.TrackBarB.LargeChange = 20
        Me.TrackBarB.Location = New System.Drawing.Point(17, 66)
        Me.TrackBarB.Maximum = 100
        Me.TrackBarB.Name = "TrackBarB"
        Me.TrackBarB.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TrackBarB.Size = New System.Drawing.Size(45, 131)
        Me.TrackBarB.TabIndex = 5
        Me.TrackBarB.TickFrequency = 25
        Me.TrackBarB.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.TrackBarB.Value = 100
        '
        'ButtonB_On
        '
        Me.ButtonB_On.FlatAppearance.BorderSize = 0
        Me.ButtonB_On.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonB_On.Image = CType(resources.GetObject("ButtonB_On.Image"), System.Drawing.Image)
        Me.ButtonB_On.Location = New System.Drawing.Point(17, 203)
        Me.ButtonB_On.Name = "ButtonB_On"
        Me.ButtonB_On.Size = New System.Drawing.Size(40, 37)
        Me.ButtonB_On.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.ButtonB_On, "Dim the backlight")
        Me.ButtonB_On.UseVisualStyleBackColor = True
        '
        'ButtonB_Off
        '
        Me.ButtonB_Off.FlatAppearance.BorderSize = 0
        Me.ButtonB_Off.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonB_Off.Image = CType(resources.GetObject("ButtonB_Off.Image"), System.Drawing.Image)
        Me.ButtonB_Off.Location = New System.Drawing.Point(17, 203)
        Me.ButtonB_Off.Name = "ButtonB_Off"
        Me.ButtonB_Off.Size = New System.Drawing.Size(40, 37)
        Me.ButtonB_Off.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.ButtonB_Off, "Undim the backlight")
        Me.ButtonB_Off.UseVisualStyleBackColor = True
        Me.ButtonB_Off.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(-1, 256)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 15)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Gamma"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 256)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 17)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Backlight"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.ButtonInfoB)
        Me.Panel1.Controls.Add(Me.ButtonB_Off)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.ButtonB_On)
        Me.Panel1.Controls.Add(Me.TrackBarB)
        Me.Panel1.Location = New System.Drawing.Point(75, -1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(79, 297)
        Me.Panel1.TabIndex = 11
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(146, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonInfoG)
        Me.Controls.Add(Me.TrackBarG)
        Me.Controls.Add(Me.ButtonG_On)
        Me.Controls.Add(Me.ButtonG_Off)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(158, 282)
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.TopMost = True
        CType(Me.TrackBarG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.TrackBarB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TrackBarG As System.Windows.Forms.TrackBar
    Friend WithEvents trayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents tmrCheckWMI As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonG_On As System.Windows.Forms.Button
    Friend WithEvents ButtonG_Off As System.Windows.Forms.Button
    Friend WithEvents OpenBrightnessControlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonInfoG As System.Windows.Forms.Button
    Friend WithEvents ButtonInfoB As System.Windows.Forms.Button
    Friend WithEvents TrackBarB As System.Windows.Forms.TrackBar
    Friend WithEvents ButtonB_On As System.Windows.Forms.Button
    Friend WithEvents ButtonB_Off As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
