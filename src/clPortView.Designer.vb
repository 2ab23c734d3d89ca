<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clPortView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CRC_NMEA = New System.Windows.Forms.CheckBox
        Me.nudTimeCikl = New System.Windows.Forms.NumericUpDown
        Me.btnCikl = New System.Windows.Forms.Button
        Me.RTS = New System.Windows.Forms.CheckBox
        Me.DTR = New System.Windows.Forms.CheckBox
        Me._2 = New System.Windows.Forms.CheckBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.btnCTRL_z = New System.Windows.Forms.Button
        Me.CTRL_Z = New System.Windows.Forms.CheckBox
        Me.chOnlyLog = New System.Windows.Forms.CheckBox
        Me.chASC = New System.Windows.Forms.CheckBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.CRC16_RB = New System.Windows.Forms.RadioButton
        Me.CRC8_RB = New System.Windows.Forms.RadioButton
        Me.chkBin = New System.Windows.Forms.CheckBox
        Me.LF = New System.Windows.Forms.CheckBox
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Handshake = New System.Windows.Forms.ComboBox
        Me.BaudRate = New System.Windows.Forms.ComboBox
        Me.DataBits = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.StopBits = New System.Windows.Forms.ComboBox
        Me.Parity = New System.Windows.Forms.ComboBox
        Me.Port = New System.Windows.Forms.ComboBox
        Me.Hex = New System.Windows.Forms.CheckBox
        Me.btnClear = New System.Windows.Forms.Button
        Me.Upper = New System.Windows.Forms.CheckBox
        Me.CheckSum = New System.Windows.Forms.CheckBox
        Me.CR = New System.Windows.Forms.CheckBox
        Me.btnSend = New System.Windows.Forms.Button
        Me.txtSend = New System.Windows.Forms.TextBox
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.nudTimeCikl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DataBits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CRC_NMEA)
        Me.Panel1.Controls.Add(Me.nudTimeCikl)
        Me.Panel1.Controls.Add(Me.btnCikl)
        Me.Panel1.Controls.Add(Me.RTS)
        Me.Panel1.Controls.Add(Me.DTR)
        Me.Panel1.Controls.Add(Me._2)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.NumericUpDown1)
        Me.Panel1.Controls.Add(Me.btnCTRL_z)
        Me.Panel1.Controls.Add(Me.CTRL_Z)
        Me.Panel1.Controls.Add(Me.chOnlyLog)
        Me.Panel1.Controls.Add(Me.chASC)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.CRC16_RB)
        Me.Panel1.Controls.Add(Me.CRC8_RB)
        Me.Panel1.Controls.Add(Me.chkBin)
        Me.Panel1.Controls.Add(Me.LF)
        Me.Panel1.Controls.Add(Me.btnOpen)
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Hex)
        Me.Panel1.Controls.Add(Me.btnClear)
        Me.Panel1.Controls.Add(Me.Upper)
        Me.Panel1.Controls.Add(Me.CheckSum)
        Me.Panel1.Controls.Add(Me.CR)
        Me.Panel1.Controls.Add(Me.btnSend)
        Me.Panel1.Controls.Add(Me.txtSend)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(310, 628)
        Me.Panel1.TabIndex = 7
        '
        'CRC_NMEA
        '
        Me.CRC_NMEA.AutoSize = True
        Me.CRC_NMEA.Location = New System.Drawing.Point(175, 178)
        Me.CRC_NMEA.Name = "CRC_NMEA"
        Me.CRC_NMEA.Size = New System.Drawing.Size(82, 17)
        Me.CRC_NMEA.TabIndex = 32
        Me.CRC_NMEA.Text = "CRC NMEA"
        Me.CRC_NMEA.UseVisualStyleBackColor = True
        Me.CRC_NMEA.Visible = False
        '
        'nudTimeCikl
        '
        Me.nudTimeCikl.Location = New System.Drawing.Point(227, 89)
        Me.nudTimeCikl.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudTimeCikl.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudTimeCikl.Name = "nudTimeCikl"
        Me.nudTimeCikl.Size = New System.Drawing.Size(73, 20)
        Me.nudTimeCikl.TabIndex = 31
        Me.nudTimeCikl.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'btnCikl
        '
        Me.btnCikl.BackColor = System.Drawing.Color.Gainsboro
        Me.btnCikl.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnCikl.Location = New System.Drawing.Point(118, 89)
        Me.btnCikl.Name = "btnCikl"
        Me.btnCikl.Size = New System.Drawing.Size(103, 20)
        Me.btnCikl.TabIndex = 30
        Me.btnCikl.Tag = "False"
        Me.btnCikl.Text = "Начать цикл"
        Me.btnCikl.UseVisualStyleBackColor = False
        '
        'RTS
        '
        Me.RTS.AutoSize = True
        Me.RTS.Checked = True
        Me.RTS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RTS.Location = New System.Drawing.Point(179, 248)
        Me.RTS.Name = "RTS"
        Me.RTS.Size = New System.Drawing.Size(48, 17)
        Me.RTS.TabIndex = 29
        Me.RTS.Text = "RTS"
        Me.RTS.UseVisualStyleBackColor = True
        '
        'DTR
        '
        Me.DTR.AutoSize = True
        Me.DTR.Checked = True
        Me.DTR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DTR.Location = New System.Drawing.Point(127, 248)
        Me.DTR.Name = "DTR"
        Me.DTR.Size = New System.Drawing.Size(49, 17)
        Me.DTR.TabIndex = 29
        Me.DTR.Text = "DTR"
        Me.DTR.UseVisualStyleBackColor = True
        '
        '_2
        '
        Me._2.AutoSize = True
        Me._2.Location = New System.Drawing.Point(12, 92)
        Me._2.Name = "_2"
        Me._2.Size = New System.Drawing.Size(100, 17)
        Me._2.TabIndex = 28
        Me._2.Text = "(CR and LF) x 2"
        Me._2.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label7.Location = New System.Drawing.Point(8, 250)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(113, 12)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Пауза мужду символами"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(11, 265)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(66, 20)
        Me.NumericUpDown1.TabIndex = 26
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnCTRL_z
        '
        Me.btnCTRL_z.Font = New System.Drawing.Font("Microsoft Sans Serif", 3.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnCTRL_z.Location = New System.Drawing.Point(273, 177)
        Me.btnCTRL_z.Name = "btnCTRL_z"
        Me.btnCTRL_z.Size = New System.Drawing.Size(27, 10)
        Me.btnCTRL_z.TabIndex = 25
        Me.btnCTRL_z.UseVisualStyleBackColor = True
        Me.btnCTRL_z.Visible = False
        '
        'CTRL_Z
        '
        Me.CTRL_Z.AutoSize = True
        Me.CTRL_Z.Location = New System.Drawing.Point(200, 115)
        Me.CTRL_Z.Name = "CTRL_Z"
        Me.CTRL_Z.Size = New System.Drawing.Size(107, 17)
        Me.CTRL_Z.TabIndex = 24
        Me.CTRL_Z.Text = "Добавить Ctrl+Z"
        Me.CTRL_Z.UseVisualStyleBackColor = True
        '
        'chOnlyLog
        '
        Me.chOnlyLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chOnlyLog.AutoSize = True
        Me.chOnlyLog.Location = New System.Drawing.Point(12, 562)
        Me.chOnlyLog.Name = "chOnlyLog"
        Me.chOnlyLog.Size = New System.Drawing.Size(84, 17)
        Me.chOnlyLog.TabIndex = 23
        Me.chOnlyLog.Text = "Только Log"
        Me.chOnlyLog.UseVisualStyleBackColor = True
        '
        'chASC
        '
        Me.chASC.AutoSize = True
        Me.chASC.Location = New System.Drawing.Point(11, 161)
        Me.chASC.Name = "chASC"
        Me.chASC.Size = New System.Drawing.Size(121, 17)
        Me.chASC.TabIndex = 22
        Me.chASC.Text = "Отображать в ASC"
        Me.chASC.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(179, 199)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(118, 23)
        Me.Button3.TabIndex = 21
        Me.Button3.Text = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(179, 226)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(119, 23)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "Запрос/Ответ"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'CRC16_RB
        '
        Me.CRC16_RB.AccessibleDescription = ""
        Me.CRC16_RB.AutoSize = True
        Me.CRC16_RB.Enabled = False
        Me.CRC16_RB.Location = New System.Drawing.Point(234, 155)
        Me.CRC16_RB.Name = "CRC16_RB"
        Me.CRC16_RB.Size = New System.Drawing.Size(59, 17)
        Me.CRC16_RB.TabIndex = 19
        Me.CRC16_RB.Text = "CRC16"
        Me.CRC16_RB.UseVisualStyleBackColor = True
        '
        'CRC8_RB
        '
        Me.CRC8_RB.AutoSize = True
        Me.CRC8_RB.Checked = True
        Me.CRC8_RB.Enabled = False
        Me.CRC8_RB.Location = New System.Drawing.Point(175, 155)
        Me.CRC8_RB.Name = "CRC8_RB"
        Me.CRC8_RB.Size = New System.Drawing.Size(53, 17)
        Me.CRC8_RB.TabIndex = 19
        Me.CRC8_RB.TabStop = True
        Me.CRC8_RB.Text = "CRC8"
        Me.CRC8_RB.UseVisualStyleBackColor = True
        '
        'chkBin
        '
        Me.chkBin.AutoSize = True
        Me.chkBin.Location = New System.Drawing.Point(11, 230)
        Me.chkBin.Name = "chkBin"
        Me.chkBin.Size = New System.Drawing.Size(127, 17)
        Me.chkBin.TabIndex = 18
        Me.chkBin.Text = "Бинарный протокол"
        Me.chkBin.UseVisualStyleBackColor = True
        '
        'LF
        '
        Me.LF.AutoSize = True
        Me.LF.Checked = True
        Me.LF.CheckState = System.Windows.Forms.CheckState.Checked
        Me.LF.Location = New System.Drawing.Point(106, 115)
        Me.LF.Name = "LF"
        Me.LF.Size = New System.Drawing.Size(91, 17)
        Me.LF.TabIndex = 17
        Me.LF.Text = "Добавить LF"
        Me.LF.UseVisualStyleBackColor = True
        '
        'btnOpen
        '
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.Location = New System.Drawing.Point(222, 558)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(75, 23)
        Me.btnOpen.TabIndex = 16
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Enabled = False
        Me.btnClose.Location = New System.Drawing.Point(141, 558)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 15
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.Handshake)
        Me.GroupBox1.Controls.Add(Me.BaudRate)
        Me.GroupBox1.Controls.Add(Me.DataBits)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.StopBits)
        Me.GroupBox1.Controls.Add(Me.Parity)
        Me.GroupBox1.Controls.Add(Me.Port)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 361)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(286, 191)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Порт"
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button2.Location = New System.Drawing.Point(48, 19)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(18, 18)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "R"
        Me.Button2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Handshake
        '
        Me.Handshake.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Handshake.FormattingEnabled = True
        Me.Handshake.Location = New System.Drawing.Point(78, 153)
        Me.Handshake.Name = "Handshake"
        Me.Handshake.Size = New System.Drawing.Size(202, 21)
        Me.Handshake.TabIndex = 6
        '
        'BaudRate
        '
        Me.BaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BaudRate.FormattingEnabled = True
        Me.BaudRate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.BaudRate.Location = New System.Drawing.Point(78, 46)
        Me.BaudRate.Name = "BaudRate"
        Me.BaudRate.Size = New System.Drawing.Size(202, 21)
        Me.BaudRate.TabIndex = 3
        '
        'DataBits
        '
        Me.DataBits.Location = New System.Drawing.Point(78, 73)
        Me.DataBits.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.DataBits.Minimum = New Decimal(New Integer() {7, 0, 0, 0})
        Me.DataBits.Name = "DataBits"
        Me.DataBits.Size = New System.Drawing.Size(202, 20)
        Me.DataBits.TabIndex = 2
        Me.DataBits.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 156)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Handshake"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "StopBits"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Parity"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "BaudRate"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "DataBits"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Port"
        '
        'StopBits
        '
        Me.StopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StopBits.FormattingEnabled = True
        Me.StopBits.Location = New System.Drawing.Point(78, 126)
        Me.StopBits.Name = "StopBits"
        Me.StopBits.Size = New System.Drawing.Size(202, 21)
        Me.StopBits.TabIndex = 0
        '
        'Parity
        '
        Me.Parity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Parity.FormattingEnabled = True
        Me.Parity.Location = New System.Drawing.Point(78, 99)
        Me.Parity.Name = "Parity"
        Me.Parity.Size = New System.Drawing.Size(202, 21)
        Me.Parity.TabIndex = 0
        '
        'Port
        '
        Me.Port.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Port.FormattingEnabled = True
        Me.Port.Location = New System.Drawing.Point(78, 19)
        Me.Port.Name = "Port"
        Me.Port.Size = New System.Drawing.Size(202, 21)
        Me.Port.TabIndex = 0
        '
        'Hex
        '
        Me.Hex.AutoSize = True
        Me.Hex.Location = New System.Drawing.Point(11, 207)
        Me.Hex.Name = "Hex"
        Me.Hex.Size = New System.Drawing.Size(157, 17)
        Me.Hex.TabIndex = 13
        Me.Hex.Text = "Показывать код символа"
        Me.Hex.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(12, 593)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(286, 23)
        Me.btnClear.TabIndex = 12
        Me.btnClear.Text = "Очистить"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'Upper
        '
        Me.Upper.AutoSize = True
        Me.Upper.Checked = True
        Me.Upper.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Upper.Location = New System.Drawing.Point(11, 184)
        Me.Upper.Name = "Upper"
        Me.Upper.Size = New System.Drawing.Size(111, 17)
        Me.Upper.TabIndex = 11
        Me.Upper.Text = "Верхний регистр"
        Me.Upper.UseVisualStyleBackColor = True
        '
        'CheckSum
        '
        Me.CheckSum.AutoSize = True
        Me.CheckSum.Checked = True
        Me.CheckSum.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckSum.Location = New System.Drawing.Point(11, 138)
        Me.CheckSum.Name = "CheckSum"
        Me.CheckSum.Size = New System.Drawing.Size(183, 17)
        Me.CheckSum.TabIndex = 10
        Me.CheckSum.Text = "Добавить контрольную сумму "
        Me.CheckSum.UseVisualStyleBackColor = True
        '
        'CR
        '
        Me.CR.AutoSize = True
        Me.CR.Checked = True
        Me.CR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CR.Location = New System.Drawing.Point(11, 115)
        Me.CR.Name = "CR"
        Me.CR.Size = New System.Drawing.Size(94, 17)
        Me.CR.TabIndex = 9
        Me.CR.Text = "Добавить CR"
        Me.CR.UseVisualStyleBackColor = True
        '
        'btnSend
        '
        Me.btnSend.Enabled = False
        Me.btnSend.Location = New System.Drawing.Point(89, 265)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(210, 23)
        Me.btnSend.TabIndex = 8
        Me.btnSend.Text = "Отправить"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'txtSend
        '
        Me.txtSend.Location = New System.Drawing.Point(12, 3)
        Me.txtSend.Multiline = True
        Me.txtSend.Name = "txtSend"
        Me.txtSend.Size = New System.Drawing.Size(286, 75)
        Me.txtSend.TabIndex = 6
        Me.txtSend.Text = "$00M"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Location = New System.Drawing.Point(310, 0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(532, 628)
        Me.RichTextBox1.TabIndex = 8
        Me.RichTextBox1.Text = ""
        '
        'clPortView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "clPortView"
        Me.Size = New System.Drawing.Size(842, 628)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nudTimeCikl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DataBits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LF As System.Windows.Forms.CheckBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Handshake As System.Windows.Forms.ComboBox
    Friend WithEvents BaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents DataBits As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StopBits As System.Windows.Forms.ComboBox
    Friend WithEvents Parity As System.Windows.Forms.ComboBox
    Friend WithEvents Port As System.Windows.Forms.ComboBox
    Friend WithEvents Hex As System.Windows.Forms.CheckBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Upper As System.Windows.Forms.CheckBox
    Friend WithEvents CheckSum As System.Windows.Forms.CheckBox
    Friend WithEvents CR As System.Windows.Forms.CheckBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents txtSend As System.Windows.Forms.TextBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents chkBin As System.Windows.Forms.CheckBox
    Friend WithEvents CRC16_RB As System.Windows.Forms.RadioButton
    Friend WithEvents CRC8_RB As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents chASC As System.Windows.Forms.CheckBox
    Friend WithEvents chOnlyLog As System.Windows.Forms.CheckBox
    Friend WithEvents CTRL_Z As System.Windows.Forms.CheckBox
    Friend WithEvents btnCTRL_z As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _2 As System.Windows.Forms.CheckBox
    Friend WithEvents DTR As System.Windows.Forms.CheckBox
    Friend WithEvents RTS As System.Windows.Forms.CheckBox
    Friend WithEvents nudTimeCikl As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnCikl As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CRC_NMEA As System.Windows.Forms.CheckBox

End Class
