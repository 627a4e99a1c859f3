<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LB_UserName = New System.Windows.Forms.Label()
        Me.UP_UserProfile = New UserProfile()
        Me.GB_Meter = New System.Windows.Forms.GroupBox()
        Me.LB_Model = New System.Windows.Forms.Label()
        Me.CB_Meter = New System.Windows.Forms.ComboBox()
        Me.LB_Port = New System.Windows.Forms.Label()
        Me.TB_Port = New System.Windows.Forms.TextBox()
        Me.RB_Cable = New System.Windows.Forms.RadioButton()
        Me.RB_Bluetooth = New System.Windows.Forms.RadioButton()
        Me.LB_Count = New System.Windows.Forms.Label()
        Me.NUD_Count = New System.Windows.Forms.NumericUpDown()
        Me.LB_UserNo = New System.Windows.Forms.Label()
        Me.NUD_UserNo = New System.Windows.Forms.NumericUpDown()
        Me.BT_Connect = New System.Windows.Forms.Button()
        Me.BT_Download = New System.Windows.Forms.Button()
        Me.BT_DownloadTarget = New System.Windows.Forms.Button()
        Me.BT_ReadTarget = New System.Windows.Forms.Button()
        Me.BT_WriteTarget = New System.Windows.Forms.Button()
        Me.BT_SetClock = New System.Windows.Forms.Button()
        Me.BT_Clear = New System.Windows.Forms.Button()
        Me.BT_Disconnect = New System.Windows.Forms.Button()
        Me.LB_ConnectedPort = New System.Windows.Forms.Label()
        Me.DGV_Records = New System.Windows.Forms.DataGridView()
        Me.GB_Meter.SuspendLayout()
        CType(Me.NUD_Count, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_UserNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_Records, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LB_UserName
        '
        Me.LB_UserName.AutoSize = True
        Me.LB_UserName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LB_UserName.Location = New System.Drawing.Point(12, 6)
        Me.LB_UserName.Name = "LB_UserName"
        '
        'UP_UserProfile
        '
        Me.UP_UserProfile.Location = New System.Drawing.Point(12, 30)
        Me.UP_UserProfile.Size = New System.Drawing.Size(718, 566)
        Me.UP_UserProfile.Name = "UP_UserProfile"
        '
        'GB_Meter
        '
        Me.GB_Meter.Location = New System.Drawing.Point(740, 30)
        Me.GB_Meter.Size = New System.Drawing.Size(250, 566)
        Me.GB_Meter.Name = "GB_Meter"
        '
        'LB_Model
        '
        Me.LB_Model.AutoSize = True
        Me.LB_Model.Location = New System.Drawing.Point(10, 25)
        Me.LB_Model.Name = "LB_Model"
        '
        'CB_Meter
        '
        Me.CB_Meter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Meter.Location = New System.Drawing.Point(10, 45)
        Me.CB_Meter.Size = New System.Drawing.Size(230, 21)
        Me.CB_Meter.Name = "CB_Meter"
        '
        'LB_Port
        '
        Me.LB_Port.AutoSize = True
        Me.LB_Port.Location = New System.Drawing.Point(10, 75)
        Me.LB_Port.Name = "LB_Port"
        '
        'TB_Port
        '
        Me.TB_Port.Location = New System.Drawing.Point(10, 95)
        Me.TB_Port.Size = New System.Drawing.Size(230, 20)
        Me.TB_Port.Name = "TB_Port"
        '
        'RB_Cable
        '
        Me.RB_Cable.AutoSize = True
        Me.RB_Cable.Checked = True
        Me.RB_Cable.Location = New System.Drawing.Point(10, 125)
        Me.RB_Cable.Name = "RB_Cable"
        '
        'RB_Bluetooth
        '
        Me.RB_Bluetooth.AutoSize = True
        Me.RB_Bluetooth.Location = New System.Drawing.Point(120, 125)
        Me.RB_Bluetooth.Name = "RB_Bluetooth"
        '
        'LB_Count
        '
        Me.LB_Count.AutoSize = True
        Me.LB_Count.Location = New System.Drawing.Point(10, 157)
        Me.LB_Count.Name = "LB_Count"
        '
        'NUD_Count
        '
        Me.NUD_Count.Minimum = New Decimal(1)
        Me.NUD_Count.Maximum = New Decimal(32767)
        Me.NUD_Count.Value = New Decimal(100)
        Me.NUD_Count.Location = New System.Drawing.Point(150, 155)
        Me.NUD_Count.Size = New System.Drawing.Size(90, 20)
        Me.NUD_Count.Name = "NUD_Count"
        '
        'LB_UserNo
        '
        Me.LB_UserNo.AutoSize = True
        Me.LB_UserNo.Location = New System.Drawing.Point(10, 187)
        Me.LB_UserNo.Name = "LB_UserNo"
        '
        'NUD_UserNo
        '
        Me.NUD_UserNo.Maximum = New Decimal(4)
        Me.NUD_UserNo.Location = New System.Drawing.Point(150, 185)
        Me.NUD_UserNo.Size = New System.Drawing.Size(90, 20)
        Me.NUD_UserNo.Name = "NUD_UserNo"
        '
        'BT_Connect
        '
        Me.BT_Connect.Location = New System.Drawing.Point(10, 215)
        Me.BT_Connect.Size = New System.Drawing.Size(230, 28)
        Me.BT_Connect.UseVisualStyleBackColor = True
        Me.BT_Connect.Name = "BT_Connect"
        '
        'BT_Download
        '
        Me.BT_Download.Location = New System.Drawing.Point(10, 250)
        Me.BT_Download.Size = New System.Drawing.Size(230, 28)
        Me.BT_Download.UseVisualStyleBackColor = True
        Me.BT_Download.Name = "BT_Download"
        '
        'BT_DownloadTarget
        '
        Me.BT_DownloadTarget.Location = New System.Drawing.Point(10, 285)
        Me.BT_DownloadTarget.Size = New System.Drawing.Size(230, 28)
        Me.BT_DownloadTarget.UseVisualStyleBackColor = True
        Me.BT_DownloadTarget.Name = "BT_DownloadTarget"
        '
        'BT_ReadTarget
        '
        Me.BT_ReadTarget.Location = New System.Drawing.Point(10, 320)
        Me.BT_ReadTarget.Size = New System.Drawing.Size(230, 28)
        Me.BT_ReadTarget.UseVisualStyleBackColor = True
        Me.BT_ReadTarget.Name = "BT_ReadTarget"
        '
        'BT_WriteTarget
        '
        Me.BT_WriteTarget.Location = New System.Drawing.Point(10, 355)
        Me.BT_WriteTarget.Size = New System.Drawing.Size(230, 28)
        Me.BT_WriteTarget.UseVisualStyleBackColor = True
        Me.BT_WriteTarget.Name = "BT_WriteTarget"
        '
        'BT_SetClock
        '
        Me.BT_SetClock.Location = New System.Drawing.Point(10, 390)
        Me.BT_SetClock.Size = New System.Drawing.Size(230, 28)
        Me.BT_SetClock.UseVisualStyleBackColor = True
        Me.BT_SetClock.Name = "BT_SetClock"
        '
        'BT_Clear
        '
        Me.BT_Clear.Location = New System.Drawing.Point(10, 425)
        Me.BT_Clear.Size = New System.Drawing.Size(230, 28)
        Me.BT_Clear.UseVisualStyleBackColor = True
        Me.BT_Clear.Name = "BT_Clear"
        '
        'BT_Disconnect
        '
        Me.BT_Disconnect.Location = New System.Drawing.Point(10, 460)
        Me.BT_Disconnect.Size = New System.Drawing.Size(230, 28)
        Me.BT_Disconnect.UseVisualStyleBackColor = True
        Me.BT_Disconnect.Name = "BT_Disconnect"
        '
        'LB_ConnectedPort
        '
        Me.LB_ConnectedPort.AutoSize = True
        Me.LB_ConnectedPort.Location = New System.Drawing.Point(10, 500)
        Me.LB_ConnectedPort.Name = "LB_ConnectedPort"
        '
        'DGV_Records
        '
        Me.DGV_Records.AllowUserToAddRows = False
        Me.DGV_Records.AllowUserToDeleteRows = False
        Me.DGV_Records.ReadOnly = True
        Me.DGV_Records.Location = New System.Drawing.Point(12, 604)
        Me.DGV_Records.Size = New System.Drawing.Size(978, 200)
        Me.DGV_Records.Name = "DGV_Records"
        Me.GB_Meter.Controls.Add(Me.LB_Model)
        Me.GB_Meter.Controls.Add(Me.CB_Meter)
        Me.GB_Meter.Controls.Add(Me.LB_Port)
        Me.GB_Meter.Controls.Add(Me.TB_Port)
        Me.GB_Meter.Controls.Add(Me.RB_Cable)
        Me.GB_Meter.Controls.Add(Me.RB_Bluetooth)
        Me.GB_Meter.Controls.Add(Me.LB_Count)
        Me.GB_Meter.Controls.Add(Me.NUD_Count)
        Me.GB_Meter.Controls.Add(Me.LB_UserNo)
        Me.GB_Meter.Controls.Add(Me.NUD_UserNo)
        Me.GB_Meter.Controls.Add(Me.BT_Connect)
        Me.GB_Meter.Controls.Add(Me.BT_Download)
        Me.GB_Meter.Controls.Add(Me.BT_DownloadTarget)
        Me.GB_Meter.Controls.Add(Me.BT_ReadTarget)
        Me.GB_Meter.Controls.Add(Me.BT_WriteTarget)
        Me.GB_Meter.Controls.Add(Me.BT_SetClock)
        Me.GB_Meter.Controls.Add(Me.BT_Clear)
        Me.GB_Meter.Controls.Add(Me.BT_Disconnect)
        Me.GB_Meter.Controls.Add(Me.LB_ConnectedPort)
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(1002, 816)
        Me.Controls.Add(Me.LB_UserName)
        Me.Controls.Add(Me.UP_UserProfile)
        Me.Controls.Add(Me.GB_Meter)
        Me.Controls.Add(Me.DGV_Records)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.GB_Meter.ResumeLayout(False)
        Me.GB_Meter.PerformLayout()
        CType(Me.NUD_Count, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_UserNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_Records, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LB_UserName As System.Windows.Forms.Label
    Friend WithEvents UP_UserProfile As UserProfile
    Friend WithEvents GB_Meter As System.Windows.Forms.GroupBox
    Friend WithEvents LB_Model As System.Windows.Forms.Label
    Friend WithEvents CB_Meter As System.Windows.Forms.ComboBox
    Friend WithEvents LB_Port As System.Windows.Forms.Label
    Friend WithEvents TB_Port As System.Windows.Forms.TextBox
    Friend WithEvents RB_Cable As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Bluetooth As System.Windows.Forms.RadioButton
    Friend WithEvents LB_Count As System.Windows.Forms.Label
    Friend WithEvents NUD_Count As System.Windows.Forms.NumericUpDown
    Friend WithEvents LB_UserNo As System.Windows.Forms.Label
    Friend WithEvents NUD_UserNo As System.Windows.Forms.NumericUpDown
    Friend WithEvents BT_Connect As System.Windows.Forms.Button
    Friend WithEvents BT_Download As System.Windows.Forms.Button
    Friend WithEvents BT_DownloadTarget As System.Windows.Forms.Button
    Friend WithEvents BT_ReadTarget As System.Windows.Forms.Button
    Friend WithEvents BT_WriteTarget As System.Windows.Forms.Button
    Friend WithEvents BT_SetClock As System.Windows.Forms.Button
    Friend WithEvents BT_Clear As System.Windows.Forms.Button
    Friend WithEvents BT_Disconnect As System.Windows.Forms.Button
    Friend WithEvents LB_ConnectedPort As System.Windows.Forms.Label
    Friend WithEvents DGV_Records As System.Windows.Forms.DataGridView
End Class
