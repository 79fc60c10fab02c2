<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ServiceStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Rg900StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ComStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.VersionStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TagListBox = New System.Windows.Forms.ListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.HandshakeComboBox = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BaudRateComboBox = New System.Windows.Forms.ComboBox()
        Me.DataBitsComboBox = New System.Windows.Forms.ComboBox()
        Me.ParityComboBox = New System.Windows.Forms.ComboBox()
        Me.StopBitsComboBox = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PortNameComboBox = New System.Windows.Forms.ComboBox()
        Me.GetConfigButton = New System.Windows.Forms.Button()
        Me.SetConfigButton = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.RfidPowerTextBox = New System.Windows.Forms.TextBox()
        Me.TagTimeoutTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.RxSensitivityTextBox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.MainStatusStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.AutoSize = False
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ServiceStatusLabel, Me.Rg900StatusLabel, Me.ComStatusLabel, Me.VersionStatusLabel})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 441)
        Me.MainStatusStrip.Name = "StatusStrip"
        Me.MainStatusStrip.Size = New System.Drawing.Size(784, 22)
        Me.MainStatusStrip.SizingGrip = False
        Me.MainStatusStrip.TabIndex = 2
        Me.MainStatusStrip.Text = "StatusStrip"
        '
        'ServiceStatusLabel
        '
        Me.ServiceStatusLabel.AutoSize = False
        Me.ServiceStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ServiceStatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ServiceStatusLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServiceStatusLabel.Name = "tsslServiceStatus"
        Me.ServiceStatusLabel.Size = New System.Drawing.Size(25, 17)
        Me.ServiceStatusLabel.Text = "Service"
        Me.ServiceStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Rg900StatusLabel
        '
        Me.Rg900StatusLabel.AutoSize = False
        Me.Rg900StatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.Rg900StatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.Rg900StatusLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rg900StatusLabel.Name = "tsslRG900Status"
        Me.Rg900StatusLabel.Size = New System.Drawing.Size(25, 17)
        Me.Rg900StatusLabel.Text = "RG900"
        Me.Rg900StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Rg900StatusLabel.Visible = False
        '
        'ComStatusLabel
        '
        Me.ComStatusLabel.AutoSize = False
        Me.ComStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ComStatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ComStatusLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComStatusLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ComStatusLabel.Name = "tsslComStatus"
        Me.ComStatusLabel.Size = New System.Drawing.Size(25, 17)
        Me.ComStatusLabel.Text = "COM"
        Me.ComStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ComStatusLabel.Visible = False
        '
        'VersionStatusLabel
        '
        Me.VersionStatusLabel.AutoSize = False
        Me.VersionStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.VersionStatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.VersionStatusLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersionStatusLabel.Name = "tsslVersion"
        Me.VersionStatusLabel.Size = New System.Drawing.Size(319, 17)
        Me.VersionStatusLabel.Spring = True
        Me.VersionStatusLabel.Text = "                                                   "
        Me.VersionStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TagListBox
        '
        Me.TagListBox.FormattingEnabled = True
        Me.TagListBox.Location = New System.Drawing.Point(9, 127)
        Me.TagListBox.Name = "lstTagList"
        Me.TagListBox.Size = New System.Drawing.Size(412, 303)
        Me.TagListBox.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.HandshakeComboBox)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.BaudRateComboBox)
        Me.GroupBox1.Controls.Add(Me.DataBitsComboBox)
        Me.GroupBox1.Controls.Add(Me.ParityComboBox)
        Me.GroupBox1.Controls.Add(Me.StopBitsComboBox)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.PortNameComboBox)
        Me.GroupBox1.Location = New System.Drawing.Point(453, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(319, 418)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Debug"
        '
        'HandshakeComboBox
        '
        Me.HandshakeComboBox.FormattingEnabled = True
        Me.HandshakeComboBox.Location = New System.Drawing.Point(65, 22)
        Me.HandshakeComboBox.Name = "cboHandshake"
        Me.HandshakeComboBox.Size = New System.Drawing.Size(247, 21)
        Me.HandshakeComboBox.TabIndex = 21
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 19)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Handshake:"
        '
        'BaudRateComboBox
        '
        Me.BaudRateComboBox.FormattingEnabled = True
        Me.BaudRateComboBox.Location = New System.Drawing.Point(65, 68)
        Me.BaudRateComboBox.Name = "cboBaudRate"
        Me.BaudRateComboBox.Size = New System.Drawing.Size(55, 21)
        Me.BaudRateComboBox.TabIndex = 8
        '
        'DataBitsComboBox
        '
        Me.DataBitsComboBox.FormattingEnabled = True
        Me.DataBitsComboBox.Location = New System.Drawing.Point(191, 42)
        Me.DataBitsComboBox.Name = "cboDataBits"
        Me.DataBitsComboBox.Size = New System.Drawing.Size(121, 21)
        Me.DataBitsComboBox.TabIndex = 15
        '
        'ParityComboBox
        '
        Me.ParityComboBox.FormattingEnabled = True
        Me.ParityComboBox.Location = New System.Drawing.Point(191, 65)
        Me.ParityComboBox.Name = "cboParity"
        Me.ParityComboBox.Size = New System.Drawing.Size(121, 21)
        Me.ParityComboBox.TabIndex = 17
        '
        'StopBitsComboBox
        '
        Me.StopBitsComboBox.FormattingEnabled = True
        Me.StopBitsComboBox.Location = New System.Drawing.Point(191, 88)
        Me.StopBitsComboBox.Name = "cboStopBits"
        Me.StopBitsComboBox.Size = New System.Drawing.Size(121, 21)
        Me.StopBitsComboBox.TabIndex = 19
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(126, 91)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Stop bits:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(126, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Parity:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(126, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Data bits:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Baud Rate:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "COM Port:"
        '
        'PortNameComboBox
        '
        Me.PortNameComboBox.FormattingEnabled = True
        Me.PortNameComboBox.Location = New System.Drawing.Point(65, 45)
        Me.PortNameComboBox.Name = "cboPortName"
        Me.PortNameComboBox.Size = New System.Drawing.Size(55, 21)
        Me.PortNameComboBox.TabIndex = 9
        '
        'GetConfigButton
        '
        Me.GetConfigButton.Location = New System.Drawing.Point(9, 12)
        Me.GetConfigButton.Name = "btnGetConfig"
        Me.GetConfigButton.Size = New System.Drawing.Size(75, 23)
        Me.GetConfigButton.TabIndex = 22
        Me.GetConfigButton.Text = "Get"
        Me.GetConfigButton.UseVisualStyleBackColor = True
        '
        'SetConfigButton
        '
        Me.SetConfigButton.Location = New System.Drawing.Point(90, 12)
        Me.SetConfigButton.Name = "btnSetConfig"
        Me.SetConfigButton.Size = New System.Drawing.Size(75, 23)
        Me.SetConfigButton.TabIndex = 23
        Me.SetConfigButton.Text = "Set"
        Me.SetConfigButton.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(280, 45)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 16)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Power:"
        '
        'RfidPowerTextBox
        '
        Me.RfidPowerTextBox.Location = New System.Drawing.Point(329, 42)
        Me.RfidPowerTextBox.Name = "txtRFIDPower"
        Me.RfidPowerTextBox.Size = New System.Drawing.Size(36, 20)
        Me.RfidPowerTextBox.TabIndex = 25
        '
        'TagTimeoutTextBox
        '
        Me.TagTimeoutTextBox.Location = New System.Drawing.Point(65, 115)
        Me.TagTimeoutTextBox.Name = "txtTagTimeout"
        Me.TagTimeoutTextBox.Size = New System.Drawing.Size(31, 20)
        Me.TagTimeoutTextBox.TabIndex = 27
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 115)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 19)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "Tag Timeout"
        '
        'RxSensitivityTextBox
        '
        Me.RxSensitivityTextBox.Location = New System.Drawing.Point(247, 115)
        Me.RxSensitivityTextBox.Name = "txtRxSensitivity"
        Me.RxSensitivityTextBox.Size = New System.Drawing.Size(31, 20)
        Me.RxSensitivityTextBox.TabIndex = 29
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(174, 115)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 19)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Rx Sensitivity:"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 463)
        Me.Controls.Add(Me.RxSensitivityTextBox)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TagTimeoutTextBox)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.RfidPowerTextBox)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.GetConfigButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.SetConfigButton)
        Me.Controls.Add(Me.TagListBox)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "AutoScan Utility"
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ServiceStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Rg900StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ComStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents VersionStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TagListBox As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents StopBitsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PortNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents BaudRateComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DataBitsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ParityComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents HandshakeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GetConfigButton As System.Windows.Forms.Button
    Friend WithEvents SetConfigButton As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents RfidPowerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TagTimeoutTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents RxSensitivityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label

End Class
