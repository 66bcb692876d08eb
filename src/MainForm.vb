' Monitors a cloud sensor and charts its history in the main window. Init connects a CloudSensor,
' builds a ChartClass over Pesgo1 and starts the BWChart worker. That worker's DoWork thread only
' sleeps and calls ReportProgress, so each chart redraw and chart-command launch runs on the UI
' thread in ProgressChanged. Sensor condition events write to a log file and the status bar, and
' some launch a user-configured command through Shell. Setup and Shutdown stop the worker before
' touching charts or the sensor connection, and Shutdown ends by saving settings and window
' geometry and exiting.
Option Explicit On 

Imports Microsoft.VisualBasic.DateAndTime
Imports System.Drawing
Imports System.ComponentModel
Imports System.Threading

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Relative to the current directory; Init deletes it, so it holds only the current run.
    ''' </summary>
    Private Const cLogFilename As String = "log.txt"
    'Amount of time (sec) to wait after clearing charts before updates start
    Private Const cChartStartupTime As Integer = 12

#Region "InitLoadShutdown"

    ''' <summary>
    ''' WithEvents lets the Handles clauses in the Event Handlers region receive the sensor's
    ''' condition and error events.
    ''' </summary>
    WithEvents cloud As New CloudSensor

    ''' <summary>
    ''' Stays Nothing until Init leaves its setup loop, which is why DoSetupForm and Shutdown test
    ''' it before use.
    ''' </summary>
    Dim charts As ChartClass
    Dim logFileNum As Integer

    ''' <summary>
    ''' Settings are read before Show so the stored geometry applies before the window appears. The
    ''' setup loop repeats the dialog until a sensor type other than None is saved; because charts
    ''' is still Nothing then, DoSetupForm does not restart updates during this loop.
    ''' </summary>
    Private Sub Init()
        BWChart.WorkerReportsProgress = True
        BWChart.WorkerSupportsCancellation = True

        Me.Text = Me.Text & " (v" & My.Application.Info.Version.Major & "." & _
                            My.Application.Info.Version.Minor.ToString("00") & ")"

        GetSettings()
        System.IO.File.Delete(cLogFilename)
        Me.Show()
        LogEntry("")
        LogEntry("")
        LogEntry("Initialization...")

        'Give the user the chance to set sensor type
        Do While My.Settings.SensorType = CloudSensor.SensorType.None
            DoSetupForm()
        Loop

        LogEntry("Creating charts.")
        charts = New ChartClass(Pesgo1)

        ' The setup loop may already have connected the sensor through DoSetupForm, so Start is
        ' skipped when it is running.
        If cloud.Running = False Then
            ConnectCloudSensor()
        End If

        StartChartUpdates()

        LogEntry("Initilization complete.")
    End Sub

    ''' <summary>
    ''' Order matters: the worker stops before SaveChart and Dispose so ProgressChanged cannot reach
    ''' a disposed chart, and the sensor closes after that.
    ''' </summary>
    Private Sub Shutdown()
        ' Application.Exit at the end raises Closing, which calls this again.
        Static shutDown As Boolean
        If shutDown Then Exit Sub
        shutDown = True
        LogEntry("Shutting down...")

        ' From here on, exceptions during teardown are no longer logged through
        ' Application_ThreadException.
        RemoveHandler Application.ThreadException, AddressOf Application_ThreadException

        StopChartUpdates()

        If charts IsNot Nothing Then
            charts.SaveChart()
            charts.Dispose()
        End If

        DisconnectCloudSensor()

        LogEntry("Shutdown complete.")

        SaveSettings()
        Application.Exit()
    End Sub

#End Region

