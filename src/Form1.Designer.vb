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
        Me.GroupBox_Interface = New System.Windows.Forms.GroupBox()
        Me.NumericUpDownGPIBAddr = New System.Windows.Forms.NumericUpDown()
        Me.RadioButton_GPIB = New System.Windows.Forms.RadioButton()
        Me.ButtonSetDateTime = New System.Windows.Forms.Button()
        Me.Label_Connect_Info = New System.Windows.Forms.Label()
        Me.Button_Connect = New System.Windows.Forms.Button()
        Me.EnetIPAddrBox = New System.Windows.Forms.TextBox()
        Me.RS232BaudBox = New System.Windows.Forms.ComboBox()
        Me.RS232PortBox = New System.Windows.Forms.ComboBox()
        Me.RadioButton_USB = New System.Windows.Forms.RadioButton()
        Me.RadioButton_LAN = New System.Windows.Forms.RadioButton()
        Me.RadioButton_RS232 = New System.Windows.Forms.RadioButton()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.GroupBox_Channel = New System.Windows.Forms.GroupBox()
        Me.Button_Adjust = New System.Windows.Forms.Button()
        Me.RadioButton_CH4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton_CH3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton_CH2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton_CH1 = New System.Windows.Forms.RadioButton()
        Me.GroupBox_Adjustment = New System.Windows.Forms.GroupBox()
        Me.GroupBox_Adjustment_Control = New System.Windows.Forms.GroupBox()
        Me.CheckBox_Auto_Adjust = New System.Windows.Forms.CheckBox()
        Me.RadioButton_Fine_Adjust = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Medium_Adjust = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Coarse_Adjust = New System.Windows.Forms.RadioButton()
        Me.Button_Adjust_Down = New System.Windows.Forms.Button()
        Me.Button_Adjust_Up = New System.Windows.Forms.Button()
        Me.TextBox_Adjustment = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox_Actual_Reading = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox_Target_Level = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button_Start_Adjustment = New System.Windows.Forms.Button()
        Me.TextBox_Level_Connections = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox_Interface.SuspendLayout()
        CType(Me.NumericUpDownGPIBAddr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox_Channel.SuspendLayout()
        Me.GroupBox_Adjustment.SuspendLayout()
        Me.GroupBox_Adjustment_Control.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox_Interface
        '
        Me.GroupBox_Interface.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.GroupBox_Interface.Controls.Add(Me.NumericUpDownGPIBAddr)
        Me.GroupBox_Interface.Controls.Add(Me.RadioButton_GPIB)
        Me.GroupBox_Interface.Controls.Add(Me.ButtonSetDateTime)
        Me.GroupBox_Interface.Controls.Add(Me.Label_Connect_Info)
        Me.GroupBox_Interface.Controls.Add(Me.Button_Connect)
        Me.GroupBox_Interface.Controls.Add(Me.EnetIPAddrBox)
        Me.GroupBox_Interface.Controls.Add(Me.RS232BaudBox)
        Me.GroupBox_Interface.Controls.Add(Me.RS232PortBox)
        Me.GroupBox_Interface.Controls.Add(Me.RadioButton_USB)
        Me.GroupBox_Interface.Controls.Add(Me.RadioButton_LAN)
        Me.GroupBox_Interface.Controls.Add(Me.RadioButton_RS232)
        Me.GroupBox_Interface.Location = New System.Drawing.Point(18, 14)
        Me.GroupBox_Interface.Name = "GroupBox_Interface"
        Me.GroupBox_Interface.Size = New System.Drawing.Size(602, 111)
        Me.GroupBox_Interface.TabIndex = 0
        Me.GroupBox_Interface.TabStop = False
        Me.GroupBox_Interface.Text = "INTERFACE TO UNIT TO BE ADJUSTED"
        '
        'NumericUpDownGPIBAddr
        '
        Me.NumericUpDownGPIBAddr.Location = New System.Drawing.Point(104, 80)
        Me.NumericUpDownGPIBAddr.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NumericUpDownGPIBAddr.Name = "NumericUpDownGPIBAddr"
        Me.NumericUpDownGPIBAddr.Size = New System.Drawing.Size(39, 20)
        Me.NumericUpDownGPIBAddr.TabIndex = 15
        Me.NumericUpDownGPIBAddr.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'RadioButton_GPIB
        '
        Me.RadioButton_GPIB.AutoSize = True
        Me.RadioButton_GPIB.Location = New System.Drawing.Point(24, 80)
        Me.RadioButton_GPIB.Name = "RadioButton_GPIB"
        Me.RadioButton_GPIB.Size = New System.Drawing.Size(50, 17)
        Me.RadioButton_GPIB.TabIndex = 14
        Me.RadioButton_GPIB.TabStop = True
        Me.RadioButton_GPIB.Text = "GPIB"
        Me.RadioButton_GPIB.UseVisualStyleBackColor = True
        '
        'ButtonSetDateTime
        '
        Me.ButtonSetDateTime.Location = New System.Drawing.Point(498, 25)
        Me.ButtonSetDateTime.Name = "ButtonSetDateTime"
        Me.ButtonSetDateTime.Size = New System.Drawing.Size(94, 47)
        Me.ButtonSetDateTime.TabIndex = 13
        Me.ButtonSetDateTime.Text = "SET DATE and TIME"
        Me.ButtonSetDateTime.UseVisualStyleBackColor = True
        '
        'Label_Connect_Info
        '
        Me.Label_Connect_Info.Location = New System.Drawing.Point(340, 80)
        Me.Label_Connect_Info.Name = "Label_Connect_Info"
        Me.Label_Connect_Info.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Connect_Info.Size = New System.Drawing.Size(234, 13)
        Me.Label_Connect_Info.TabIndex = 12
        Me.Label_Connect_Info.Text = "Label1"
        Me.Label_Connect_Info.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Connect
        '
        Me.Button_Connect.Location = New System.Drawing.Point(376, 25)
        Me.Button_Connect.Name = "Button_Connect"
        Me.Button_Connect.Size = New System.Drawing.Size(116, 47)
        Me.Button_Connect.TabIndex = 11
        Me.Button_Connect.Text = "CONNECT"
        Me.Button_Connect.UseVisualStyleBackColor = True
        '
        'EnetIPAddrBox
        '
        Me.EnetIPAddrBox.Location = New System.Drawing.Point(104, 40)
        Me.EnetIPAddrBox.Name = "EnetIPAddrBox"
        Me.EnetIPAddrBox.Size = New System.Drawing.Size(121, 20)
        Me.EnetIPAddrBox.TabIndex = 7
        Me.EnetIPAddrBox.Text = "192.168.1.200"
        '
        'RS232BaudBox
        '
        Me.RS232BaudBox.FormattingEnabled = True
        Me.RS232BaudBox.Items.AddRange(New Object() {"9600baud", "19200baud", "57600baud", "115200baud"})
        Me.RS232BaudBox.Location = New System.Drawing.Point(231, 18)
        Me.RS232BaudBox.Name = "RS232BaudBox"
        Me.RS232BaudBox.Size = New System.Drawing.Size(121, 21)
        Me.RS232BaudBox.TabIndex = 6
        '
        'RS232PortBox
        '
        Me.RS232PortBox.FormattingEnabled = True
        Me.RS232PortBox.Location = New System.Drawing.Point(104, 18)
        Me.RS232PortBox.Name = "RS232PortBox"
        Me.RS232PortBox.Size = New System.Drawing.Size(121, 21)
        Me.RS232PortBox.TabIndex = 5
        '
        'RadioButton_USB
        '
        Me.RadioButton_USB.AutoSize = True
        Me.RadioButton_USB.Location = New System.Drawing.Point(24, 60)
        Me.RadioButton_USB.Name = "RadioButton_USB"
        Me.RadioButton_USB.Size = New System.Drawing.Size(47, 17)
        Me.RadioButton_USB.TabIndex = 2
        Me.RadioButton_USB.TabStop = True
        Me.RadioButton_USB.Text = "USB"
        Me.RadioButton_USB.UseVisualStyleBackColor = True
        '
        'RadioButton_LAN
        '
        Me.RadioButton_LAN.AutoSize = True
        Me.RadioButton_LAN.Location = New System.Drawing.Point(24, 40)
        Me.RadioButton_LAN.Name = "RadioButton_LAN"
        Me.RadioButton_LAN.Size = New System.Drawing.Size(46, 17)
        Me.RadioButton_LAN.TabIndex = 1
        Me.RadioButton_LAN.TabStop = True
        Me.RadioButton_LAN.Text = "LAN"
        Me.RadioButton_LAN.UseVisualStyleBackColor = True
        '
        'RadioButton_RS232
        '
        Me.RadioButton_RS232.AutoSize = True
        Me.RadioButton_RS232.Location = New System.Drawing.Point(24, 20)
        Me.RadioButton_RS232.Name = "RadioButton_RS232"
        Me.RadioButton_RS232.Size = New System.Drawing.Size(58, 17)
        Me.RadioButton_RS232.TabIndex = 0
        Me.RadioButton_RS232.TabStop = True
        Me.RadioButton_RS232.Text = "RS232"
        Me.RadioButton_RS232.UseVisualStyleBackColor = True
        '
        'GroupBox_Channel
        '
        Me.GroupBox_Channel.Controls.Add(Me.Button_Adjust)
        Me.GroupBox_Channel.Controls.Add(Me.RadioButton_CH4)
        Me.GroupBox_Channel.Controls.Add(Me.RadioButton_CH3)
        Me.GroupBox_Channel.Controls.Add(Me.RadioButton_CH2)
        Me.GroupBox_Channel.Controls.Add(Me.RadioButton_CH1)
        Me.GroupBox_Channel.Location = New System.Drawing.Point(18, 131)
        Me.GroupBox_Channel.Name = "GroupBox_Channel"
        Me.GroupBox_Channel.Size = New System.Drawing.Size(602, 116)
        Me.GroupBox_Channel.TabIndex = 1
        Me.GroupBox_Channel.TabStop = False
        Me.GroupBox_Channel.Text = "ADJUSTMENT CHANNEL SELECTION"
        '
        'Button_Adjust
        '
        Me.Button_Adjust.Location = New System.Drawing.Point(458, 19)
        Me.Button_Adjust.Name = "Button_Adjust"
        Me.Button_Adjust.Size = New System.Drawing.Size(116, 86)
        Me.Button_Adjust.TabIndex = 4
        Me.Button_Adjust.Text = "START" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ADJUSTMENTS" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "OF SELECTED" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "CHANNEL"
        Me.Button_Adjust.UseVisualStyleBackColor = True
        '
        'RadioButton_CH4
        '
        Me.RadioButton_CH4.AutoSize = True
        Me.RadioButton_CH4.Location = New System.Drawing.Point(23, 89)
        Me.RadioButton_CH4.Name = "RadioButton_CH4"
        Me.RadioButton_CH4.Size = New System.Drawing.Size(46, 17)
        Me.RadioButton_CH4.TabIndex = 3
        Me.RadioButton_CH4.Text = "CH4"
        Me.RadioButton_CH4.UseMnemonic = False
        Me.RadioButton_CH4.UseVisualStyleBackColor = True
        '
        'RadioButton_CH3
        '
        Me.RadioButton_CH3.AutoSize = True
        Me.RadioButton_CH3.Location = New System.Drawing.Point(23, 66)
        Me.RadioButton_CH3.Name = "RadioButton_CH3"
        Me.RadioButton_CH3.Size = New System.Drawing.Size(46, 17)
        Me.RadioButton_CH3.TabIndex = 2
        Me.RadioButton_CH3.Text = "CH3"
        Me.RadioButton_CH3.UseMnemonic = False
        Me.RadioButton_CH3.UseVisualStyleBackColor = True
        '
        'RadioButton_CH2
        '
        Me.RadioButton_CH2.AutoSize = True
        Me.RadioButton_CH2.Location = New System.Drawing.Point(23, 43)
        Me.RadioButton_CH2.Name = "RadioButton_CH2"
        Me.RadioButton_CH2.Size = New System.Drawing.Size(46, 17)
        Me.RadioButton_CH2.TabIndex = 1
        Me.RadioButton_CH2.Text = "CH2"
        Me.RadioButton_CH2.UseMnemonic = False
        Me.RadioButton_CH2.UseVisualStyleBackColor = True
        '
        'RadioButton_CH1
        '
        Me.RadioButton_CH1.AutoSize = True
        Me.RadioButton_CH1.Checked = True
        Me.RadioButton_CH1.Location = New System.Drawing.Point(23, 20)
        Me.RadioButton_CH1.Name = "RadioButton_CH1"
        Me.RadioButton_CH1.Size = New System.Drawing.Size(46, 17)
        Me.RadioButton_CH1.TabIndex = 0
        Me.RadioButton_CH1.TabStop = True
        Me.RadioButton_CH1.Text = "CH1"
        Me.RadioButton_CH1.UseMnemonic = False
        Me.RadioButton_CH1.UseVisualStyleBackColor = True
        '
        'GroupBox_Adjustment
        '
        Me.GroupBox_Adjustment.Controls.Add(Me.GroupBox_Adjustment_Control)
        Me.GroupBox_Adjustment.Controls.Add(Me.GroupBox1)
        Me.GroupBox_Adjustment.Location = New System.Drawing.Point(18, 253)
        Me.GroupBox_Adjustment.Name = "GroupBox_Adjustment"
        Me.GroupBox_Adjustment.Size = New System.Drawing.Size(602, 330)
        Me.GroupBox_Adjustment.TabIndex = 2
        Me.GroupBox_Adjustment.TabStop = False
        Me.GroupBox_Adjustment.Text = "ADJUSTMENT STEPS"
        '
        'GroupBox_Adjustment_Control
        '
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.CheckBox_Auto_Adjust)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.RadioButton_Fine_Adjust)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.RadioButton_Medium_Adjust)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.RadioButton_Coarse_Adjust)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.Button_Adjust_Down)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.Button_Adjust_Up)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.TextBox_Adjustment)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.Label4)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.TextBox_Actual_Reading)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.Label3)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.TextBox_Target_Level)
        Me.GroupBox_Adjustment_Control.Controls.Add(Me.Label2)
        Me.GroupBox_Adjustment_Control.Location = New System.Drawing.Point(10, 190)
        Me.GroupBox_Adjustment_Control.Name = "GroupBox_Adjustment_Control"
        Me.GroupBox_Adjustment_Control.Size = New System.Drawing.Size(582, 131)
        Me.GroupBox_Adjustment_Control.TabIndex = 10
        Me.GroupBox_Adjustment_Control.TabStop = False
        Me.GroupBox_Adjustment_Control.Text = "ADJUSTMENT"
        '
        'CheckBox_Auto_Adjust
        '
        Me.CheckBox_Auto_Adjust.AutoSize = True
        Me.CheckBox_Auto_Adjust.Location = New System.Drawing.Point(336, 99)
        Me.CheckBox_Auto_Adjust.Name = "CheckBox_Auto_Adjust"
        Me.CheckBox_Auto_Adjust.Size = New System.Drawing.Size(101, 17)
        Me.CheckBox_Auto_Adjust.TabIndex = 13
        Me.CheckBox_Auto_Adjust.Text = "AUTO ADJUST"
        Me.CheckBox_Auto_Adjust.UseVisualStyleBackColor = True
        '
        'RadioButton_Fine_Adjust
        '
        Me.RadioButton_Fine_Adjust.AutoSize = True
        Me.RadioButton_Fine_Adjust.Location = New System.Drawing.Point(450, 63)
        Me.RadioButton_Fine_Adjust.Name = "RadioButton_Fine_Adjust"
        Me.RadioButton_Fine_Adjust.Size = New System.Drawing.Size(49, 17)
        Me.RadioButton_Fine_Adjust.TabIndex = 12
        Me.RadioButton_Fine_Adjust.TabStop = True
        Me.RadioButton_Fine_Adjust.Text = "FINE"
        Me.RadioButton_Fine_Adjust.UseVisualStyleBackColor = True
        '
        'RadioButton_Medium_Adjust
        '
        Me.RadioButton_Medium_Adjust.AutoSize = True
        Me.RadioButton_Medium_Adjust.Location = New System.Drawing.Point(450, 41)
        Me.RadioButton_Medium_Adjust.Name = "RadioButton_Medium_Adjust"
        Me.RadioButton_Medium_Adjust.Size = New System.Drawing.Size(69, 17)
        Me.RadioButton_Medium_Adjust.TabIndex = 11
        Me.RadioButton_Medium_Adjust.TabStop = True
        Me.RadioButton_Medium_Adjust.Text = "MEDIUM"
        Me.RadioButton_Medium_Adjust.UseVisualStyleBackColor = True
        '
        'RadioButton_Coarse_Adjust
        '
        Me.RadioButton_Coarse_Adjust.AutoSize = True
        Me.RadioButton_Coarse_Adjust.Location = New System.Drawing.Point(450, 19)
        Me.RadioButton_Coarse_Adjust.Name = "RadioButton_Coarse_Adjust"
        Me.RadioButton_Coarse_Adjust.Size = New System.Drawing.Size(69, 17)
        Me.RadioButton_Coarse_Adjust.TabIndex = 10
        Me.RadioButton_Coarse_Adjust.TabStop = True
        Me.RadioButton_Coarse_Adjust.Text = "COARSE"
        Me.RadioButton_Coarse_Adjust.UseVisualStyleBackColor = True
        '
        'Button_Adjust_Down
        '
        Me.Button_Adjust_Down.Location = New System.Drawing.Point(333, 58)
        Me.Button_Adjust_Down.Name = "Button_Adjust_Down"
        Me.Button_Adjust_Down.Size = New System.Drawing.Size(95, 23)
        Me.Button_Adjust_Down.TabIndex = 7
        Me.Button_Adjust_Down.Text = "ADJUST DOWN"
        Me.Button_Adjust_Down.UseVisualStyleBackColor = True
        '
        'Button_Adjust_Up
        '
        Me.Button_Adjust_Up.Location = New System.Drawing.Point(333, 23)
        Me.Button_Adjust_Up.Name = "Button_Adjust_Up"
        Me.Button_Adjust_Up.Size = New System.Drawing.Size(95, 23)
        Me.Button_Adjust_Up.TabIndex = 6
        Me.Button_Adjust_Up.Text = "ADJUST UP"
        Me.Button_Adjust_Up.UseVisualStyleBackColor = True
        '
        'TextBox_Adjustment
        '
        Me.TextBox_Adjustment.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Adjustment.Location = New System.Drawing.Point(158, 91)
        Me.TextBox_Adjustment.Name = "TextBox_Adjustment"
        Me.TextBox_Adjustment.ReadOnly = True
        Me.TextBox_Adjustment.Size = New System.Drawing.Size(119, 26)
        Me.TextBox_Adjustment.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(36, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Applied Adjustment"
        '
        'TextBox_Actual_Reading
        '
        Me.TextBox_Actual_Reading.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Actual_Reading.Location = New System.Drawing.Point(158, 55)
        Me.TextBox_Actual_Reading.Name = "TextBox_Actual_Reading"
        Me.TextBox_Actual_Reading.ReadOnly = True
        Me.TextBox_Actual_Reading.Size = New System.Drawing.Size(119, 26)
        Me.TextBox_Actual_Reading.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(36, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Actual Reading"
        '
        'TextBox_Target_Level
        '
        Me.TextBox_Target_Level.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Target_Level.Location = New System.Drawing.Point(158, 19)
        Me.TextBox_Target_Level.Name = "TextBox_Target_Level"
        Me.TextBox_Target_Level.Size = New System.Drawing.Size(119, 26)
        Me.TextBox_Target_Level.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(36, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Target Level"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button_Start_Adjustment)
        Me.GroupBox1.Controls.Add(Me.TextBox_Level_Connections)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 19)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(583, 165)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "SOURCE LEVEL and CONNECTIONS"
        '
        'Button_Start_Adjustment
        '
        Me.Button_Start_Adjustment.Location = New System.Drawing.Point(447, 42)
        Me.Button_Start_Adjustment.Name = "Button_Start_Adjustment"
        Me.Button_Start_Adjustment.Size = New System.Drawing.Size(116, 95)
        Me.Button_Start_Adjustment.TabIndex = 1
        Me.Button_Start_Adjustment.Text = "START ADJUSTMENT"
        Me.Button_Start_Adjustment.UseVisualStyleBackColor = True
        '
        'TextBox_Level_Connections
        '
        Me.TextBox_Level_Connections.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Level_Connections.Location = New System.Drawing.Point(14, 19)
        Me.TextBox_Level_Connections.Multiline = True
        Me.TextBox_Level_Connections.Name = "TextBox_Level_Connections"
        Me.TextBox_Level_Connections.Size = New System.Drawing.Size(427, 137)
        Me.TextBox_Level_Connections.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(639, 596)
        Me.Controls.Add(Me.GroupBox_Adjustment)
        Me.Controls.Add(Me.GroupBox_Channel)
        Me.Controls.Add(Me.GroupBox_Interface)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "Form1"
        Me.Text = "PA9xx Adjustment Procedure"
        Me.GroupBox_Interface.ResumeLayout(False)
        Me.GroupBox_Interface.PerformLayout()
        CType(Me.NumericUpDownGPIBAddr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox_Channel.ResumeLayout(False)
        Me.GroupBox_Channel.PerformLayout()
        Me.GroupBox_Adjustment.ResumeLayout(False)
        Me.GroupBox_Adjustment_Control.ResumeLayout(False)
        Me.GroupBox_Adjustment_Control.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox_Interface As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Connect_Info As System.Windows.Forms.Label
    Friend WithEvents Button_Connect As System.Windows.Forms.Button
    Friend WithEvents EnetIPAddrBox As System.Windows.Forms.TextBox
    Friend WithEvents RS232BaudBox As System.Windows.Forms.ComboBox
    Friend WithEvents RS232PortBox As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton_USB As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_LAN As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_RS232 As System.Windows.Forms.RadioButton
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents GroupBox_Channel As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_CH4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_CH3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_CH2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_CH1 As System.Windows.Forms.RadioButton
    Friend WithEvents Button_Adjust As System.Windows.Forms.Button
    Friend WithEvents GroupBox_Adjustment As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_Adjustment_Control As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_Fine_Adjust As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Medium_Adjust As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Coarse_Adjust As System.Windows.Forms.RadioButton
    Friend WithEvents Button_Adjust_Down As System.Windows.Forms.Button
    Friend WithEvents Button_Adjust_Up As System.Windows.Forms.Button
    Friend WithEvents TextBox_Adjustment As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Actual_Reading As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Target_Level As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Start_Adjustment As System.Windows.Forms.Button
    Friend WithEvents TextBox_Level_Connections As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox_Auto_Adjust As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ButtonSetDateTime As System.Windows.Forms.Button
    Friend WithEvents NumericUpDownGPIBAddr As System.Windows.Forms.NumericUpDown
    Friend WithEvents RadioButton_GPIB As System.Windows.Forms.RadioButton

End Class
