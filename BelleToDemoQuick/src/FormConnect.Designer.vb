<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConnect
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PnlButton = New System.Windows.Forms.Panel
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.CmbCommChoice = New System.Windows.Forms.ComboBox
        Me.PnlChoice = New System.Windows.Forms.Panel
        Me.LblCommChoice = New System.Windows.Forms.Label
        Me.CmbUsbName = New System.Windows.Forms.ComboBox
        Me.LblUsbBase = New System.Windows.Forms.Label
        Me.PnlUsbBase = New System.Windows.Forms.Panel
        Me.TxtUsbPath = New System.Windows.Forms.TextBox
        Me.PnlUsbSenior = New System.Windows.Forms.Panel
        Me.GrbCommUsb = New System.Windows.Forms.GroupBox
        Me.CmbRemoteIP = New System.Windows.Forms.ComboBox
        Me.LblRemoteIP = New System.Windows.Forms.Label
        Me.TxtRemotePort = New System.Windows.Forms.TextBox
        Me.LblRemotePort = New System.Windows.Forms.Label
        Me.PnlNetSenior = New System.Windows.Forms.Panel
        Me.CmbBaudrate = New System.Windows.Forms.ComboBox
        Me.CmbPortName = New System.Windows.Forms.ComboBox
        Me.LblSerialBase = New System.Windows.Forms.Label
        Me.PnlNetBase = New System.Windows.Forms.Panel
        Me.PnlSerialBase = New System.Windows.Forms.Panel
        Me.CmbStopBit = New System.Windows.Forms.ComboBox
        Me.CmbDataBit = New System.Windows.Forms.ComboBox
        Me.CmbParity = New System.Windows.Forms.ComboBox
        Me.LblSerialOther = New System.Windows.Forms.Label
        Me.PnlSerialSenior = New System.Windows.Forms.Panel
        Me.GrbCommSerial = New System.Windows.Forms.GroupBox
        Me.PnlBody = New System.Windows.Forms.Panel
        Me.PnlInterface = New System.Windows.Forms.Panel
        Me.GrbCommNet = New System.Windows.Forms.GroupBox
        Me.BtnUsbReflash = New System.Windows.Forms.Button
        Me.BtnNetReflash = New System.Windows.Forms.Button
        Me.BtnSerialReflash = New System.Windows.Forms.Button
        Me.PnlButton.SuspendLayout()
        Me.PnlChoice.SuspendLayout()
        Me.PnlUsbBase.SuspendLayout()
        Me.PnlUsbSenior.SuspendLayout()
        Me.GrbCommUsb.SuspendLayout()
        Me.PnlNetSenior.SuspendLayout()
        Me.PnlNetBase.SuspendLayout()
        Me.PnlSerialBase.SuspendLayout()
        Me.PnlSerialSenior.SuspendLayout()
        Me.GrbCommSerial.SuspendLayout()
        Me.PnlBody.SuspendLayout()
        Me.PnlInterface.SuspendLayout()
        Me.GrbCommNet.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlButton
        '
        Me.PnlButton.Controls.Add(Me.BtnOK)
        Me.PnlButton.Controls.Add(Me.BtnCancel)
        Me.PnlButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlButton.Location = New System.Drawing.Point(0, 425)
        Me.PnlButton.Name = "PnlButton"
        Me.PnlButton.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlButton.Size = New System.Drawing.Size(434, 36)
        Me.PnlButton.TabIndex = 6
        '
        'BtnOK
        '
        Me.BtnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOK.Location = New System.Drawing.Point(271, 3)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(80, 30)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCancel.Location = New System.Drawing.Point(351, 3)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(80, 30)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'CmbCommChoice
        '
        Me.CmbCommChoice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCommChoice.FormattingEnabled = True
        Me.CmbCommChoice.Items.AddRange(New Object() {"USB Interface", "NET Interface", "Serial Interface"})
        Me.CmbCommChoice.Location = New System.Drawing.Point(138, 15)
        Me.CmbCommChoice.Name = "CmbCommChoice"
        Me.CmbCommChoice.Size = New System.Drawing.Size(121, 25)
        Me.CmbCommChoice.TabIndex = 1
        '
        'PnlChoice
        '
        Me.PnlChoice.Controls.Add(Me.CmbCommChoice)
        Me.PnlChoice.Controls.Add(Me.LblCommChoice)
        Me.PnlChoice.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlChoice.Location = New System.Drawing.Point(0, 0)
        Me.PnlChoice.Name = "PnlChoice"
        Me.PnlChoice.Size = New System.Drawing.Size(434, 50)
        Me.PnlChoice.TabIndex = 0
        '
        'LblCommChoice
        '
        Me.LblCommChoice.Location = New System.Drawing.Point(12, 9)
        Me.LblCommChoice.Name = "LblCommChoice"
        Me.LblCommChoice.Size = New System.Drawing.Size(120, 32)
        Me.LblCommChoice.TabIndex = 0
        Me.LblCommChoice.Text = "Comm Choice:"
        Me.LblCommChoice.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmbUsbName
        '
        Me.CmbUsbName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbUsbName.FormattingEnabled = True
        Me.CmbUsbName.Location = New System.Drawing.Point(138, 6)
        Me.CmbUsbName.Name = "CmbUsbName"
        Me.CmbUsbName.Size = New System.Drawing.Size(148, 25)
        Me.CmbUsbName.TabIndex = 2
        '
        'LblUsbBase
        '
        Me.LblUsbBase.Location = New System.Drawing.Point(12, 1)
        Me.LblUsbBase.Name = "LblUsbBase"
        Me.LblUsbBase.Size = New System.Drawing.Size(120, 30)
        Me.LblUsbBase.TabIndex = 1
        Me.LblUsbBase.Text = "Device Choice:"
        Me.LblUsbBase.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PnlUsbBase
        '
        Me.PnlUsbBase.Controls.Add(Me.BtnUsbReflash)
        Me.PnlUsbBase.Controls.Add(Me.CmbUsbName)
        Me.PnlUsbBase.Controls.Add(Me.LblUsbBase)
        Me.PnlUsbBase.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlUsbBase.Location = New System.Drawing.Point(3, 19)
        Me.PnlUsbBase.Name = "PnlUsbBase"
        Me.PnlUsbBase.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlUsbBase.Size = New System.Drawing.Size(428, 36)
        Me.PnlUsbBase.TabIndex = 0
        '
        'TxtUsbPath
        '
        Me.TxtUsbPath.Location = New System.Drawing.Point(15, 6)
        Me.TxtUsbPath.Name = "TxtUsbPath"
        Me.TxtUsbPath.ReadOnly = True
        Me.TxtUsbPath.Size = New System.Drawing.Size(404, 23)
        Me.TxtUsbPath.TabIndex = 3
        '
        'PnlUsbSenior
        '
        Me.PnlUsbSenior.Controls.Add(Me.TxtUsbPath)
        Me.PnlUsbSenior.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlUsbSenior.Location = New System.Drawing.Point(3, 55)
        Me.PnlUsbSenior.Name = "PnlUsbSenior"
        Me.PnlUsbSenior.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlUsbSenior.Size = New System.Drawing.Size(428, 36)
        Me.PnlUsbSenior.TabIndex = 1
        '
        'GrbCommUsb
        '
        Me.GrbCommUsb.Controls.Add(Me.PnlUsbSenior)
        Me.GrbCommUsb.Controls.Add(Me.PnlUsbBase)
        Me.GrbCommUsb.Dock = System.Windows.Forms.DockStyle.Top
        Me.GrbCommUsb.Location = New System.Drawing.Point(0, 0)
        Me.GrbCommUsb.Name = "GrbCommUsb"
        Me.GrbCommUsb.Size = New System.Drawing.Size(434, 100)
        Me.GrbCommUsb.TabIndex = 0
        Me.GrbCommUsb.TabStop = False
        Me.GrbCommUsb.Text = "USB Interface"
        '
        'CmbRemoteIP
        '
        Me.CmbRemoteIP.FormattingEnabled = True
        Me.CmbRemoteIP.Items.AddRange(New Object() {"192.168.1.116"})
        Me.CmbRemoteIP.Location = New System.Drawing.Point(138, 7)
        Me.CmbRemoteIP.Name = "CmbRemoteIP"
        Me.CmbRemoteIP.Size = New System.Drawing.Size(148, 25)
        Me.CmbRemoteIP.TabIndex = 2
        '
        'LblRemoteIP
        '
        Me.LblRemoteIP.Location = New System.Drawing.Point(12, 1)
        Me.LblRemoteIP.Name = "LblRemoteIP"
        Me.LblRemoteIP.Size = New System.Drawing.Size(120, 30)
        Me.LblRemoteIP.TabIndex = 1
        Me.LblRemoteIP.Text = "Device IP:"
        Me.LblRemoteIP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtRemotePort
        '
        Me.TxtRemotePort.Location = New System.Drawing.Point(138, 5)
        Me.TxtRemotePort.MaxLength = 5
        Me.TxtRemotePort.Name = "TxtRemotePort"
        Me.TxtRemotePort.Size = New System.Drawing.Size(149, 23)
        Me.TxtRemotePort.TabIndex = 3
        Me.TxtRemotePort.Text = "49152"
        '
        'LblRemotePort
        '
        Me.LblRemotePort.Location = New System.Drawing.Point(12, 1)
        Me.LblRemotePort.Name = "LblRemotePort"
        Me.LblRemotePort.Size = New System.Drawing.Size(120, 30)
        Me.LblRemotePort.TabIndex = 2
        Me.LblRemotePort.Text = "Device Port:"
        Me.LblRemotePort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PnlNetSenior
        '
        Me.PnlNetSenior.Controls.Add(Me.TxtRemotePort)
        Me.PnlNetSenior.Controls.Add(Me.LblRemotePort)
        Me.PnlNetSenior.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlNetSenior.Location = New System.Drawing.Point(3, 55)
        Me.PnlNetSenior.Name = "PnlNetSenior"
        Me.PnlNetSenior.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlNetSenior.Size = New System.Drawing.Size(428, 36)
        Me.PnlNetSenior.TabIndex = 1
        '
        'CmbBaudrate
        '
        Me.CmbBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbBaudrate.FormattingEnabled = True
        Me.CmbBaudrate.Items.AddRange(New Object() {"9600", "19200", "38400", "57600", "115200"})
        Me.CmbBaudrate.Location = New System.Drawing.Point(214, 7)
        Me.CmbBaudrate.Name = "CmbBaudrate"
        Me.CmbBaudrate.Size = New System.Drawing.Size(73, 25)
        Me.CmbBaudrate.TabIndex = 3
        '
        'CmbPortName
        '
        Me.CmbPortName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPortName.FormattingEnabled = True
        Me.CmbPortName.Items.AddRange(New Object() {"USB Interface", "NET Interface", "Serial Interface"})
        Me.CmbPortName.Location = New System.Drawing.Point(135, 7)
        Me.CmbPortName.Name = "CmbPortName"
        Me.CmbPortName.Size = New System.Drawing.Size(70, 25)
        Me.CmbPortName.TabIndex = 2
        '
        'LblSerialBase
        '
        Me.LblSerialBase.Location = New System.Drawing.Point(12, 1)
        Me.LblSerialBase.Name = "LblSerialBase"
        Me.LblSerialBase.Size = New System.Drawing.Size(120, 30)
        Me.LblSerialBase.TabIndex = 1
        Me.LblSerialBase.Text = "Port && Baudrate:"
        Me.LblSerialBase.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PnlNetBase
        '
        Me.PnlNetBase.Controls.Add(Me.BtnNetReflash)
        Me.PnlNetBase.Controls.Add(Me.CmbRemoteIP)
        Me.PnlNetBase.Controls.Add(Me.LblRemoteIP)
        Me.PnlNetBase.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlNetBase.Location = New System.Drawing.Point(3, 19)
        Me.PnlNetBase.Name = "PnlNetBase"
        Me.PnlNetBase.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlNetBase.Size = New System.Drawing.Size(428, 36)
        Me.PnlNetBase.TabIndex = 0
        '
        'PnlSerialBase
        '
        Me.PnlSerialBase.Controls.Add(Me.BtnSerialReflash)
        Me.PnlSerialBase.Controls.Add(Me.CmbBaudrate)
        Me.PnlSerialBase.Controls.Add(Me.CmbPortName)
        Me.PnlSerialBase.Controls.Add(Me.LblSerialBase)
        Me.PnlSerialBase.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlSerialBase.Location = New System.Drawing.Point(3, 19)
        Me.PnlSerialBase.Name = "PnlSerialBase"
        Me.PnlSerialBase.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlSerialBase.Size = New System.Drawing.Size(428, 36)
        Me.PnlSerialBase.TabIndex = 0
        '
        'CmbStopBit
        '
        Me.CmbStopBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbStopBit.FormattingEnabled = True
        Me.CmbStopBit.Items.AddRange(New Object() {"0", "1", "2", "1.5"})
        Me.CmbStopBit.Location = New System.Drawing.Point(247, 4)
        Me.CmbStopBit.Name = "CmbStopBit"
        Me.CmbStopBit.Size = New System.Drawing.Size(40, 25)
        Me.CmbStopBit.TabIndex = 5
        '
        'CmbDataBit
        '
        Me.CmbDataBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDataBit.FormattingEnabled = True
        Me.CmbDataBit.Items.AddRange(New Object() {"5", "6", "7", "8"})
        Me.CmbDataBit.Location = New System.Drawing.Point(201, 4)
        Me.CmbDataBit.Name = "CmbDataBit"
        Me.CmbDataBit.Size = New System.Drawing.Size(40, 25)
        Me.CmbDataBit.TabIndex = 4
        '
        'CmbParity
        '
        Me.CmbParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbParity.FormattingEnabled = True
        Me.CmbParity.Items.AddRange(New Object() {"NONE", "ODD", "EVEN", "MARK", "SPACE"})
        Me.CmbParity.Location = New System.Drawing.Point(135, 4)
        Me.CmbParity.Name = "CmbParity"
        Me.CmbParity.Size = New System.Drawing.Size(60, 25)
        Me.CmbParity.TabIndex = 3
        '
        'LblSerialOther
        '
        Me.LblSerialOther.Location = New System.Drawing.Point(12, 1)
        Me.LblSerialOther.Name = "LblSerialOther"
        Me.LblSerialOther.Size = New System.Drawing.Size(120, 30)
        Me.LblSerialOther.TabIndex = 2
        Me.LblSerialOther.Text = "Parity/Data/Stop:"
        Me.LblSerialOther.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PnlSerialSenior
        '
        Me.PnlSerialSenior.Controls.Add(Me.CmbStopBit)
        Me.PnlSerialSenior.Controls.Add(Me.CmbDataBit)
        Me.PnlSerialSenior.Controls.Add(Me.CmbParity)
        Me.PnlSerialSenior.Controls.Add(Me.LblSerialOther)
        Me.PnlSerialSenior.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlSerialSenior.Location = New System.Drawing.Point(3, 55)
        Me.PnlSerialSenior.Name = "PnlSerialSenior"
        Me.PnlSerialSenior.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlSerialSenior.Size = New System.Drawing.Size(428, 36)
        Me.PnlSerialSenior.TabIndex = 1
        '
        'GrbCommSerial
        '
        Me.GrbCommSerial.Controls.Add(Me.PnlSerialSenior)
        Me.GrbCommSerial.Controls.Add(Me.PnlSerialBase)
        Me.GrbCommSerial.Dock = System.Windows.Forms.DockStyle.Top
        Me.GrbCommSerial.Location = New System.Drawing.Point(0, 200)
        Me.GrbCommSerial.Name = "GrbCommSerial"
        Me.GrbCommSerial.Size = New System.Drawing.Size(434, 100)
        Me.GrbCommSerial.TabIndex = 3
        Me.GrbCommSerial.TabStop = False
        Me.GrbCommSerial.Text = "Serial Interface"
        Me.GrbCommSerial.Visible = False
        '
        'PnlBody
        '
        Me.PnlBody.Controls.Add(Me.PnlInterface)
        Me.PnlBody.Controls.Add(Me.PnlChoice)
        Me.PnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlBody.Location = New System.Drawing.Point(0, 0)
        Me.PnlBody.Name = "PnlBody"
        Me.PnlBody.Size = New System.Drawing.Size(434, 461)
        Me.PnlBody.TabIndex = 5
        '
        'PnlInterface
        '
        Me.PnlInterface.AutoScroll = True
        Me.PnlInterface.Controls.Add(Me.GrbCommSerial)
        Me.PnlInterface.Controls.Add(Me.GrbCommNet)
        Me.PnlInterface.Controls.Add(Me.GrbCommUsb)
        Me.PnlInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlInterface.Location = New System.Drawing.Point(0, 50)
        Me.PnlInterface.Name = "PnlInterface"
        Me.PnlInterface.Size = New System.Drawing.Size(434, 411)
        Me.PnlInterface.TabIndex = 1
        '
        'GrbCommNet
        '
        Me.GrbCommNet.Controls.Add(Me.PnlNetSenior)
        Me.GrbCommNet.Controls.Add(Me.PnlNetBase)
        Me.GrbCommNet.Dock = System.Windows.Forms.DockStyle.Top
        Me.GrbCommNet.Location = New System.Drawing.Point(0, 100)
        Me.GrbCommNet.Name = "GrbCommNet"
        Me.GrbCommNet.Size = New System.Drawing.Size(434, 100)
        Me.GrbCommNet.TabIndex = 1
        Me.GrbCommNet.TabStop = False
        Me.GrbCommNet.Text = "Net Interface"
        Me.GrbCommNet.Visible = False
        '
        'BtnUsbReflash
        '
        Me.BtnUsbReflash.AutoSize = True
        Me.BtnUsbReflash.Location = New System.Drawing.Point(295, 6)
        Me.BtnUsbReflash.Name = "BtnUsbReflash"
        Me.BtnUsbReflash.Size = New System.Drawing.Size(62, 27)
        Me.BtnUsbReflash.TabIndex = 6
        Me.BtnUsbReflash.Text = "Refresh"
        Me.BtnUsbReflash.UseVisualStyleBackColor = True
        '
        'BtnNetReflash
        '
        Me.BtnNetReflash.AutoSize = True
        Me.BtnNetReflash.Location = New System.Drawing.Point(295, 6)
        Me.BtnNetReflash.Name = "BtnNetReflash"
        Me.BtnNetReflash.Size = New System.Drawing.Size(62, 27)
        Me.BtnNetReflash.TabIndex = 5
        Me.BtnNetReflash.Text = "Refresh"
        Me.BtnNetReflash.UseVisualStyleBackColor = True
        '
        'BtnSerialReflash
        '
        Me.BtnSerialReflash.AutoSize = True
        Me.BtnSerialReflash.Location = New System.Drawing.Point(295, 6)
        Me.BtnSerialReflash.Name = "BtnSerialReflash"
        Me.BtnSerialReflash.Size = New System.Drawing.Size(62, 27)
        Me.BtnSerialReflash.TabIndex = 7
        Me.BtnSerialReflash.Text = "Refresh"
        Me.BtnSerialReflash.UseVisualStyleBackColor = True
        '
        'FormConnect
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(434, 461)
        Me.Controls.Add(Me.PnlButton)
        Me.Controls.Add(Me.PnlBody)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.KeyPreview = True
        Me.Name = "FormConnect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connect Device"
        Me.PnlButton.ResumeLayout(False)
        Me.PnlChoice.ResumeLayout(False)
        Me.PnlUsbBase.ResumeLayout(False)
        Me.PnlUsbBase.PerformLayout()
        Me.PnlUsbSenior.ResumeLayout(False)
        Me.PnlUsbSenior.PerformLayout()
        Me.GrbCommUsb.ResumeLayout(False)
        Me.PnlNetSenior.ResumeLayout(False)
        Me.PnlNetSenior.PerformLayout()
        Me.PnlNetBase.ResumeLayout(False)
        Me.PnlNetBase.PerformLayout()
        Me.PnlSerialBase.ResumeLayout(False)
        Me.PnlSerialBase.PerformLayout()
        Me.PnlSerialSenior.ResumeLayout(False)
        Me.GrbCommSerial.ResumeLayout(False)
        Me.PnlBody.ResumeLayout(False)
        Me.PnlInterface.ResumeLayout(False)
        Me.GrbCommNet.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents PnlButton As System.Windows.Forms.Panel
    Private WithEvents BtnOK As System.Windows.Forms.Button
    Private WithEvents BtnCancel As System.Windows.Forms.Button
    Private WithEvents CmbCommChoice As System.Windows.Forms.ComboBox
    Private WithEvents PnlChoice As System.Windows.Forms.Panel
    Private WithEvents LblCommChoice As System.Windows.Forms.Label
    Private WithEvents CmbUsbName As System.Windows.Forms.ComboBox
    Private WithEvents LblUsbBase As System.Windows.Forms.Label
    Private WithEvents PnlUsbBase As System.Windows.Forms.Panel
    Private WithEvents TxtUsbPath As System.Windows.Forms.TextBox
    Private WithEvents PnlUsbSenior As System.Windows.Forms.Panel
    Private WithEvents GrbCommUsb As System.Windows.Forms.GroupBox
    Private WithEvents CmbRemoteIP As System.Windows.Forms.ComboBox
    Private WithEvents LblRemoteIP As System.Windows.Forms.Label
    Private WithEvents TxtRemotePort As System.Windows.Forms.TextBox
    Private WithEvents LblRemotePort As System.Windows.Forms.Label
    Private WithEvents PnlNetSenior As System.Windows.Forms.Panel
    Private WithEvents CmbBaudrate As System.Windows.Forms.ComboBox
    Private WithEvents CmbPortName As System.Windows.Forms.ComboBox
    Private WithEvents LblSerialBase As System.Windows.Forms.Label
    Private WithEvents PnlNetBase As System.Windows.Forms.Panel
    Private WithEvents PnlSerialBase As System.Windows.Forms.Panel
    Private WithEvents CmbStopBit As System.Windows.Forms.ComboBox
    Private WithEvents CmbDataBit As System.Windows.Forms.ComboBox
    Private WithEvents CmbParity As System.Windows.Forms.ComboBox
    Private WithEvents LblSerialOther As System.Windows.Forms.Label
    Private WithEvents PnlSerialSenior As System.Windows.Forms.Panel
    Private WithEvents GrbCommSerial As System.Windows.Forms.GroupBox
    Private WithEvents PnlBody As System.Windows.Forms.Panel
    Private WithEvents PnlInterface As System.Windows.Forms.Panel
    Private WithEvents GrbCommNet As System.Windows.Forms.GroupBox
    Private WithEvents BtnUsbReflash As System.Windows.Forms.Button
    Private WithEvents BtnNetReflash As System.Windows.Forms.Button
    Private WithEvents BtnSerialReflash As System.Windows.Forms.Button
End Class