#Region "Charts"


    ''' <summary>
    ''' Time the chart update command was last launched; ExecChartUpdateCmd compares against it.
    ''' </summary>
    Private mChartLastUpdated As DateTime

    Private Sub StartChartUpdates()
        ' RunWorkerAsync throws on a busy worker, so any running one is cancelled first.
        If BWChart.IsBusy Then StopChartUpdates()
        LogEntry("Starting chart updates.")
        charts.ClearChartData()
        charts.HistoryToChart(cloud.HistoryFiltered)
        ' Backdating by exactly the frequency lets the first tick launch the command: with 10
        ' minutes, the first report comes after the 12 s startup wait, so 10.2 minutes have
        ' elapsed, which is more than 10.
        mChartLastUpdated = Now.Subtract(TimeSpan.FromMinutes(My.Settings.ChartUpdateFreqMins))
        BWChart.RunWorkerAsync()
    End Sub
    Private Sub StopChartUpdates()
        If BWChart.IsBusy Then
            LogEntry("Stopping chart updates.")
            BWCancel(BWChart, 5000)
        End If
    End Sub
    ''' <summary>
    ''' Runs on a pool thread and touches no chart; its LogEntry calls reach the status bar through
    ''' SetTBText's Invoke.
    ''' </summary>
    Private Sub BWChart_DoWork(ByVal sender As Object, _
                    ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWChart.DoWork
        Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)

        LogEntry("Starting charts...")

        'If cancelled during sleep, do this...
        If BWSleepCheckCancelled(bw, cChartStartupTime * 1000) Then Exit Sub
        LogEntry("Charts running.")

        ' Each pass waits HistoryLengthHours * 3600 / cDataPoints seconds, so the history span gets
        ' one update per chart slot; for 24 hours that is 86400 / 1333 s, which gives 64816 ms.
        Do
            ' Allowed only because Init set WorkerReportsProgress; the handler runs on the UI
            ' thread.
            BWChart.ReportProgress(0)

            'If cancelled during sleep, do this...
            If BWSleepCheckCancelled(bw, My.Settings.HistoryLengthHours * 3600 / ChartClass.cDataPoints * 1000) Then Exit Do
        Loop
    End Sub
    ''' <summary>
    ''' Because BackgroundWorker raises this on the UI thread, charts and cloud are read here
    ''' without locking; ExecChartUpdateCmd applies its own time gate.
    ''' </summary>
    Private Sub BWChart_ProgressChanged(ByVal sender As Object, _
                        ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BWChart.ProgressChanged
        charts.UpdateChart(cloud)

        ExecChartUpdateCmd()

    End Sub
    ''' <summary>
    ''' An exception from DoWork is rethrown here on the UI thread, where it reaches the
    ''' ThreadException handler attached in Main.
    ''' </summary>
    Private Sub BWChart_RunWorkerCompleted(ByVal sender As Object, _
                           ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWChart.RunWorkerCompleted

        If e.Cancelled Then Exit Sub
        If e.Error IsNot Nothing Then
            Throw e.Error
        End If

    End Sub


    ''' <summary>
    ''' Updates stop while the dialog is open. Axes are rebuilt after every close, even Cancel, but
    ''' the style resets only on an axes or sensor change. Updates restart only once charts exists.
    ''' </summary>
    Private Sub DoSetupForm()
        StopChartUpdates()
        Dim setupDlg As New SetupForm
        Dim result = setupDlg.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            If setupDlg.sensorChanged Then
                'User changed sensor type
                DisconnectCloudSensor()
                ConnectCloudSensor()
            End If
        End If

        If charts IsNot Nothing Then
            If setupDlg.axesChanged Or setupDlg.sensorChanged Then charts.ResetChartStyle()
            charts.RebuildChartAxes()
            StartChartUpdates()
        End If

        setupDlg = Nothing
    End Sub

    ''' <summary>
    ''' A failed Start opens setup. A sensor change there reconnects, which can open setup again,
    ''' until Start succeeds or the dialog closes without a sensor change.
    ''' </summary>
    Private Sub ConnectCloudSensor()
        LogEntry("Starting cloud sensor monitor.")
        If cloud.Start = False Then
            LogEntry("ERROR: could not start cloud sensor monitor.")
            MsgBox("Error: could not start Clarity. Please make sure it is installed and that you have the " & _
                "correct sensor type selected in Setup.")
            DoSetupForm()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing when not running, so Shutdown's call after cloud_SensorError has no effect.
    ''' </summary>
    Private Sub DisconnectCloudSensor()
        If cloud.Running Then
            LogEntry("Terminating cloud sensor monitor.")
            cloud.Close()
        End If
    End Sub

