<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBL2App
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBL2App))
        Me.btnRead = New System.Windows.Forms.Button()
        Me.btnChart = New System.Windows.Forms.Button()
        Me.btnShowLog = New System.Windows.Forms.Button()
        Me.chkHold = New System.Windows.Forms.CheckBox()
        Me.chkBeep = New System.Windows.Forms.CheckBox()
        Me.txtRhLo = New System.Windows.Forms.TextBox()
        Me.txtLogDesc = New System.Windows.Forms.TextBox()
        Me.txtRhHi = New System.Windows.Forms.TextBox()
        Me.txtLogStart = New System.Windows.Forms.TextBox()
        Me.capSn = New System.Windows.Forms.Label()
        Me.capLogStart = New System.Windows.Forms.Label()
        Me.capLogDesc = New System.Windows.Forms.Label()
        Me.capInterval = New System.Windows.Forms.Label()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.capRhAlarm = New System.Windows.Forms.Label()
        Me.txtSn = New System.Windows.Forms.TextBox()
        Me.cboInterval = New System.Windows.Forms.ComboBox()
        Me.capRhHi = New System.Windows.Forms.Label()
        Me.capRhLo = New System.Windows.Forms.Label()
        Me.capTempLo = New System.Windows.Forms.Label()
        Me.capTempHi = New System.Windows.Forms.Label()
        Me.capTempAlarm = New System.Windows.Forms.Label()
        Me.txtTempHi = New System.Windows.Forms.TextBox()
        Me.txtTempLo = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.btnNewLog = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnInitTest = New System.Windows.Forms.Button()
        Me.btnStorage = New System.Windows.Forms.Button()
        Me.picBattery = New System.Windows.Forms.PictureBox()
        Me.capBattery = New System.Windows.Forms.Label()
        Me.capEmcLo = New System.Windows.Forms.Label()
        Me.capEmcHi = New System.Windows.Forms.Label()
        Me.capEmcAlarm = New System.Windows.Forms.Label()
        Me.txtEmcHi = New System.Windows.Forms.TextBox()
        Me.txtEmcLo = New System.Windows.Forms.TextBox()
        Me.btnResetAlarms = New System.Windows.Forms.Button()
        Me.lblShowRhAlarm = New System.Windows.Forms.Label()
        Me.lblShowTempAlarm = New System.Windows.Forms.Label()
        Me.lblShowEmcAlarm = New System.Windows.Forms.Label()
        Me.picDivider1 = New System.Windows.Forms.PictureBox()
        Me.picDivider2 = New System.Windows.Forms.PictureBox()
        Me.btnFirmware = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnTimingTest = New System.Windows.Forms.Button()
        CType(Me.picBattery, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDivider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDivider2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(214, 18)
        Me.btnRead.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(87, 22)
        Me.btnRead.TabIndex = 0
        Me.btnRead.Text = "Read Device"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'btnChart
        '
        Me.btnChart.Location = New System.Drawing.Point(214, 45)
        Me.btnChart.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnChart.Name = "btnChart"
        Me.btnChart.Size = New System.Drawing.Size(87, 22)
        Me.btnChart.TabIndex = 1
        Me.btnChart.Text = "Show Chart"
        Me.btnChart.UseVisualStyleBackColor = True
        '
        'btnShowLog
        '
        Me.btnShowLog.Location = New System.Drawing.Point(214, 72)
        Me.btnShowLog.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnShowLog.Name = "btnShowLog"
        Me.btnShowLog.Size = New System.Drawing.Size(87, 22)
        Me.btnShowLog.TabIndex = 2
        Me.btnShowLog.Text = "Show Log"
        Me.btnShowLog.UseVisualStyleBackColor = True
        '
        'chkHold
        '
        Me.chkHold.AutoSize = True
        Me.chkHold.Location = New System.Drawing.Point(474, 66)
        Me.chkHold.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.chkHold.Name = "chkHold"
        Me.chkHold.Size = New System.Drawing.Size(82, 17)
        Me.chkHold.TabIndex = 3
        Me.chkHold.Text = "Hold Alarms"
        Me.chkHold.UseVisualStyleBackColor = True
        '
        'chkBeep
        '
        Me.chkBeep.AutoSize = True
        Me.chkBeep.Location = New System.Drawing.Point(473, 92)
        Me.chkBeep.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.chkBeep.Name = "chkBeep"
        Me.chkBeep.Size = New System.Drawing.Size(91, 17)
        Me.chkBeep.TabIndex = 4
        Me.chkBeep.Text = "Sound Alarms"
        Me.chkBeep.UseVisualStyleBackColor = True
        '
        'txtRhLo
        '
        Me.txtRhLo.Location = New System.Drawing.Point(388, 46)
        Me.txtRhLo.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtRhLo.Name = "txtRhLo"
        Me.txtRhLo.Size = New System.Drawing.Size(48, 20)
        Me.txtRhLo.TabIndex = 5
        '
        'txtLogDesc
        '
        Me.txtLogDesc.Location = New System.Drawing.Point(11, 136)
        Me.txtLogDesc.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtLogDesc.MaxLength = 32
        Me.txtLogDesc.Name = "txtLogDesc"
        Me.txtLogDesc.Size = New System.Drawing.Size(193, 20)
        Me.txtLogDesc.TabIndex = 6
        '
        'txtRhHi
        '
        Me.txtRhHi.Location = New System.Drawing.Point(334, 46)
        Me.txtRhHi.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtRhHi.Name = "txtRhHi"
        Me.txtRhHi.Size = New System.Drawing.Size(51, 20)
        Me.txtRhHi.TabIndex = 7
        '
        'txtLogStart
        '
        Me.txtLogStart.Location = New System.Drawing.Point(11, 83)
        Me.txtLogStart.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtLogStart.Name = "txtLogStart"
        Me.txtLogStart.ReadOnly = True
        Me.txtLogStart.Size = New System.Drawing.Size(193, 20)
        Me.txtLogStart.TabIndex = 8
        '
        'capSn
        '
        Me.capSn.AutoSize = True
        Me.capSn.Location = New System.Drawing.Point(9, 18)
        Me.capSn.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capSn.Name = "capSn"
        Me.capSn.Size = New System.Drawing.Size(73, 13)
        Me.capSn.TabIndex = 9
        Me.capSn.Text = "Serial Number"
        '
        'capLogStart
        '
        Me.capLogStart.AutoSize = True
        Me.capLogStart.Location = New System.Drawing.Point(9, 66)
        Me.capLogStart.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capLogStart.Name = "capLogStart"
        Me.capLogStart.Size = New System.Drawing.Size(123, 13)
        Me.capLogStart.TabIndex = 10
        Me.capLogStart.Text = "Log Start Date and Time"
        '
        'capLogDesc
        '
        Me.capLogDesc.AutoSize = True
        Me.capLogDesc.Location = New System.Drawing.Point(9, 120)
        Me.capLogDesc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capLogDesc.Name = "capLogDesc"
        Me.capLogDesc.Size = New System.Drawing.Size(81, 13)
        Me.capLogDesc.TabIndex = 11
        Me.capLogDesc.Text = "Log Description"
        '
        'capInterval
        '
        Me.capInterval.AutoSize = True
        Me.capInterval.Location = New System.Drawing.Point(9, 159)
        Me.capInterval.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capInterval.Name = "capInterval"
        Me.capInterval.Size = New System.Drawing.Size(83, 13)
        Me.capInterval.TabIndex = 12
        Me.capInterval.Text = "Logging Interval"
        '
        'btnSettings
        '
        Me.btnSettings.Location = New System.Drawing.Point(334, 208)
        Me.btnSettings.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(66, 22)
        Me.btnSettings.TabIndex = 13
        Me.btnSettings.Text = "Settings"
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'capRhAlarm
        '
        Me.capRhAlarm.AutoSize = True
        Me.capRhAlarm.ForeColor = System.Drawing.Color.Blue
        Me.capRhAlarm.Location = New System.Drawing.Point(332, 14)
        Me.capRhAlarm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capRhAlarm.Name = "capRhAlarm"
        Me.capRhAlarm.Size = New System.Drawing.Size(90, 13)
        Me.capRhAlarm.TabIndex = 14
        Me.capRhAlarm.Text = "RH / MC % Alarm"
        '
        'txtSn
        '
        Me.txtSn.Location = New System.Drawing.Point(11, 34)
        Me.txtSn.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtSn.Name = "txtSn"
        Me.txtSn.ReadOnly = True
        Me.txtSn.Size = New System.Drawing.Size(102, 20)
        Me.txtSn.TabIndex = 15
        '
        'cboInterval
        '
        Me.cboInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterval.FormattingEnabled = True
        Me.cboInterval.Location = New System.Drawing.Point(11, 176)
        Me.cboInterval.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.cboInterval.Name = "cboInterval"
        Me.cboInterval.Size = New System.Drawing.Size(102, 21)
        Me.cboInterval.TabIndex = 16
        '
        'capRhHi
        '
        Me.capRhHi.AutoSize = True
        Me.capRhHi.Location = New System.Drawing.Point(332, 29)
        Me.capRhHi.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capRhHi.Name = "capRhHi"
        Me.capRhHi.Size = New System.Drawing.Size(53, 13)
        Me.capRhHi.TabIndex = 17
        Me.capRhHi.Text = "High Limit"
        '
        'capRhLo
        '
        Me.capRhLo.AutoSize = True
        Me.capRhLo.Location = New System.Drawing.Point(386, 29)
        Me.capRhLo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capRhLo.Name = "capRhLo"
        Me.capRhLo.Size = New System.Drawing.Size(51, 13)
        Me.capRhLo.TabIndex = 18
        Me.capRhLo.Text = "Low Limit"
        '
        'capTempLo
        '
        Me.capTempLo.AutoSize = True
        Me.capTempLo.Location = New System.Drawing.Point(386, 90)
        Me.capTempLo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capTempLo.Name = "capTempLo"
        Me.capTempLo.Size = New System.Drawing.Size(51, 13)
        Me.capTempLo.TabIndex = 23
        Me.capTempLo.Text = "Low Limit"
        '
        'capTempHi
        '
        Me.capTempHi.AutoSize = True
        Me.capTempHi.Location = New System.Drawing.Point(332, 90)
        Me.capTempHi.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capTempHi.Name = "capTempHi"
        Me.capTempHi.Size = New System.Drawing.Size(53, 13)
        Me.capTempHi.TabIndex = 22
        Me.capTempHi.Text = "High Limit"
        '
        'capTempAlarm
        '
        Me.capTempAlarm.AutoSize = True
        Me.capTempAlarm.ForeColor = System.Drawing.Color.Red
        Me.capTempAlarm.Location = New System.Drawing.Point(332, 75)
        Me.capTempAlarm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capTempAlarm.Name = "capTempAlarm"
        Me.capTempAlarm.Size = New System.Drawing.Size(96, 13)
        Me.capTempAlarm.TabIndex = 21
        Me.capTempAlarm.Text = "Temperature Alarm"
        '
        'txtTempHi
        '
        Me.txtTempHi.Location = New System.Drawing.Point(334, 105)
        Me.txtTempHi.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtTempHi.Name = "txtTempHi"
        Me.txtTempHi.Size = New System.Drawing.Size(51, 20)
        Me.txtTempHi.TabIndex = 20
        '
        'txtTempLo
        '
        Me.txtTempLo.Location = New System.Drawing.Point(388, 105)
        Me.txtTempLo.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtTempLo.Name = "txtTempLo"
        Me.txtTempLo.Size = New System.Drawing.Size(48, 20)
        Me.txtTempLo.TabIndex = 19
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(9, 209)
        Me.txtStatus.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.Size = New System.Drawing.Size(301, 20)
        Me.txtStatus.TabIndex = 24
        '
        'btnNewLog
        '
        Me.btnNewLog.Location = New System.Drawing.Point(214, 131)
        Me.btnNewLog.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnNewLog.Name = "btnNewLog"
        Me.btnNewLog.Size = New System.Drawing.Size(87, 22)
        Me.btnNewLog.TabIndex = 25
        Me.btnNewLog.Text = "Start New Log"
        Me.btnNewLog.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(415, 208)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(66, 22)
        Me.btnHelp.TabIndex = 26
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(495, 208)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(66, 22)
        Me.btnExit.TabIndex = 27
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnInitTest
        '
        Me.btnInitTest.Location = New System.Drawing.Point(474, 144)
        Me.btnInitTest.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnInitTest.Name = "btnInitTest"
        Me.btnInitTest.Size = New System.Drawing.Size(87, 22)
        Me.btnInitTest.TabIndex = 28
        Me.btnInitTest.Text = "Init Test"
        Me.btnInitTest.UseVisualStyleBackColor = True
        Me.btnInitTest.Visible = False
        '
        'btnStorage
        '
        Me.btnStorage.Location = New System.Drawing.Point(214, 159)
        Me.btnStorage.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnStorage.Name = "btnStorage"
        Me.btnStorage.Size = New System.Drawing.Size(87, 22)
        Me.btnStorage.TabIndex = 29
        Me.btnStorage.Text = "Storage Mode"
        Me.btnStorage.UseVisualStyleBackColor = True
        '
        'picBattery
        '
        Me.picBattery.BackColor = System.Drawing.Color.White
        Me.picBattery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBattery.Location = New System.Drawing.Point(116, 34)
        Me.picBattery.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.picBattery.Name = "picBattery"
        Me.picBattery.Size = New System.Drawing.Size(88, 18)
        Me.picBattery.TabIndex = 30
        Me.picBattery.TabStop = False
        '
        'capBattery
        '
        Me.capBattery.AutoSize = True
        Me.capBattery.Location = New System.Drawing.Point(116, 18)
        Me.capBattery.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capBattery.Name = "capBattery"
        Me.capBattery.Size = New System.Drawing.Size(40, 13)
        Me.capBattery.TabIndex = 31
        Me.capBattery.Text = "Battery"
        '
        'capEmcLo
        '
        Me.capEmcLo.AutoSize = True
        Me.capEmcLo.Location = New System.Drawing.Point(386, 149)
        Me.capEmcLo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capEmcLo.Name = "capEmcLo"
        Me.capEmcLo.Size = New System.Drawing.Size(51, 13)
        Me.capEmcLo.TabIndex = 36
        Me.capEmcLo.Text = "Low Limit"
        '
        'capEmcHi
        '
        Me.capEmcHi.AutoSize = True
        Me.capEmcHi.Location = New System.Drawing.Point(332, 149)
        Me.capEmcHi.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capEmcHi.Name = "capEmcHi"
        Me.capEmcHi.Size = New System.Drawing.Size(53, 13)
        Me.capEmcHi.TabIndex = 35
        Me.capEmcHi.Text = "High Limit"
        '
        'capEmcAlarm
        '
        Me.capEmcAlarm.AutoSize = True
        Me.capEmcAlarm.ForeColor = System.Drawing.Color.Green
        Me.capEmcAlarm.Location = New System.Drawing.Point(332, 135)
        Me.capEmcAlarm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.capEmcAlarm.Name = "capEmcAlarm"
        Me.capEmcAlarm.Size = New System.Drawing.Size(70, 13)
        Me.capEmcAlarm.TabIndex = 34
        Me.capEmcAlarm.Text = "EMC % Alarm"
        '
        'txtEmcHi
        '
        Me.txtEmcHi.Location = New System.Drawing.Point(334, 165)
        Me.txtEmcHi.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtEmcHi.Name = "txtEmcHi"
        Me.txtEmcHi.Size = New System.Drawing.Size(51, 20)
        Me.txtEmcHi.TabIndex = 33
        '
        'txtEmcLo
        '
        Me.txtEmcLo.Location = New System.Drawing.Point(388, 165)
        Me.txtEmcLo.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.txtEmcLo.Name = "txtEmcLo"
        Me.txtEmcLo.Size = New System.Drawing.Size(48, 20)
        Me.txtEmcLo.TabIndex = 32
        '
        'btnResetAlarms
        '
        Me.btnResetAlarms.Location = New System.Drawing.Point(474, 25)
        Me.btnResetAlarms.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnResetAlarms.Name = "btnResetAlarms"
        Me.btnResetAlarms.Size = New System.Drawing.Size(87, 22)
        Me.btnResetAlarms.TabIndex = 37
        Me.btnResetAlarms.Text = "Reset Alarms"
        Me.btnResetAlarms.UseVisualStyleBackColor = True
        '
        'lblShowRhAlarm
        '
        Me.lblShowRhAlarm.AutoSize = True
        Me.lblShowRhAlarm.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowRhAlarm.ForeColor = System.Drawing.Color.Red
        Me.lblShowRhAlarm.Location = New System.Drawing.Point(440, 45)
        Me.lblShowRhAlarm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblShowRhAlarm.Name = "lblShowRhAlarm"
        Me.lblShowRhAlarm.Size = New System.Drawing.Size(24, 20)
        Me.lblShowRhAlarm.TabIndex = 38
        Me.lblShowRhAlarm.Text = "!!!"
        Me.lblShowRhAlarm.Visible = False
        '
        'lblShowTempAlarm
        '
        Me.lblShowTempAlarm.AutoSize = True
        Me.lblShowTempAlarm.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowTempAlarm.ForeColor = System.Drawing.Color.Red
        Me.lblShowTempAlarm.Location = New System.Drawing.Point(440, 105)
        Me.lblShowTempAlarm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblShowTempAlarm.Name = "lblShowTempAlarm"
        Me.lblShowTempAlarm.Size = New System.Drawing.Size(24, 20)
        Me.lblShowTempAlarm.TabIndex = 39
        Me.lblShowTempAlarm.Text = "!!!"
        Me.lblShowTempAlarm.Visible = False
        '
        'lblShowEmcAlarm
        '
        Me.lblShowEmcAlarm.AutoSize = True
        Me.lblShowEmcAlarm.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowEmcAlarm.ForeColor = System.Drawing.Color.Red
        Me.lblShowEmcAlarm.Location = New System.Drawing.Point(440, 164)
        Me.lblShowEmcAlarm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblShowEmcAlarm.Name = "lblShowEmcAlarm"
        Me.lblShowEmcAlarm.Size = New System.Drawing.Size(24, 20)
        Me.lblShowEmcAlarm.TabIndex = 40
        Me.lblShowEmcAlarm.Text = "!!!"
        Me.lblShowEmcAlarm.Visible = False
        '
        'picDivider1
        '
        Me.picDivider1.BackColor = System.Drawing.Color.Black
        Me.picDivider1.Location = New System.Drawing.Point(6, 111)
        Me.picDivider1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.picDivider1.Name = "picDivider1"
        Me.picDivider1.Size = New System.Drawing.Size(305, 1)
        Me.picDivider1.TabIndex = 42
        Me.picDivider1.TabStop = False
        '
        'picDivider2
        '
        Me.picDivider2.BackColor = System.Drawing.Color.Black
        Me.picDivider2.Location = New System.Drawing.Point(316, 8)
        Me.picDivider2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.picDivider2.Name = "picDivider2"
        Me.picDivider2.Size = New System.Drawing.Size(1, 188)
        Me.picDivider2.TabIndex = 43
        Me.picDivider2.TabStop = False
        '
        'btnFirmware
        '
        Me.btnFirmware.Location = New System.Drawing.Point(474, 120)
        Me.btnFirmware.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnFirmware.Name = "btnFirmware"
        Me.btnFirmware.Size = New System.Drawing.Size(87, 22)
        Me.btnFirmware.TabIndex = 44
        Me.btnFirmware.Text = "New Firmware"
        Me.btnFirmware.UseVisualStyleBackColor = True
        Me.btnFirmware.Visible = False
        '
        'btnTimingTest
        '
        Me.btnTimingTest.Location = New System.Drawing.Point(474, 168)
        Me.btnTimingTest.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.btnTimingTest.Name = "btnTimingTest"
        Me.btnTimingTest.Size = New System.Drawing.Size(87, 22)
        Me.btnTimingTest.TabIndex = 45
        Me.btnTimingTest.Text = "Timing Test"
        Me.btnTimingTest.UseVisualStyleBackColor = True
        Me.btnTimingTest.Visible = False
        '
        'frmBL2App
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 240)
        Me.Controls.Add(Me.btnTimingTest)
        Me.Controls.Add(Me.btnFirmware)
        Me.Controls.Add(Me.picDivider2)
        Me.Controls.Add(Me.picDivider1)
        Me.Controls.Add(Me.lblShowEmcAlarm)
        Me.Controls.Add(Me.lblShowTempAlarm)
        Me.Controls.Add(Me.lblShowRhAlarm)
        Me.Controls.Add(Me.btnResetAlarms)
        Me.Controls.Add(Me.capEmcLo)
        Me.Controls.Add(Me.capEmcHi)
        Me.Controls.Add(Me.capEmcAlarm)
        Me.Controls.Add(Me.txtEmcHi)
        Me.Controls.Add(Me.txtEmcLo)
        Me.Controls.Add(Me.capBattery)
        Me.Controls.Add(Me.picBattery)
        Me.Controls.Add(Me.btnStorage)
        Me.Controls.Add(Me.btnInitTest)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnNewLog)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.capTempLo)
        Me.Controls.Add(Me.capTempHi)
        Me.Controls.Add(Me.capTempAlarm)
        Me.Controls.Add(Me.txtTempHi)
        Me.Controls.Add(Me.txtTempLo)
        Me.Controls.Add(Me.capRhLo)
        Me.Controls.Add(Me.capRhHi)
        Me.Controls.Add(Me.cboInterval)
        Me.Controls.Add(Me.txtSn)
        Me.Controls.Add(Me.capRhAlarm)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.capInterval)
        Me.Controls.Add(Me.capLogDesc)
        Me.Controls.Add(Me.capLogStart)
        Me.Controls.Add(Me.capSn)
        Me.Controls.Add(Me.txtLogStart)
        Me.Controls.Add(Me.txtRhHi)
        Me.Controls.Add(Me.txtLogDesc)
        Me.Controls.Add(Me.txtRhLo)
        Me.Controls.Add(Me.chkBeep)
        Me.Controls.Add(Me.chkHold)
        Me.Controls.Add(Me.btnShowLog)
        Me.Controls.Add(Me.btnChart)
        Me.Controls.Add(Me.btnRead)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.MaximizeBox = False
        Me.Name = "frmBL2App"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zenlenor BL2"
        CType(Me.picBattery, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDivider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDivider2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnRead As Button
    Friend WithEvents btnChart As Button
    Friend WithEvents btnShowLog As Button
    Friend WithEvents chkHold As CheckBox
    Friend WithEvents chkBeep As CheckBox
    Friend WithEvents txtRhLo As TextBox
    Friend WithEvents txtLogDesc As TextBox
    Friend WithEvents txtRhHi As TextBox
    Friend WithEvents txtLogStart As TextBox
    Friend WithEvents capSn As Label
    Friend WithEvents capLogStart As Label
    Friend WithEvents capLogDesc As Label
    Friend WithEvents capInterval As Label
    Friend WithEvents btnSettings As Button
    Friend WithEvents capRhAlarm As Label
    Friend WithEvents txtSn As TextBox
    Friend WithEvents cboInterval As ComboBox
    Friend WithEvents capRhHi As Label
    Friend WithEvents capRhLo As Label
    Friend WithEvents capTempLo As Label
    Friend WithEvents capTempHi As Label
    Friend WithEvents capTempAlarm As Label
    Friend WithEvents txtTempHi As TextBox
    Friend WithEvents txtTempLo As TextBox
    Friend WithEvents txtStatus As TextBox
    Friend WithEvents btnNewLog As Button
    Friend WithEvents btnHelp As Button
    Friend WithEvents btnExit As Button
    Friend WithEvents btnInitTest As Button
    Friend WithEvents btnStorage As Button
    Friend WithEvents picBattery As PictureBox
    Friend WithEvents capBattery As Label
    Friend WithEvents capEmcLo As Label
    Friend WithEvents capEmcHi As Label
    Friend WithEvents capEmcAlarm As Label
    Friend WithEvents txtEmcHi As TextBox
    Friend WithEvents txtEmcLo As TextBox
    Friend WithEvents btnResetAlarms As Button
    Friend WithEvents lblShowRhAlarm As Label
    Friend WithEvents lblShowTempAlarm As Label
    Friend WithEvents lblShowEmcAlarm As Label
    Friend WithEvents picDivider1 As PictureBox
    Friend WithEvents picDivider2 As PictureBox
    Friend WithEvents btnFirmware As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents btnTimingTest As Button
End Class
