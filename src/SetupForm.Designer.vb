<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.TBXPixels = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.TBChartHistoryLength = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.TBChartImageFileName = New System.Windows.Forms.TextBox
        Me.TBChartTitle = New System.Windows.Forms.TextBox
        Me.TBYPixels = New System.Windows.Forms.TextBox
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.TBChartUpdateCmd = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TBUnsafeCmd = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.BtnTestChartUpdateCmd = New System.Windows.Forms.Button
        Me.BtnTestUnsafeCmd = New System.Windows.Forms.Button
        Me.CBCloudiness = New System.Windows.Forms.CheckBox
        Me.CBAmbientT = New System.Windows.Forms.CheckBox
        Me.CBWindSpeed = New System.Windows.Forms.CheckBox
        Me.CBHumidity = New System.Windows.Forms.CheckBox
        Me.CBDewpoint = New System.Windows.Forms.CheckBox
        Me.CBDaylight = New System.Windows.Forms.CheckBox
        Me.RBCloudSensor1 = New System.Windows.Forms.RadioButton
        Me.RBCloudSensor2 = New System.Windows.Forms.RadioButton
        Me.TBChartUpdateFreqMins = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(208, 111)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(24, 24)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "Y:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(8, 111)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 24)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "Saved Image Size (Pixels) X:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(8, 39)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(152, 24)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Chart Title:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TBXPixels
        '
        Me.TBXPixels.Location = New System.Drawing.Point(160, 111)
        Me.TBXPixels.Name = "TBXPixels"
        Me.TBXPixels.Size = New System.Drawing.Size(48, 20)
        Me.TBXPixels.TabIndex = 3
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 63)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 24)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "Chart History Length (hours):"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TBChartHistoryLength
        '
        Me.TBChartHistoryLength.Location = New System.Drawing.Point(160, 63)
        Me.TBChartHistoryLength.Name = "TBChartHistoryLength"
        Me.TBChartHistoryLength.Size = New System.Drawing.Size(48, 20)
        Me.TBChartHistoryLength.TabIndex = 5
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(8, 87)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(152, 24)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "GIF Chart Image Filename:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TBChartImageFileName
        '
        Me.TBChartImageFileName.Location = New System.Drawing.Point(160, 87)
        Me.TBChartImageFileName.Name = "TBChartImageFileName"
        Me.TBChartImageFileName.Size = New System.Drawing.Size(272, 20)
        Me.TBChartImageFileName.TabIndex = 2
        '
        'TBChartTitle
        '
        Me.TBChartTitle.Location = New System.Drawing.Point(160, 41)
        Me.TBChartTitle.Name = "TBChartTitle"
        Me.TBChartTitle.Size = New System.Drawing.Size(272, 20)
        Me.TBChartTitle.TabIndex = 1
        Me.TBChartTitle.Text = "Cloud Sensor Graph"
        '
        'TBYPixels
        '
        Me.TBYPixels.Location = New System.Drawing.Point(240, 111)
        Me.TBYPixels.Name = "TBYPixels"
        Me.TBYPixels.Size = New System.Drawing.Size(48, 20)
        Me.TBYPixels.TabIndex = 4
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(358, 290)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(56, 23)
        Me.ButtonOK.TabIndex = 32
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(422, 290)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(56, 23)
        Me.ButtonCancel.TabIndex = 34
        Me.ButtonCancel.Text = "Cancel"
        '
        'TBChartUpdateCmd
        '
        Me.TBChartUpdateCmd.Location = New System.Drawing.Point(160, 135)
        Me.TBChartUpdateCmd.Name = "TBChartUpdateCmd"
        Me.TBChartUpdateCmd.Size = New System.Drawing.Size(272, 20)
        Me.TBChartUpdateCmd.TabIndex = 35
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 135)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 24)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Chart Update Command:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TBUnsafeCmd
        '
        Me.TBUnsafeCmd.Location = New System.Drawing.Point(160, 188)
        Me.TBUnsafeCmd.Name = "TBUnsafeCmd"
        Me.TBUnsafeCmd.Size = New System.Drawing.Size(272, 20)
        Me.TBUnsafeCmd.TabIndex = 37
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 188)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 24)
        Me.Label2.TabIndex = 38
        Me.Label2.Text = "Unsafe Conditions Command:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnTestChartUpdateCmd
        '
        Me.BtnTestChartUpdateCmd.Location = New System.Drawing.Point(440, 135)
        Me.BtnTestChartUpdateCmd.Name = "BtnTestChartUpdateCmd"
        Me.BtnTestChartUpdateCmd.Size = New System.Drawing.Size(40, 20)
        Me.BtnTestChartUpdateCmd.TabIndex = 39
        Me.BtnTestChartUpdateCmd.Text = "Test"
        '
        'BtnTestUnsafeCmd
        '
        Me.BtnTestUnsafeCmd.Location = New System.Drawing.Point(440, 188)
        Me.BtnTestUnsafeCmd.Name = "BtnTestUnsafeCmd"
        Me.BtnTestUnsafeCmd.Size = New System.Drawing.Size(40, 20)
        Me.BtnTestUnsafeCmd.TabIndex = 40
        Me.BtnTestUnsafeCmd.Text = "Test"
        '
        'CBCloudiness
        '
        Me.CBCloudiness.AutoSize = True
        Me.CBCloudiness.Location = New System.Drawing.Point(160, 214)
        Me.CBCloudiness.Name = "CBCloudiness"
        Me.CBCloudiness.Size = New System.Drawing.Size(77, 17)
        Me.CBCloudiness.TabIndex = 41
        Me.CBCloudiness.Text = "Cloudiness"
        Me.CBCloudiness.UseVisualStyleBackColor = True
        '
        'CBAmbientT
        '
        Me.CBAmbientT.AutoSize = True
        Me.CBAmbientT.Location = New System.Drawing.Point(160, 237)
        Me.CBAmbientT.Name = "CBAmbientT"
        Me.CBAmbientT.Size = New System.Drawing.Size(94, 17)
        Me.CBAmbientT.TabIndex = 42
        Me.CBAmbientT.Text = "Ambient Temp"
        Me.CBAmbientT.UseVisualStyleBackColor = True
        '
        'CBWindSpeed
        '
        Me.CBWindSpeed.AutoSize = True
        Me.CBWindSpeed.Location = New System.Drawing.Point(281, 237)
        Me.CBWindSpeed.Name = "CBWindSpeed"
        Me.CBWindSpeed.Size = New System.Drawing.Size(85, 17)
        Me.CBWindSpeed.TabIndex = 43
        Me.CBWindSpeed.Text = "Wind Speed"
        Me.CBWindSpeed.UseVisualStyleBackColor = True
        '
        'CBHumidity
        '
        Me.CBHumidity.AutoSize = True
        Me.CBHumidity.Location = New System.Drawing.Point(281, 214)
        Me.CBHumidity.Name = "CBHumidity"
        Me.CBHumidity.Size = New System.Drawing.Size(108, 17)
        Me.CBHumidity.TabIndex = 44
        Me.CBHumidity.Text = "Relative Humidity"
        Me.CBHumidity.UseVisualStyleBackColor = True
        '
        'CBDewpoint
        '
        Me.CBDewpoint.AutoSize = True
        Me.CBDewpoint.Location = New System.Drawing.Point(160, 260)
        Me.CBDewpoint.Name = "CBDewpoint"
        Me.CBDewpoint.Size = New System.Drawing.Size(75, 17)
        Me.CBDewpoint.TabIndex = 45
        Me.CBDewpoint.Text = "Dew Point"
        Me.CBDewpoint.UseVisualStyleBackColor = True
        '
        'CBDaylight
        '
        Me.CBDaylight.AutoSize = True
        Me.CBDaylight.Location = New System.Drawing.Point(281, 259)
        Me.CBDaylight.Name = "CBDaylight"
        Me.CBDaylight.Size = New System.Drawing.Size(64, 17)
        Me.CBDaylight.TabIndex = 46
        Me.CBDaylight.Text = "Daylight"
        Me.CBDaylight.UseVisualStyleBackColor = True
        '
        'RBCloudSensor1
        '
        Me.RBCloudSensor1.AutoSize = True
        Me.RBCloudSensor1.Location = New System.Drawing.Point(160, 12)
        Me.RBCloudSensor1.Name = "RBCloudSensor1"
        Me.RBCloudSensor1.Size = New System.Drawing.Size(94, 17)
        Me.RBCloudSensor1.TabIndex = 47
        Me.RBCloudSensor1.TabStop = True
        Me.RBCloudSensor1.Text = "Cloud Sensor I"
        Me.RBCloudSensor1.UseVisualStyleBackColor = True
        '
        'RBCloudSensor2
        '
        Me.RBCloudSensor2.AutoSize = True
        Me.RBCloudSensor2.Location = New System.Drawing.Point(270, 12)
        Me.RBCloudSensor2.Name = "RBCloudSensor2"
        Me.RBCloudSensor2.Size = New System.Drawing.Size(97, 17)
        Me.RBCloudSensor2.TabIndex = 48
        Me.RBCloudSensor2.TabStop = True
        Me.RBCloudSensor2.Text = "Cloud Sensor II"
        Me.RBCloudSensor2.UseVisualStyleBackColor = True
        '
        'TBChartUpdateFreqMins
        '
        Me.TBChartUpdateFreqMins.Location = New System.Drawing.Point(160, 161)
        Me.TBChartUpdateFreqMins.Name = "TBChartUpdateFreqMins"
        Me.TBChartUpdateFreqMins.Size = New System.Drawing.Size(48, 20)
        Me.TBChartUpdateFreqMins.TabIndex = 49
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 161)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 24)
        Me.Label3.TabIndex = 50
        Me.Label3.Text = "Max Update Frequecy (mins):"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(214, 161)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 24)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = "(0 = no limit)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SetupForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(490, 327)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TBChartUpdateFreqMins)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.RBCloudSensor2)
        Me.Controls.Add(Me.RBCloudSensor1)
        Me.Controls.Add(Me.CBDaylight)
        Me.Controls.Add(Me.CBDewpoint)
        Me.Controls.Add(Me.CBHumidity)
        Me.Controls.Add(Me.CBWindSpeed)
        Me.Controls.Add(Me.CBAmbientT)
        Me.Controls.Add(Me.CBCloudiness)
        Me.Controls.Add(Me.BtnTestUnsafeCmd)
        Me.Controls.Add(Me.BtnTestChartUpdateCmd)
        Me.Controls.Add(Me.TBUnsafeCmd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TBChartUpdateCmd)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TBChartHistoryLength)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TBXPixels)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TBChartImageFileName)
        Me.Controls.Add(Me.TBChartTitle)
        Me.Controls.Add(Me.TBYPixels)
        Me.Controls.Add(Me.Label14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "SetupForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TBXPixels As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TBChartHistoryLength As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TBChartImageFileName As System.Windows.Forms.TextBox
    Friend WithEvents TBChartTitle As System.Windows.Forms.TextBox
    Friend WithEvents TBYPixels As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents TBChartUpdateCmd As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TBUnsafeCmd As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnTestChartUpdateCmd As System.Windows.Forms.Button
    Friend WithEvents CBCloudiness As System.Windows.Forms.CheckBox
    Friend WithEvents CBAmbientT As System.Windows.Forms.CheckBox
    Friend WithEvents CBWindSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents CBHumidity As System.Windows.Forms.CheckBox
    Friend WithEvents CBDewpoint As System.Windows.Forms.CheckBox
    Friend WithEvents CBDaylight As System.Windows.Forms.CheckBox
    Friend WithEvents RBCloudSensor1 As System.Windows.Forms.RadioButton
    Friend WithEvents RBCloudSensor2 As System.Windows.Forms.RadioButton
    Friend WithEvents TBChartUpdateFreqMins As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtnTestUnsafeCmd As System.Windows.Forms.Button
End Class