#End Region

#Region "Process Management"

    Public Sub ExecChartUpdateCmd()
        ExecChartUpdateCmd(AppWinStyle.MinimizedNoFocus)
    End Sub
    ''' <summary>
    ''' lpid is a per-method Static, separate from ExecUnsafeCmd's. Shell with Wait True returns 0
    ''' if the process ends within 5 s, otherwise its id. So lpid is nonzero only for a command
    ''' still running after 5 s, and this UI-thread call can block that long.
    ''' </summary>
    Public Sub ExecChartUpdateCmd(ByVal style As AppWinStyle)
        Static lpid As Integer

        ' Or evaluates both operands; VB's = treats Nothing as an empty string, so neither test
        ' throws.
        If My.Settings.ChartUpdateCmd Is Nothing Or My.Settings.ChartUpdateCmd = "" Then Exit Sub

        If Now.Subtract(mChartLastUpdated).TotalMinutes > My.Settings.ChartUpdateFreqMins Then
            'Ensure that any previously kicked-off process is finished
            'before running the update command again.
            If Not lpid = 0 Then
                Try
                    ' GetProcessById throws ArgumentException when no process has that id, meaning
                    ' the earlier command has ended.
                    Process.GetProcessById(lpid)
                Catch ex As ArgumentException
                    lpid = 0
                End Try
            End If
            If lpid = 0 Then
                Try
                    lpid = Shell(My.Settings.ChartUpdateCmd, style, True, 5000)
                    ' Set only after a launch succeeds, so a failed or skipped launch is retried
                    ' on the next chart tick.
                    mChartLastUpdated = Now
                Catch ex As Exception
                    LogEntry("Error running chart update command: " & ex.Message)
                End Try
            End If
        End If


    End Sub
    Private Sub BWChartUpdateCmd_DoWork(ByVal sender As Object, _
                ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWChartUpdateCmd.DoWork
        Try
            Shell(My.Settings.ChartUpdateCmd, AppWinStyle.MinimizedNoFocus, True, 120000)
        Catch ex As Exception
            LogEntry("Error running chart update command: " & ex.Message)
        End Try
    End Sub

    Public Sub ExecUnsafeCmd()
        ExecUnsafeCmd(AppWinStyle.MinimizedNoFocus)
    End Sub
    ''' <summary>
    ''' Unlike the chart command there is no time gate: every alert event tries to launch. The lpid
    ''' check only skips a launch while the previous command is still running past its 5 s wait.
    ''' </summary>
    Public Sub ExecUnsafeCmd(ByVal style As AppWinStyle)
        Static lpid As Integer

        If My.Settings.UnsafeCmd Is Nothing Or My.Settings.UnsafeCmd = "" Then Exit Sub

        'Ensure that any previously kicked-off process is finished
        'before running the update command again.
        If Not lpid = 0 Then
            Try
                Process.GetProcessById(lpid)
            Catch ex As ArgumentException
                lpid = 0
            End Try
        End If
        If lpid = 0 Then
            Try
                lpid = Shell(My.Settings.UnsafeCmd, style, True, 5000)
            Catch ex As Exception
                LogEntry("Error running unsafe conditions command: " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub BWUnsafeConditionsCmd_DoWork(ByVal sender As Object, _
                ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWUnsafeConditionsCmd.DoWork
    End Sub

    Dim WithEvents BWChart As New BackgroundWorker
    Dim WithEvents BWChartUpdateCmd As New BackgroundWorker
    Dim WithEvents BWUnsafeConditionsCmd As New BackgroundWorker

#End Region

#Region "Settings Management"

    Private Sub GetSettings()
        GetWindowSizeAndPos()

        'Handle user upgrade to new version when settings changed
        If My.Settings.UpgradeSettings Then
            My.Settings.Upgrade()
            My.Settings.UpgradeSettings = False
        End If
    End Sub
    Private Sub SaveSettings()
        My.Settings.Save()
        SaveWindowSizeAndPos()
    End Sub

    ''' <summary>
    ''' GetSetting reads the VB program-settings registry area, defaulting to the current size and
    ''' position. The window must fit inside the first screen. On a 1920-wide screen, x 1500 with
    ''' width 600 ends at 2100, so the designer layout is kept.
    ''' </summary>
    Private Sub GetWindowSizeAndPos()
        Dim width, height, ypos, xpos As Integer
        Dim s As Rectangle

        width = GetSetting(Application.ProductName, "MainForm", "FormWidth", Me.Size.Width)
        height = GetSetting(Application.ProductName, "MainForm", "FormHeight", Me.Size.Height)
        xpos = GetSetting(Application.ProductName, "MainForm", "FormXPos", Me.DesktopLocation.X)
        ypos = GetSetting(Application.ProductName, "MainForm", "FormYPos", Me.DesktopLocation.Y)

        s = Screen.AllScreens(0).Bounds

        Dim isAcceptableSize As Boolean = True 'Assume would be acceptable
        isAcceptableSize = isAcceptableSize And xpos >= s.Left And xpos <= s.Right
        isAcceptableSize = isAcceptableSize And ypos >= s.Top And ypos <= s.Bottom
        isAcceptableSize = isAcceptableSize And xpos + width >= 0 And xpos + width <= s.Right
        isAcceptableSize = isAcceptableSize And ypos + height >= 0 And ypos + height <= s.Bottom

        If isAcceptableSize Then
            ' Mono applies CenterScreen after Load, which would move the window again.
            Me.StartPosition = FormStartPosition.Manual
            Me.Size = New System.Drawing.Size(width, height)
            Me.DesktopLocation = New System.Drawing.Point(xpos, ypos)
        End If

    End Sub
    ''' <summary>
    ''' The same bounds check is applied before saving. A minimized window, which Windows places at
    ''' -32000, fails it and leaves the previous values stored.
    ''' </summary>
    Private Sub SaveWindowSizeAndPos()
        Dim width, height, ypos, xpos As Integer
        Dim s As Rectangle = Screen.AllScreens(0).Bounds

        width = Me.Size.Width
        height = Me.Size.Height
        xpos = Me.DesktopLocation.X
        ypos = Me.DesktopLocation.Y

        Dim isAcceptableSize As Boolean = True 'Start out assuming size would be acceptable
        isAcceptableSize = isAcceptableSize And xpos >= s.Left And xpos <= s.Right
        isAcceptableSize = isAcceptableSize And ypos >= s.Top And ypos <= s.Bottom
        isAcceptableSize = isAcceptableSize And xpos + width >= 0 And xpos + width <= s.Right
        isAcceptableSize = isAcceptableSize And ypos + height >= 0 And ypos + height <= s.Bottom

        If isAcceptableSize Then
            SaveSetting(Application.ProductName, "MainForm", "FormWidth", width)
            SaveSetting(Application.ProductName, "MainForm", "FormHeight", height)
            SaveSetting(Application.ProductName, "MainForm", "FormXPos", xpos)
            SaveSetting(Application.ProductName, "MainForm", "FormYPos", ypos)
        End If

    End Sub

