Imports System.ComponentModel


Public Class SetupForm
    ''' <summary>
    ''' Read by the caller after the dialog closes with OK. Each flag is set only when a stored
    ''' value actually differs, and nothing here clears it.
    ''' </summary>
    Public sensorChanged As Boolean = False
    Public axesChanged As Boolean = False

    Private Sub SetupForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ********** load configuration values from settings file *******************
        TBChartTitle.Text = My.Settings.ChartTitle
        TBChartImageFileName.Text = My.Settings.ChartImageFilename
        TBXPixels.Text = My.Settings.ChartImageXSize
        TBYPixels.Text = My.Settings.ChartImageYSize
        TBChartHistoryLength.Text = My.Settings.HistoryLengthHours
        TBChartUpdateCmd.Text = My.Settings.ChartUpdateCmd
        TBChartUpdateFreqMins.Text = My.Settings.ChartUpdateFreqMins
        TBUnsafeCmd.Text = My.Settings.UnsafeCmd
        CBCloudiness.Checked = My.Settings.GraphCloudiness
        CBAmbientT.Checked = My.Settings.GraphAmbientT
        CBDewpoint.Checked = My.Settings.GraphDewpoint
        CBHumidity.Checked = My.Settings.GraphHumidity
        CBWindSpeed.Checked = My.Settings.GraphWindSpeed
        CBDaylight.Checked = My.Settings.GraphDaylight
        If My.Settings.SensorType = 1 Then
            RBCloudSensor1.Checked = True
            ' Setting the radio button above fires its CheckedChanged handler, which enables OK,
            ' and loading the text boxes fires their TextChanged handlers too. OK must be disabled
            ' after all of that, so keep this block last among the loads.
            ButtonOK.Enabled = False
        ElseIf My.Settings.SensorType = 2 Then
            RBCloudSensor2.Checked = True
            ButtonOK.Enabled = False
        Else
            RBCloudSensor1.Checked = True
            ButtonOK.Enabled = True
        End If
        ' end loading... -----------------------------------

        UpdateFormControls()
        Me.AcceptButton = ButtonOK
    End Sub

    ' Selectively enables checkboxes depending on which sensor type is selected.
    Private Sub UpdateFormControls()
        ' The save code relies on the boxes that Cloud Sensor I lacks being unchecked as well.
        If RBCloudSensor1.Checked Then    ' Cloud Sensor I only provides cloudiness, temp
            CBDewpoint.Enabled = False
            CBHumidity.Enabled = False
            CBWindSpeed.Enabled = False
            CBDaylight.Enabled = False
            CBDewpoint.Checked = False
            CBHumidity.Checked = False
            CBWindSpeed.Checked = False
            CBDaylight.Checked = False
        Else ' Cloud Sensor II provides all sensors
            CBDewpoint.Enabled = True
            CBHumidity.Enabled = True
            CBWindSpeed.Enabled = True
            CBDaylight.Enabled = True
        End If
    End Sub
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Try
            ' ********** load configuration values from setup form into settings file *************
            ' user-supplied values no further error checking

            ' text values
            My.Settings.ChartTitle = TBChartTitle.Text
            My.Settings.ChartImageFilename = TBChartImageFileName.Text
            ' CInt rounds text with decimals, so "12.6" becomes 13. Non-numeric text throws and
            ' ends up in the Catch below.
            My.Settings.ChartImageXSize = CInt(TBXPixels.Text) ' these inputs must be numeric
            My.Settings.ChartImageYSize = CInt(TBYPixels.Text)
            My.Settings.HistoryLengthHours = TBChartHistoryLength.Text
            My.Settings.ChartUpdateCmd = TBChartUpdateCmd.Text
            My.Settings.ChartUpdateFreqMins = TBChartUpdateFreqMins.Text
            My.Settings.UnsafeCmd = TBUnsafeCmd.Text
            ' this relies on the checkboxes to have been disabled and unchecked
            ' if sensor I, II respectively, is not used and on the detection 
            ' of axesChanged in the calling code.
            ' First, store the graph selections
            If My.Settings.GraphCloudiness <> CBCloudiness.Checked Then
                My.Settings.GraphCloudiness = CBCloudiness.Checked
                axesChanged = True
            End If
            If My.Settings.GraphAmbientT <> CBAmbientT.Checked Then
                My.Settings.GraphAmbientT = CBAmbientT.Checked
                axesChanged = True
            End If
            If My.Settings.GraphDewpoint <> CBDewpoint.Checked Then
                My.Settings.GraphDewpoint = CBDewpoint.Checked
                axesChanged = True
            End If
            If My.Settings.GraphHumidity <> CBHumidity.Checked Then
                My.Settings.GraphHumidity = CBHumidity.Checked
                axesChanged = True
            End If
            If My.Settings.GraphWindSpeed <> CBWindSpeed.Checked Then
                My.Settings.GraphWindSpeed = CBWindSpeed.Checked
                axesChanged = True
            End If
            If My.Settings.GraphDaylight <> CBDaylight.Checked Then
                My.Settings.GraphDaylight = CBDaylight.Checked
                axesChanged = True
            End If
            ' second, check which Cloud Sensor is selected
            If RBCloudSensor1.Checked Then
                If My.Settings.SensorType <> 1 Then
                    My.Settings.SensorType = 1
                    sensorChanged = True
                End If
            ElseIf RBCloudSensor2.Checked Then
                If My.Settings.SensorType <> 2 Then
                    My.Settings.SensorType = 2
                    sensorChanged = True
                End If
            Else
                ' Load always checks one radio button, so this is reached only if both end up
                ' unchecked.
                Throw New Exception("ERROR: Neither sensor type radio button selected.")
            End If

            ' end save...  ------------------------------
        Catch ex As Exception
            ' The method returns without setting DialogResult, so the dialog stays open for the
            ' entries to be corrected.
            MsgBox("There is an error somewhere... please check entries.")
            Return
        End Try
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

