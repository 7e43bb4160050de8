<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Me.PnlButton = New System.Windows.Forms.Panel()
        Me.PnlAutoRead = New System.Windows.Forms.Panel()
        Me.BtnContinueAuto = New System.Windows.Forms.Button()
        Me.BtnPauseAuto = New System.Windows.Forms.Button()
        Me.PnlCommandRead = New System.Windows.Forms.Panel()
        Me.BtnInventory = New System.Windows.Forms.Button()
        Me.BtnUnselectTag = New System.Windows.Forms.Button()
        Me.BtnSelectTag = New System.Windows.Forms.Button()
        Me.TxtSelectTag = New System.Windows.Forms.TextBox()
        Me.LblSelectTag = New System.Windows.Forms.Label()
        Me.BtnWrite = New System.Windows.Forms.Button()
        Me.TxtAccessPwd = New System.Windows.Forms.TextBox()
        Me.TxtLength = New System.Windows.Forms.TextBox()
        Me.PnlTagList = New System.Windows.Forms.Panel()
        Me.LbxEpcList = New System.Windows.Forms.ListBox()
        Me.PnlTagListSymbol = New System.Windows.Forms.Panel()
        Me.LblEpcListTitle = New System.Windows.Forms.Label()
        Me.BtnEpcListClear = New System.Windows.Forms.Button()
        Me.TxtStart = New System.Windows.Forms.TextBox()
        Me.TxtDataHex = New System.Windows.Forms.TextBox()
        Me.PnlBody = New System.Windows.Forms.Panel()
        Me.LblAttention = New System.Windows.Forms.Label()
        Me.grbRead = New System.Windows.Forms.GroupBox()
        Me.LblDataHex = New System.Windows.Forms.Label()
        Me.BtnRead = New System.Windows.Forms.Button()
        Me.CmbMem = New System.Windows.Forms.ComboBox()
        Me.LblMem = New System.Windows.Forms.Label()
        Me.LblStart = New System.Windows.Forms.Label()
        Me.LblAccessPassword = New System.Windows.Forms.Label()
        Me.LblLength = New System.Windows.Forms.Label()
        Me.PnlTop = New System.Windows.Forms.Panel()
        Me.PnlBase = New System.Windows.Forms.Panel()
        Me.BtnGetBaseInfo = New System.Windows.Forms.Button()
        Me.BtnGetBaseParam = New System.Windows.Forms.Button()
        Me.BtnChangeWorkMode = New System.Windows.Forms.Button()
        Me.BtnComm = New System.Windows.Forms.Button()
        Me.RtxtRes = New System.Windows.Forms.RichTextBox()
        Me.PnlTop2 = New System.Windows.Forms.Panel()
        Me.PnlSenior = New System.Windows.Forms.Panel()
        Me.BtnGetTxPwer = New System.Windows.Forms.Button()
        Me.PnlButton.SuspendLayout()
        Me.PnlAutoRead.SuspendLayout()
        Me.PnlCommandRead.SuspendLayout()
        Me.PnlTagList.SuspendLayout()
        Me.PnlTagListSymbol.SuspendLayout()
        Me.PnlBody.SuspendLayout()
        Me.grbRead.SuspendLayout()
        Me.PnlTop.SuspendLayout()
        Me.PnlBase.SuspendLayout()
        Me.PnlTop2.SuspendLayout()
        Me.PnlSenior.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlButton
        '
        Me.PnlButton.Controls.Add(Me.PnlAutoRead)
        Me.PnlButton.Controls.Add(Me.PnlCommandRead)
        Me.PnlButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlButton.Location = New System.Drawing.Point(246, 0)
        Me.PnlButton.Name = "PnlButton"
        Me.PnlButton.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlButton.Size = New System.Drawing.Size(536, 36)
        Me.PnlButton.TabIndex = 2
        '
        'PnlAutoRead
        '
        Me.PnlAutoRead.AutoSize = True
        Me.PnlAutoRead.Controls.Add(Me.BtnContinueAuto)
        Me.PnlAutoRead.Controls.Add(Me.BtnPauseAuto)
        Me.PnlAutoRead.Dock = System.Windows.Forms.DockStyle.Right
        Me.PnlAutoRead.Enabled = False
        Me.PnlAutoRead.Location = New System.Drawing.Point(113, 3)
        Me.PnlAutoRead.Name = "PnlAutoRead"
        Me.PnlAutoRead.Size = New System.Drawing.Size(280, 30)
        Me.PnlAutoRead.TabIndex = 32
        '
        'BtnContinueAuto
        '
        Me.BtnContinueAuto.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnContinueAuto.Location = New System.Drawing.Point(0, 0)
        Me.BtnContinueAuto.Name = "BtnContinueAuto"
        Me.BtnContinueAuto.Size = New System.Drawing.Size(140, 30)
        Me.BtnContinueAuto.TabIndex = 30
        Me.BtnContinueAuto.Text = "Continue Auto Read"
        Me.BtnContinueAuto.UseVisualStyleBackColor = True
        '
        'BtnPauseAuto
        '
        Me.BtnPauseAuto.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPauseAuto.Location = New System.Drawing.Point(140, 0)
        Me.BtnPauseAuto.Name = "BtnPauseAuto"
        Me.BtnPauseAuto.Size = New System.Drawing.Size(140, 30)
        Me.BtnPauseAuto.TabIndex = 29
        Me.BtnPauseAuto.Text = "Pause Auto Read"
        Me.BtnPauseAuto.UseVisualStyleBackColor = True
        '
        'PnlCommandRead
        '
        Me.PnlCommandRead.AutoSize = True
        Me.PnlCommandRead.Controls.Add(Me.BtnInventory)
        Me.PnlCommandRead.Dock = System.Windows.Forms.DockStyle.Right
        Me.PnlCommandRead.Enabled = False
        Me.PnlCommandRead.Location = New System.Drawing.Point(393, 3)
        Me.PnlCommandRead.Name = "PnlCommandRead"
        Me.PnlCommandRead.Size = New System.Drawing.Size(140, 30)
        Me.PnlCommandRead.TabIndex = 31
        '
        'BtnInventory
        '
        Me.BtnInventory.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnInventory.Location = New System.Drawing.Point(0, 0)
        Me.BtnInventory.Name = "BtnInventory"
        Me.BtnInventory.Size = New System.Drawing.Size(140, 30)
        Me.BtnInventory.TabIndex = 3
        Me.BtnInventory.Text = "Inventory"
        Me.BtnInventory.UseVisualStyleBackColor = True
        '
        'BtnUnselectTag
        '
        Me.BtnUnselectTag.Enabled = False
        Me.BtnUnselectTag.Location = New System.Drawing.Point(388, 138)
        Me.BtnUnselectTag.Name = "BtnUnselectTag"
        Me.BtnUnselectTag.Size = New System.Drawing.Size(120, 30)
        Me.BtnUnselectTag.TabIndex = 25
        Me.BtnUnselectTag.TabStop = False
        Me.BtnUnselectTag.Text = "Unselect"
        Me.BtnUnselectTag.UseVisualStyleBackColor = True
        '
        'BtnSelectTag
        '
        Me.BtnSelectTag.Location = New System.Drawing.Point(7, 138)
        Me.BtnSelectTag.Name = "BtnSelectTag"
        Me.BtnSelectTag.Size = New System.Drawing.Size(120, 30)
        Me.BtnSelectTag.TabIndex = 24
        Me.BtnSelectTag.TabStop = False
        Me.BtnSelectTag.Text = "Select"
        Me.BtnSelectTag.UseVisualStyleBackColor = True
        '
        'TxtSelectTag
        '
        Me.TxtSelectTag.Location = New System.Drawing.Point(106, 19)
        Me.TxtSelectTag.MaxLength = 64
        Me.TxtSelectTag.Name = "TxtSelectTag"
        Me.TxtSelectTag.Size = New System.Drawing.Size(286, 21)
        Me.TxtSelectTag.TabIndex = 23
        Me.TxtSelectTag.TabStop = False
        Me.TxtSelectTag.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LblSelectTag
        '
        Me.LblSelectTag.AutoSize = True
        Me.LblSelectTag.Location = New System.Drawing.Point(12, 22)
        Me.LblSelectTag.Name = "LblSelectTag"
        Me.LblSelectTag.Size = New System.Drawing.Size(71, 12)
        Me.LblSelectTag.TabIndex = 22
        Me.LblSelectTag.Text = "Select Tag:"
        '
        'BtnWrite
        '
        Me.BtnWrite.Location = New System.Drawing.Point(262, 138)
        Me.BtnWrite.Name = "BtnWrite"
        Me.BtnWrite.Size = New System.Drawing.Size(120, 30)
        Me.BtnWrite.TabIndex = 21
        Me.BtnWrite.TabStop = False
        Me.BtnWrite.Text = "&Write"
        Me.BtnWrite.UseVisualStyleBackColor = True
        '
        'TxtAccessPwd
        '
        Me.TxtAccessPwd.Location = New System.Drawing.Point(167, 49)
        Me.TxtAccessPwd.MaxLength = 8
        Me.TxtAccessPwd.Name = "TxtAccessPwd"
        Me.TxtAccessPwd.Size = New System.Drawing.Size(86, 21)
        Me.TxtAccessPwd.TabIndex = 20
        Me.TxtAccessPwd.Text = "00000000"
        Me.TxtAccessPwd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtLength
        '
        Me.TxtLength.Location = New System.Drawing.Point(411, 79)
        Me.TxtLength.Name = "TxtLength"
        Me.TxtLength.Size = New System.Drawing.Size(86, 21)
        Me.TxtLength.TabIndex = 19
        Me.TxtLength.Text = "6"
        Me.TxtLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PnlTagList
        '
        Me.PnlTagList.Controls.Add(Me.LbxEpcList)
        Me.PnlTagList.Controls.Add(Me.PnlTagListSymbol)
        Me.PnlTagList.Dock = System.Windows.Forms.DockStyle.Left
        Me.PnlTagList.Location = New System.Drawing.Point(0, 0)
        Me.PnlTagList.Name = "PnlTagList"
        Me.PnlTagList.Size = New System.Drawing.Size(246, 293)
        Me.PnlTagList.TabIndex = 1
        '
        'LbxEpcList
        '
        Me.LbxEpcList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LbxEpcList.FormattingEnabled = True
        Me.LbxEpcList.ItemHeight = 12
        Me.LbxEpcList.Location = New System.Drawing.Point(0, 36)
        Me.LbxEpcList.Name = "LbxEpcList"
        Me.LbxEpcList.Size = New System.Drawing.Size(246, 257)
        Me.LbxEpcList.TabIndex = 0
        '
        'PnlTagListSymbol
        '
        Me.PnlTagListSymbol.Controls.Add(Me.LblEpcListTitle)
        Me.PnlTagListSymbol.Controls.Add(Me.BtnEpcListClear)
        Me.PnlTagListSymbol.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTagListSymbol.Location = New System.Drawing.Point(0, 0)
        Me.PnlTagListSymbol.Name = "PnlTagListSymbol"
        Me.PnlTagListSymbol.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlTagListSymbol.Size = New System.Drawing.Size(246, 36)
        Me.PnlTagListSymbol.TabIndex = 1
        '
        'LblEpcListTitle
        '
        Me.LblEpcListTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblEpcListTitle.Location = New System.Drawing.Point(3, 3)
        Me.LblEpcListTitle.Name = "LblEpcListTitle"
        Me.LblEpcListTitle.Size = New System.Drawing.Size(165, 30)
        Me.LblEpcListTitle.TabIndex = 0
        Me.LblEpcListTitle.Text = "Tags List:"
        Me.LblEpcListTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnEpcListClear
        '
        Me.BtnEpcListClear.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnEpcListClear.Location = New System.Drawing.Point(168, 3)
        Me.BtnEpcListClear.Name = "BtnEpcListClear"
        Me.BtnEpcListClear.Size = New System.Drawing.Size(75, 30)
        Me.BtnEpcListClear.TabIndex = 2
        Me.BtnEpcListClear.Text = "Clear"
        Me.BtnEpcListClear.UseVisualStyleBackColor = True
        '
        'TxtStart
        '
        Me.TxtStart.Location = New System.Drawing.Point(167, 79)
        Me.TxtStart.Name = "TxtStart"
        Me.TxtStart.Size = New System.Drawing.Size(86, 21)
        Me.TxtStart.TabIndex = 18
        Me.TxtStart.Text = "2"
        Me.TxtStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtDataHex
        '
        Me.TxtDataHex.Location = New System.Drawing.Point(100, 109)
        Me.TxtDataHex.MaxLength = 64
        Me.TxtDataHex.Name = "TxtDataHex"
        Me.TxtDataHex.Size = New System.Drawing.Size(397, 21)
        Me.TxtDataHex.TabIndex = 17
        Me.TxtDataHex.TabStop = False
        Me.TxtDataHex.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PnlBody
        '
        Me.PnlBody.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlBody.Controls.Add(Me.LblAttention)
        Me.PnlBody.Controls.Add(Me.grbRead)
        Me.PnlBody.Controls.Add(Me.PnlButton)
        Me.PnlBody.Controls.Add(Me.PnlTagList)
        Me.PnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlBody.Location = New System.Drawing.Point(0, 72)
        Me.PnlBody.Name = "PnlBody"
        Me.PnlBody.Size = New System.Drawing.Size(784, 295)
        Me.PnlBody.TabIndex = 21
        '
        'LblAttention
        '
        Me.LblAttention.AutoSize = True
        Me.LblAttention.Location = New System.Drawing.Point(279, 240)
        Me.LblAttention.Name = "LblAttention"
        Me.LblAttention.Size = New System.Drawing.Size(437, 12)
        Me.LblAttention.TabIndex = 20
        Me.LblAttention.Text = "Writting tag process : Inventory -->Select-->Write-->Unselect-->Invetory"
        '
        'grbRead
        '
        Me.grbRead.AutoSize = True
        Me.grbRead.Controls.Add(Me.BtnUnselectTag)
        Me.grbRead.Controls.Add(Me.BtnSelectTag)
        Me.grbRead.Controls.Add(Me.TxtSelectTag)
        Me.grbRead.Controls.Add(Me.LblSelectTag)
        Me.grbRead.Controls.Add(Me.BtnWrite)
        Me.grbRead.Controls.Add(Me.TxtAccessPwd)
        Me.grbRead.Controls.Add(Me.TxtLength)
        Me.grbRead.Controls.Add(Me.TxtStart)
        Me.grbRead.Controls.Add(Me.TxtDataHex)
        Me.grbRead.Controls.Add(Me.LblDataHex)
        Me.grbRead.Controls.Add(Me.BtnRead)
        Me.grbRead.Controls.Add(Me.CmbMem)
        Me.grbRead.Controls.Add(Me.LblMem)
        Me.grbRead.Controls.Add(Me.LblStart)
        Me.grbRead.Controls.Add(Me.LblAccessPassword)
        Me.grbRead.Controls.Add(Me.LblLength)
        Me.grbRead.Dock = System.Windows.Forms.DockStyle.Top
        Me.grbRead.Location = New System.Drawing.Point(246, 36)
        Me.grbRead.Name = "grbRead"
        Me.grbRead.Size = New System.Drawing.Size(536, 188)
        Me.grbRead.TabIndex = 19
        Me.grbRead.TabStop = False
        Me.grbRead.Text = "EPC(GEN 2) Read && Write"
        '
        'LblDataHex
        '
        Me.LblDataHex.AutoSize = True
        Me.LblDataHex.Location = New System.Drawing.Point(12, 112)
        Me.LblDataHex.Name = "LblDataHex"
        Me.LblDataHex.Size = New System.Drawing.Size(65, 12)
        Me.LblDataHex.TabIndex = 16
        Me.LblDataHex.Text = "Data(Hex):"
        '
        'BtnRead
        '
        Me.BtnRead.Location = New System.Drawing.Point(133, 138)
        Me.BtnRead.Name = "BtnRead"
        Me.BtnRead.Size = New System.Drawing.Size(120, 30)
        Me.BtnRead.TabIndex = 4
        Me.BtnRead.TabStop = False
        Me.BtnRead.Text = "&Read"
        Me.BtnRead.UseVisualStyleBackColor = True
        '
        'CmbMem
        '
        Me.CmbMem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMem.FormattingEnabled = True
        Me.CmbMem.Items.AddRange(New Object() {"0-Reserved", "1-EPC", "2-TID", "3-User"})
        Me.CmbMem.Location = New System.Drawing.Point(411, 49)
        Me.CmbMem.Name = "CmbMem"
        Me.CmbMem.Size = New System.Drawing.Size(86, 20)
        Me.CmbMem.TabIndex = 0
        Me.CmbMem.TabStop = False
        '
        'LblMem
        '
        Me.LblMem.AutoSize = True
        Me.LblMem.Location = New System.Drawing.Point(259, 52)
        Me.LblMem.Name = "LblMem"
        Me.LblMem.Size = New System.Drawing.Size(83, 12)
        Me.LblMem.TabIndex = 5
        Me.LblMem.Text = "Target Memory"
        '
        'LblStart
        '
        Me.LblStart.AutoSize = True
        Me.LblStart.Location = New System.Drawing.Point(12, 82)
        Me.LblStart.Name = "LblStart"
        Me.LblStart.Size = New System.Drawing.Size(149, 12)
        Me.LblStart.TabIndex = 6
        Me.LblStart.Text = "Start Address (Word Ptr)"
        '
        'LblAccessPassword
        '
        Me.LblAccessPassword.AutoSize = True
        Me.LblAccessPassword.Location = New System.Drawing.Point(12, 52)
        Me.LblAccessPassword.Name = "LblAccessPassword"
        Me.LblAccessPassword.Size = New System.Drawing.Size(71, 12)
        Me.LblAccessPassword.TabIndex = 9
        Me.LblAccessPassword.Text = "Access Pwd:"
        '
        'LblLength
        '
        Me.LblLength.AutoSize = True
        Me.LblLength.Location = New System.Drawing.Point(259, 82)
        Me.LblLength.Name = "LblLength"
        Me.LblLength.Size = New System.Drawing.Size(119, 12)
        Me.LblLength.TabIndex = 7
        Me.LblLength.Text = "Length (Word Count)"
        '
        'PnlTop
        '
        Me.PnlTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlTop.Controls.Add(Me.PnlBase)
        Me.PnlTop.Controls.Add(Me.BtnComm)
        Me.PnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTop.Location = New System.Drawing.Point(0, 0)
        Me.PnlTop.Name = "PnlTop"
        Me.PnlTop.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlTop.Size = New System.Drawing.Size(784, 36)
        Me.PnlTop.TabIndex = 20
        '
        'PnlBase
        '
        Me.PnlBase.AutoSize = True
        Me.PnlBase.Controls.Add(Me.BtnGetBaseInfo)
        Me.PnlBase.Controls.Add(Me.BtnGetBaseParam)
        Me.PnlBase.Controls.Add(Me.BtnChangeWorkMode)
        Me.PnlBase.Dock = System.Windows.Forms.DockStyle.Right
        Me.PnlBase.Location = New System.Drawing.Point(359, 3)
        Me.PnlBase.Name = "PnlBase"
        Me.PnlBase.Size = New System.Drawing.Size(420, 28)
        Me.PnlBase.TabIndex = 2
        '
        'BtnGetBaseInfo
        '
        Me.BtnGetBaseInfo.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnGetBaseInfo.Location = New System.Drawing.Point(0, 0)
        Me.BtnGetBaseInfo.Name = "BtnGetBaseInfo"
        Me.BtnGetBaseInfo.Size = New System.Drawing.Size(140, 28)
        Me.BtnGetBaseInfo.TabIndex = 31
        Me.BtnGetBaseInfo.Text = "Get Info"
        Me.BtnGetBaseInfo.UseVisualStyleBackColor = True
        '
        'BtnGetBaseParam
        '
        Me.BtnGetBaseParam.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnGetBaseParam.Enabled = False
        Me.BtnGetBaseParam.Location = New System.Drawing.Point(140, 0)
        Me.BtnGetBaseParam.Name = "BtnGetBaseParam"
        Me.BtnGetBaseParam.Size = New System.Drawing.Size(140, 28)
        Me.BtnGetBaseParam.TabIndex = 32
        Me.BtnGetBaseParam.Text = "Get Params"
        Me.BtnGetBaseParam.UseVisualStyleBackColor = True
        '
        'BtnChangeWorkMode
        '
        Me.BtnChangeWorkMode.AutoSize = True
        Me.BtnChangeWorkMode.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnChangeWorkMode.Enabled = False
        Me.BtnChangeWorkMode.Location = New System.Drawing.Point(280, 0)
        Me.BtnChangeWorkMode.Name = "BtnChangeWorkMode"
        Me.BtnChangeWorkMode.Size = New System.Drawing.Size(140, 28)
        Me.BtnChangeWorkMode.TabIndex = 33
        Me.BtnChangeWorkMode.Text = "Switch to Active"
        Me.BtnChangeWorkMode.UseVisualStyleBackColor = True
        '
        'BtnComm
        '
        Me.BtnComm.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnComm.Location = New System.Drawing.Point(3, 3)
        Me.BtnComm.Name = "BtnComm"
        Me.BtnComm.Size = New System.Drawing.Size(243, 28)
        Me.BtnComm.TabIndex = 1
        Me.BtnComm.Text = "Connect Device"
        Me.BtnComm.UseVisualStyleBackColor = True
        '
        'RtxtRes
        '
        Me.RtxtRes.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RtxtRes.Location = New System.Drawing.Point(0, 367)
        Me.RtxtRes.Name = "RtxtRes"
        Me.RtxtRes.Size = New System.Drawing.Size(784, 194)
        Me.RtxtRes.TabIndex = 22
        Me.RtxtRes.Text = ""
        '
        'PnlTop2
        '
        Me.PnlTop2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlTop2.Controls.Add(Me.PnlSenior)
        Me.PnlTop2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTop2.Location = New System.Drawing.Point(0, 36)
        Me.PnlTop2.Name = "PnlTop2"
        Me.PnlTop2.Padding = New System.Windows.Forms.Padding(3)
        Me.PnlTop2.Size = New System.Drawing.Size(784, 36)
        Me.PnlTop2.TabIndex = 23
        '
        'PnlSenior
        '
        Me.PnlSenior.AutoSize = True
        Me.PnlSenior.Controls.Add(Me.BtnGetTxPwer)
        Me.PnlSenior.Dock = System.Windows.Forms.DockStyle.Right
        Me.PnlSenior.Location = New System.Drawing.Point(639, 3)
        Me.PnlSenior.Name = "PnlSenior"
        Me.PnlSenior.Size = New System.Drawing.Size(140, 28)
        Me.PnlSenior.TabIndex = 2
        '
        'BtnGetTxPwer
        '
        Me.BtnGetTxPwer.AutoSize = True
        Me.BtnGetTxPwer.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnGetTxPwer.Enabled = False
        Me.BtnGetTxPwer.Location = New System.Drawing.Point(0, 0)
        Me.BtnGetTxPwer.Name = "BtnGetTxPwer"
        Me.BtnGetTxPwer.Size = New System.Drawing.Size(140, 28)
        Me.BtnGetTxPwer.TabIndex = 33
        Me.BtnGetTxPwer.Text = "GetTxPwer"
        Me.BtnGetTxPwer.UseVisualStyleBackColor = True
        '
        'FormMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.PnlBody)
        Me.Controls.Add(Me.RtxtRes)
        Me.Controls.Add(Me.PnlTop2)
        Me.Controls.Add(Me.PnlTop)
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quick Demo"
        Me.PnlButton.ResumeLayout(False)
        Me.PnlButton.PerformLayout()
        Me.PnlAutoRead.ResumeLayout(False)
        Me.PnlCommandRead.ResumeLayout(False)
        Me.PnlTagList.ResumeLayout(False)
        Me.PnlTagListSymbol.ResumeLayout(False)
        Me.PnlBody.ResumeLayout(False)
        Me.PnlBody.PerformLayout()
        Me.grbRead.ResumeLayout(False)
        Me.grbRead.PerformLayout()
        Me.PnlTop.ResumeLayout(False)
        Me.PnlTop.PerformLayout()
        Me.PnlBase.ResumeLayout(False)
        Me.PnlBase.PerformLayout()
        Me.PnlTop2.ResumeLayout(False)
        Me.PnlTop2.PerformLayout()
        Me.PnlSenior.ResumeLayout(False)
        Me.PnlSenior.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents PnlButton As System.Windows.Forms.Panel
    Private WithEvents PnlAutoRead As System.Windows.Forms.Panel
    Private WithEvents BtnContinueAuto As System.Windows.Forms.Button
    Private WithEvents BtnPauseAuto As System.Windows.Forms.Button
    Private WithEvents PnlCommandRead As System.Windows.Forms.Panel
    Private WithEvents BtnInventory As System.Windows.Forms.Button
    Private WithEvents BtnUnselectTag As System.Windows.Forms.Button
    Private WithEvents BtnSelectTag As System.Windows.Forms.Button
    Private WithEvents TxtSelectTag As System.Windows.Forms.TextBox
    Private WithEvents LblSelectTag As System.Windows.Forms.Label
    Private WithEvents BtnWrite As System.Windows.Forms.Button
    Private WithEvents TxtAccessPwd As System.Windows.Forms.TextBox
    Private WithEvents TxtLength As System.Windows.Forms.TextBox
    Private WithEvents PnlTagList As System.Windows.Forms.Panel
    Private WithEvents LbxEpcList As System.Windows.Forms.ListBox
    Private WithEvents PnlTagListSymbol As System.Windows.Forms.Panel
    Private WithEvents LblEpcListTitle As System.Windows.Forms.Label
    Private WithEvents BtnEpcListClear As System.Windows.Forms.Button
    Private WithEvents TxtStart As System.Windows.Forms.TextBox
    Private WithEvents TxtDataHex As System.Windows.Forms.TextBox
    Private WithEvents PnlBody As System.Windows.Forms.Panel
    Private WithEvents grbRead As System.Windows.Forms.GroupBox
    Private WithEvents LblDataHex As System.Windows.Forms.Label
    Private WithEvents BtnRead As System.Windows.Forms.Button
    Private WithEvents CmbMem As System.Windows.Forms.ComboBox
    Private WithEvents LblMem As System.Windows.Forms.Label
    Private WithEvents LblStart As System.Windows.Forms.Label
    Private WithEvents LblAccessPassword As System.Windows.Forms.Label
    Private WithEvents LblLength As System.Windows.Forms.Label
    Private WithEvents PnlTop As System.Windows.Forms.Panel
    Private WithEvents PnlBase As System.Windows.Forms.Panel
    Private WithEvents BtnGetBaseInfo As System.Windows.Forms.Button
    Private WithEvents BtnGetBaseParam As System.Windows.Forms.Button
    Private WithEvents BtnChangeWorkMode As System.Windows.Forms.Button
    Private WithEvents BtnComm As System.Windows.Forms.Button
    Private WithEvents RtxtRes As System.Windows.Forms.RichTextBox
    Friend WithEvents LblAttention As System.Windows.Forms.Label
    Private WithEvents PnlTop2 As System.Windows.Forms.Panel
    Private WithEvents PnlSenior As System.Windows.Forms.Panel
    Private WithEvents BtnGetTxPwer As System.Windows.Forms.Button

End Class