#End Region

#Region "Forms"
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GC.Collect()
        Init()
    End Sub

    ''' <summary>
    ''' Application.Exit in Shutdown raises Closing again; Shutdown's static flag ignores the second
    ''' call.
    ''' </summary>
    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Shutdown()
    End Sub

    Private Sub MIGraphSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIGraphSetup.Click
        DoSetupForm()
    End Sub
    Private Sub MIGraphClearData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIGraphClearData.Click
        ' Both the sensor's stored history and the plotted data are cleared; the worker keeps
        ' running.
        cloud.ClearHistory()
        charts.ClearChartData()
    End Sub
    Private Sub MIGraphResetStyle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIGraphResetStyle.Click
        charts.ResetChartStyle()
        ' Resetting the style empties the chart, so the filtered history is plotted again.
        charts.HistoryToChart(cloud.HistoryFiltered)
    End Sub
    Private Sub MIAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIAbout.Click
        Process.Start("http://www.sensorgraph.example/CloudSensorGraph.php")
    End Sub
#End Region

#Region "Event Handlers"

    Private Sub cloud_Clear() Handles cloud.Clear
        LogEntry("Sky is clear.")
    End Sub
    Private Sub cloud_Cloudy() Handles cloud.Cloudy
        LogEntry("Sky is cloudy.")
    End Sub
    Private Sub cloud_VeryCloudy() Handles cloud.VeryCloudy
        LogEntry("ALERT: Sky is very cloudy.")
        ' Very cloudy, wet, timeout and sensor error all launch the command; clear and cloudy only
        ' log.
        ExecUnsafeCmd()
    End Sub
    Private Sub cloud_Wet() Handles cloud.Wet
        LogEntry("ALERT: Rain or snow.")
        ExecUnsafeCmd()
    End Sub
    Private Sub cloud_Timeout() Handles cloud.Timeout
        LogEntry("ALERT: Cloud sensor timeout.")
        ExecUnsafeCmd()
    End Sub
    Private Sub cloud_SensorError(ByVal message As String) Handles cloud.SensorError
        LogEntry("Cloud Sensor Error: " & message)
        ' The command launches before the sensor is closed. Shutdown's own StopChartUpdates then
        ' finds the worker idle.
        ExecUnsafeCmd()

        StopChartUpdates()
        DisconnectCloudSensor()
        MsgBox("Fatal error. The program will now close. Please check the log file " & _
               "for more information.", MsgBoxStyle.Critical)
        Shutdown()
    End Sub
    Private Sub cloud_Updated() Handles cloud.Updated

    End Sub