#Region "Buttons"

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Don't save anything
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Switching sensors fires this handler on the button being cleared as well as the one being
    ''' set, so UpdateFormControls may run twice. That is harmless because it only sets Enabled,
    ''' and for Cloud Sensor I unchecks the boxes it lacks.
    ''' </summary>
    Private Sub RBCloudSensor1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCloudSensor1.CheckedChanged
        ' sensor type selection is enough to allow change acceptance...
        ButtonOK.Enabled = True
        ' ...update form controls
        UpdateFormControls()
    End Sub
    Private Sub RBCloudSensor2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCloudSensor2.CheckedChanged
        ' sensor type selection is enough to allow change acceptance...
        ButtonOK.Enabled = True
        ' ...update form controls
        UpdateFormControls()
    End Sub
    Private Sub TBChartTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBChartTitle.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub TBChartHistoryLength_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBChartHistoryLength.TextChanged
        ButtonOK.Enabled = True
    End Sub
    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box until the text converts. CDbl accepts any number the
    ''' current culture parses, not only whole numbers.
    ''' </summary>
    Private Sub TBChartHistoryLength_Validating(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles TBChartHistoryLength.Validating
        Try
            Dim histl As Double = CDbl(TBChartHistoryLength.Text)
        Catch ex As Exception
            e.Cancel = True
            TBChartHistoryLength.SelectAll()
            TBChartHistoryLength.Focus()
            MsgBox("Please enter a valid integer for the chart history length in hours.")
        End Try
    End Sub
    Private Sub TBChartUpdateFreqMins_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBChartUpdateFreqMins.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub TBChartUpdateFreqMins_Validating(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles TBChartUpdateFreqMins.Validating
        Try
            Dim freq As Double = CDbl(TBChartUpdateFreqMins.Text)
        Catch ex As Exception
            e.Cancel = True
            TBChartUpdateFreqMins.SelectAll()
            TBChartUpdateFreqMins.Focus()
            MsgBox("Please enter a valid integer for the chart update frequency in minutes.")
        End Try
    End Sub
    Private Sub TBChartImageFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBChartImageFileName.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub TBChartImageFileName_Validating(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles TBChartImageFileName.Validating
        ' The length check keeps Substring from getting a negative start on short text. The
        ' comparison is case-insensitive, so "chart.GIF" passes and "gif" alone fails.
        If TBChartImageFileName.Text.Length >= 4 AndAlso TBChartImageFileName.Text.Substring(TBChartImageFileName.Text.Length - 4).ToLower = ".gif" Then
            ' OK...
        Else
            e.Cancel = True
            TBChartImageFileName.SelectAll()
            TBChartImageFileName.Focus()
            MsgBox("Chart image filename must be a valid file name ending in "".gif"".")
        End If
    End Sub
    Private Sub TBXPixels_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBXPixels.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub TBXPixels_Validating(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles TBXPixels.Validating
        Try
            Dim x As Integer = CInt(TBXPixels.Text)
        Catch ex As Exception
            e.Cancel = True
            TBXPixels.SelectAll()
            TBXPixels.Focus()
            MsgBox("Please enter a valid integer for the X pixel size of the saved image.")
        End Try
    End Sub
    Private Sub TBYPixels_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBYPixels.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub TBYPixels_Validating(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles TBYPixels.Validating
        Try
            Dim y As Integer = CInt(TBYPixels.Text)
        Catch ex As Exception
            e.Cancel = True
            TBYPixels.SelectAll()
            TBYPixels.Focus()
            MsgBox("Please enter a valid integer for the Y pixel size of the saved image.")
        End Try
    End Sub
    Private Sub TBChartUpdateCmd_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBChartUpdateCmd.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub TBUnsafeCmd_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBUnsafeCmd.TextChanged
        ButtonOK.Enabled = True
    End Sub
    Private Sub ButtonTestChartUpdateCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTestChartUpdateCmd.Click
        Try
            ' With Wait set to True, the UI thread blocks until the command exits or the timeout
            ' passes. Errors such as a missing program are shown instead of being thrown.
            Shell(TBChartUpdateCmd.Text, AppWinStyle.NormalFocus, True, 30)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    Private Sub ButtonTestUnsafeCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTestUnsafeCmd.Click
        Try
            Shell(TBUnsafeCmd.Text, AppWinStyle.NormalFocus, True, 30) ' 30 second time-out limit 
        Catch ex As Exception
            MsgBox("Error: " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' These checkbox handlers only ever enable OK. Returning a box to its stored value does not
    ''' disable OK again. Load does not leave OK enabled through them: the loaded states equal the
    ''' settings, and Cloud Sensor I unchecks the boxes it lacks before Load disables OK.
    ''' </summary>
    Private Sub CBCloudiness_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBCloudiness.CheckedChanged
        If CBCloudiness.Checked <> My.Settings.GraphCloudiness Then
            ButtonOK.Enabled = True
        End If
    End Sub
    Private Sub CBAmbientT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBAmbientT.CheckedChanged
        If CBAmbientT.Checked <> My.Settings.GraphAmbientT Then
            ButtonOK.Enabled = True
        End If
    End Sub
    Private Sub CBDewpoint_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBDewpoint.CheckedChanged
        If CBDewpoint.Checked <> My.Settings.GraphDewpoint Then
            ButtonOK.Enabled = True
        End If
    End Sub
    Private Sub CBHumidity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBHumidity.CheckedChanged
        If CBHumidity.Checked <> My.Settings.GraphHumidity Then
            ButtonOK.Enabled = True
        End If
    End Sub
    Private Sub CBWindSpeed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBWindSpeed.CheckedChanged
        If CBWindSpeed.Checked <> My.Settings.GraphWindSpeed Then
            ButtonOK.Enabled = True
        End If
    End Sub
    Private Sub CBDaylight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBDaylight.CheckedChanged
        If CBDaylight.Checked <> My.Settings.GraphDaylight Then
            ButtonOK.Enabled = True
        End If
    End Sub

#End Region




End Class
