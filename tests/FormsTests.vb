''' <summary>
''' Drives MainForm and SetupForm in a fresh TestFolder and judges them by what they leave behind.
''' That includes log.txt, the files written by the configured shell commands, stored settings and
''' the message-box texts caught by MessageBoxes. Each command is an sh -c append, so every run
''' leaves one line to count. Lines reads a file that may not exist yet, and Logged reduces each log
''' line to its message.
''' </summary>
Public Class FormsTests
    Implements IDisposable

    Private ReadOnly folder As New TestFolder

    Public Sub Dispose() Implements IDisposable.Dispose
        folder.Dispose()
    End Sub

    Private Function Lines(ByVal fileName As String) As String()
        ' A missing file counts as no lines, so a command that has not run yet reads as zero.
        Return If(File.Exists(fileName), File.ReadAllLines(fileName), {})
    End Function

    Private Function Logged() As String()
        ' This keeps the text after the first " --> ", skipping its five characters, so entries
        ' can be matched by message alone.
        Return Lines("log.txt").Select(Function(l) l.Substring(l.IndexOf(" --> ") + 5)).ToArray()
    End Function

    <Fact>
    Public Sub StartWithoutClarityReopensSetupThenAlertsRunTheUnsafeCommandAndCloseShutsDown()
        ' Upgrade would take back the values set here for the test.
        My.Settings.UpgradeSettings = False
        ' Sensor II starts out selected, so the stored type of 1 at the end shows that Setup's
        ' choice was kept.
        My.Settings.SensorType = CloudSensor.SensorType.CloudSensorII
        My.Settings.UnsafeCmd = "sh -c ""echo alert >> unsafe.txt"""
        ' The window's size and position are kept under the program's product name, its assembly's.
        Dim product As String = GetType(MainForm).Assembly.GetName().Name
        ' These are the window size and position stored beforehand, which Show must apply.
        For Each stored As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {
                {"FormWidth", 600}, {"FormHeight", 450}, {"FormXPos", 30}, {"FormYPos", 40}}
            SaveSetting(product, "MainForm", stored.Key, stored.Value)
        Next
        ' Both boxes appear during Show: first the failure message, which MessageBoxes closes,
        ' then the modal Setup, which OnSetup fills in.
        Using boxes As New MessageBoxes
            ' In Setup the user switches to Cloud Sensor I once Clarity is running.
            boxes.OnSetup = Sub(setup)
                                folder.WriteClarity("rain=1")
                                setup.RBCloudSensor1.Checked = True
                                setup.ButtonOK.PerformClick()
                            End Sub
            Dim form As New MainForm
            form.Show()
            Assert.Equal("Cloud Sensor Graph II (v1.00)", form.Text)
            Assert.Equal(2, boxes.Texts.Count)
            Assert.StartsWith("Error: could not start Clarity.", boxes.Texts(0))
            Assert.Equal("Setup", boxes.Texts(1))
            ' The alert both logs its message and runs UnsafeCmd, whose single appended line is
            ' checked next.
            Assert.True(TestFolder.WaitFor(Function() Logged().Contains("ALERT: Rain or snow."), 10))
            Assert.Equal({"alert"}, Lines("unsafe.txt"))
            Assert.Equal(New Rectangle(30, 40, 600, 450), form.DesktopBounds)
            ' The form is moved before closing, so the stored FormXPos of 50 shows that the
            ' location is saved on close.
            form.DesktopLocation = New Point(50, 60)
            form.Close()
        End Using

        Dim log As String() = Logged()
        For Each entry As String In {"Initialization...", "ERROR: could not start cloud sensor monitor.", "Creating charts.",
                                     "Starting cloud sensor monitor.", "Starting chart updates.", "Initilization complete.",
                                     "Shutdown complete."}
            Assert.Contains(entry, log)
        Next
        ' The shutdown message is logged exactly once.
        Assert.Single(log, "Shutting down...")
        Assert.True(File.Exists("chart.ggs"))
        Assert.Equal(1, My.Settings.SensorType)
        Assert.Equal("50", GetSetting(product, "MainForm", "FormXPos"))
    End Sub

    <Fact>
    Public Sub ChartUpdateCommandRunsAtMostOnceInItsInterval()
        ' Every run appends one line, so the line count is the number of runs.
        My.Settings.ChartUpdateCmd = "sh -c ""echo update >> updates.txt"""
        My.Settings.ChartUpdateFreqMins = 10
        Using form As New MainForm
            ' The file is read straight after the calls, so each run has written its line by the
            ' time the call returns. With a ten-minute interval, the second call is skipped.
            form.ExecChartUpdateCmd()
            form.ExecChartUpdateCmd()
            Assert.Single(Lines("updates.txt"))
            ' An interval of zero lets the very next call run again.
            My.Settings.ChartUpdateFreqMins = 0
            form.ExecChartUpdateCmd()
            Assert.Equal(2, Lines("updates.txt").Length)
        End Using
    End Sub

    <Fact>
    Public Sub SetupShowsTheStoredValuesTriesTheCommandsAndStoresNothingOnCancel()
        My.Settings.SensorType = CloudSensor.SensorType.CloudSensorII
        My.Settings.ChartTitle = "Roof"
        Using setup As New SetupForm
            setup.Show()
            Assert.Equal("Roof", setup.TBChartTitle.Text)
            ' 640 is the X pixel size left by the settings reset, since nothing here sets it.
            Assert.Equal("640", setup.TBXPixels.Text)
            Assert.True(setup.RBCloudSensor2.Checked)
            ' OK starts disabled and is enabled by the first edit.
            Assert.False(setup.ButtonOK.Enabled)
            Assert.True(setup.CBDaylight.Enabled)
            setup.TBChartUpdateFreqMins.Text = "5"
            Assert.True(setup.ButtonOK.Enabled)

            ' Under Sensor I, the four graph options that follow can no longer be chosen.
            setup.RBCloudSensor1.Checked = True
            For Each box As CheckBox In {setup.CBDewpoint, setup.CBHumidity, setup.CBWindSpeed, setup.CBDaylight}
                Assert.False(box.Enabled)
            Next
            setup.TBChartTitle.Text = "Dome"
            setup.TBChartUpdateCmd.Text = "sh -c ""echo update >> tried.txt"""
            setup.TBUnsafeCmd.Text = "sh -c ""echo unsafe >> tried.txt"""
            ' The test buttons run the commands as typed, not as stored, and WaitFor allows for
            ' output that arrives a little later.
            setup.BtnTestChartUpdateCmd.PerformClick()
            Assert.True(TestFolder.WaitFor(Function() Lines("tried.txt").Length = 1, 5))
            setup.BtnTestUnsafeCmd.PerformClick()
            Assert.True(TestFolder.WaitFor(Function() Lines("tried.txt").Length = 2, 5))
            ' On Cancel nothing is stored: the title, the sensor type and the empty UnsafeCmd keep
            ' their earlier values.
            setup.ButtonCancel.PerformClick()
            Assert.Equal(DialogResult.Cancel, setup.DialogResult)
        End Using
        Assert.Equal("Roof", My.Settings.ChartTitle)
        Assert.Equal(2, My.Settings.SensorType)
        Assert.Equal("", My.Settings.UnsafeCmd)
    End Sub

    <Fact>
    Public Sub SetupStoresOnOkAndRefusesBadEntriesWithItsMessages()
        Using setup As New SetupForm, boxes As New MessageBoxes
            setup.Show()
            ' Each box in turn gets an invalid value, fails validation with its own message box,
            ' and then gets a valid value back. That accounts for the first three texts.
            For Each entry As KeyValuePair(Of TextBox, String) In New Dictionary(Of TextBox, String) From {
                    {setup.TBXPixels, "320"}, {setup.TBChartHistoryLength, "0.5"}, {setup.TBChartImageFileName, "sky.gif"}}
                entry.Key.Text = "a.png"
                Assert.False(setup.ValidateChildren())
                entry.Key.Text = entry.Value
            Next
            ' With an invalid Y size, OK shows only the general message as the fourth text and
            ' does not return OK.
            setup.TBYPixels.Text = "tall"
            setup.ButtonOK.PerformClick()
            Assert.Equal({"Please enter a valid integer for the X pixel size of the saved image.",
                          "Please enter a valid integer for the chart history length in hours.",
                          "Chart image filename must be a valid file name ending in "".gif"".",
                          "There is an error somewhere... please check entries."}, boxes.Texts)
            Assert.NotEqual(DialogResult.OK, setup.DialogResult)

            setup.TBYPixels.Text = "200"
            setup.CBHumidity.Checked = False
            ' With every entry valid, OK succeeds and sets both change flags.
            setup.ButtonOK.PerformClick()
            Assert.Equal(DialogResult.OK, setup.DialogResult)
            Assert.True(setup.sensorChanged)
            Assert.True(setup.axesChanged)
        End Using
        ' The stored values are the ones entered before the final OK.
        Assert.Equal(1, My.Settings.SensorType)
        Assert.Equal(320, My.Settings.ChartImageXSize)
        Assert.Equal(0.5, My.Settings.HistoryLengthHours)
        Assert.Equal("sky.gif", My.Settings.ChartImageFilename)
        Assert.False(My.Settings.GraphHumidity)
    End Sub
End Class