#End Region

#Region "General helper functions"

    'Sleep in short increments
    '  to allow fast response to cancellation request while still 
    '  being relatively low impact on CPU
    Shared Function BWSleepCheckCancelled(ByVal bw As BackgroundWorker, ByVal msec As Integer) As Boolean
        ' Sleeps in 50 ms slices, checking for cancellation after each one, so a request is seen
        ' within about 50 ms. A 12000 ms wait takes about 240 slices and returns False if none is
        ' cancelled.
        Dim cLoopTimeLimit As TimeSpan = TimeSpan.FromMilliseconds(50)
        Dim timeLimit As Date, remain As TimeSpan

        timeLimit = Now.AddMilliseconds(msec)
        Do While Now < timeLimit
            remain = timeLimit.Subtract(Now)
            If remain > cLoopTimeLimit Then
                Thread.Sleep(cLoopTimeLimit)        'Sleep the loop time limit
            ElseIf remain > TimeSpan.Zero Then
                Thread.Sleep(remain)                'Sleep almost exact to rquested sleep time
            End If
            If bw.CancellationPending Then Return True
            Application.DoEvents()
        Loop
        Return False
    End Function
    ''' <summary>
    ''' On the UI thread, IsBusy clears only once the completion message is processed. DoEvents
    ''' pumps it, or the loop would wait until the timeout throws.
    ''' </summary>
    Shared Sub BWCancel(ByVal bw As BackgroundWorker, ByVal timeoutms As Integer)
        Dim cLoopTimeLimit As TimeSpan = TimeSpan.FromMilliseconds(50)
        Dim timeoutDate As Date, remain As TimeSpan

        bw.CancelAsync()

        timeoutDate = Now.AddMilliseconds(timeoutms)
        Do While bw.IsBusy
            remain = timeoutDate.Subtract(Now)
            If remain > cLoopTimeLimit Then
                Thread.Sleep(cLoopTimeLimit)        'Sleep the loop time limit
            ElseIf remain > TimeSpan.Zero Then
                Thread.Sleep(remain)                'Sleep almost exact to rquested sleep time
            Else
                Throw New Exception("Timeout in trying to cancel background worker.")
            End If
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' May run on UI or worker threads. The file is opened and closed on every call, and an
    ''' IOException from a competing writer leads to a retry after a random 0–100 ms wait. The loop
    ''' has no retry limit.
    ''' </summary>
    Sub LogEntry(ByVal text As String)
        Dim fn As Integer
        Dim success As Boolean = False

        Do
            Try
                fn = FreeFile()
                FileOpen(fn, cLogFilename, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.LockWrite)
                success = True
            Catch ex As System.IO.IOException
                success = False
                'Wait for access
                Threading.Thread.Sleep(CInt(Rnd() * 100))
            End Try
        Loop While success = False

        text = Now.ToString("yyyy-MM-dd HH:mm:ss") & " --> " & text
        PrintLine(fn, text)
        FileClose(fn)

        SetTBText(StatusBar1, text)
    End Sub
    Delegate Sub SetTextCallback(ByVal textBox As Object, ByVal text As String)
    ''' <summary>
    ''' The Object parameter makes InvokeRequired, Invoke and Text late-bound. The Invoke call
    ''' re-enters this method on the UI thread, where the Else branch sets the text.
    ''' </summary>
    Private Sub SetTBText(ByVal textBox As Object, ByVal text As String)
        Dim settext As SetTextCallback

        'InvokeRequired required compares the thread ID of the
        'calling thread to the thread ID of the creating thread.
        'If these threads are different, it returns true.
        If textBox.InvokeRequired Then
            settext = New SetTextCallback(AddressOf SetTBText)
            ' Invoked through the control that was checked: under Mono the form's own
            ' InvokeRequired stays False until its Load has returned.
            textBox.Invoke(settext, New Object() {textBox, text})
        Else
            textBox.Text = text
        End If
    End Sub

    'Conversions
    Shared Function TempCtoF(ByVal tempC As Double) As Double
        ' 100 C gives 212 F.
        Return tempC * 9 / 5 + 32
    End Function
    Shared Function RelTempCtoF(ByVal relTempC As Double) As Double
        ' For differences, so no 32 offset: a 10 C difference is 18 F.
        Return relTempC * 9 / 5
    End Function
    Shared Function TempFtoC(ByVal tempF As Double) As Double
        Return (tempF - 32) * 5 / 9
    End Function
    Shared Function KphToMph(ByVal speedKph As Double) As Double
        ' 100 km/h gives 62.14 mph.
        Return speedKph * 0.6214
    End Function

    Public Sub Application_ThreadException(ByVal sender As Object, _
        ByVal e As Threading.ThreadExceptionEventArgs)

        ' Only the first line of this multi-line text gets LogEntry's timestamp prefix.
        Dim sw As New System.IO.StringWriter()

        sw.WriteLine("EXCEPTION in " & e.Exception.Source.ToString & ": " & e.Exception.Message)
        sw.WriteLine("")
        sw.WriteLine("Stack Trace:")
        sw.WriteLine(e.Exception.StackTrace)
        sw.WriteLine("")

        LogEntry(sw.ToString)
    End Sub

#End Region

#Region " Debugging Methods "

    <STAThread()> Public Shared Sub Main()
        Dim mf As New MainForm
        ' Attached before Run, so exceptions during Load and Init are logged; Shutdown detaches
        ' it.
        AddHandler Application.ThreadException, AddressOf mf.Application_ThreadException
        Application.Run(mf)
    End Sub

#End Region

End Class
