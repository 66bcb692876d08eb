''' <summary>
''' Drives CloudSensor against a clarity.txt written by TestFolder and checks which events it
''' raises, in what order, and the filtered data and history it keeps. Each test gets a fresh folder
''' and fresh settings through the field initializers. The constructor records every event name in
''' the shared raised list. Most tests call Poll themselves after Start, while the first relies on
''' the sensor's own timer.
''' </summary>
Public Class CloudSensorTests
    Implements IDisposable

    ''' <summary>
    ''' This is created before the constructor body runs, so its reset of My.Settings comes first
    ''' and the sensor type set at the end of Sub New is kept.
    ''' </summary>
    Private ReadOnly folder As New TestFolder
    Private ReadOnly cloud As New CloudSensor
    Private ReadOnly raised As New List(Of String)

    Public Sub New()
        ' Each handler appends the event's name, so tests can assert both which events came and
        ' their order; SensorError also keeps its message.
        AddHandler cloud.Clear, Sub() raised.Add("Clear")
        AddHandler cloud.Cloudy, Sub() raised.Add("Cloudy")
        AddHandler cloud.VeryCloudy, Sub() raised.Add("VeryCloudy")
        AddHandler cloud.Wet, Sub() raised.Add("Wet")
        AddHandler cloud.Timeout, Sub() raised.Add("Timeout")
        AddHandler cloud.SensorError, Sub(message) raised.Add("SensorError: " & message)
        AddHandler cloud.Updated, Sub() raised.Add("Updated")
        My.Settings.SensorType = CloudSensor.SensorType.CloudSensorII
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The sensor is closed before the folder holding clarity.txt is deleted.
        cloud.Close()
        folder.Dispose()
    End Sub

    Private Function SkyEvents() As String()
        ' Updated follows every poll, so dropping it leaves only the sky-condition events.
        Return raised.Where(Function(r) r <> "Updated").ToArray()
    End Function

    <Fact>
    Public Sub PollsClarityOnItsTimerUntilReadingFails()
        folder.WriteClarity()
        Assert.True(cloud.Start())
        Assert.True(cloud.Running)
        ' Nothing here calls Poll, so this reading can only come from the sensor's timer.
        Assert.True(TestFolder.WaitFor(Function() raised.Contains("Updated"), 10))
        Assert.Equal({"Clear", "Updated"}, raised)
        Assert.Equal(-35, cloud.CurrentDataFiltered.relSkyT)

        File.Delete("clarity.txt")
        Assert.True(TestFolder.WaitFor(Function() raised.Count > 2, 10))
        ' Once the file is gone, the next timed poll reports the missing file as the third event.
        Assert.StartsWith("SensorError: Could not find file", raised(2))
        ' Polling has stopped: no further event within more than one poll.
        TestFolder.WaitFor(Function() raised.Count > 3, 7)
        Assert.Equal(3, raised.Count)
        cloud.Close()
        Assert.False(cloud.Running)
    End Sub

    <Fact>
    Public Sub StartFailsWhenClarityIsNotRunning()
        ' No clarity.txt has been written in this folder, so Start fails and the sensor does not
        ' run.
        Assert.False(cloud.Start())
        Assert.False(cloud.Running)
    End Sub

    <Fact>
    Public Sub SensorIIRaisesEachSkyChangeOnceWithWetOverClouds()
        folder.WriteClarity()
        cloud.Start()
        ' A second poll of the same reading raises no second Clear.
        cloud.Poll()
        cloud.Poll()
        ' The value -20 lies between the file's cloudy (-25) and very cloudy (-15) thresholds, and
        ' -10 lies above both.
        folder.WriteClarity("relSkyT=-20")
        cloud.Poll()
        folder.WriteClarity("relSkyT=-10", "windSpeed=20")
        cloud.Poll()
        folder.WriteClarity("relSkyT=-10", "rain=2", "windSpeed=40")
        cloud.Poll()
        Assert.Equal({"Clear", "Cloudy", "VeryCloudy", "Wet"}, SkyEvents())
        Assert.Equal(5, raised.Where(Function(r) r = "Updated").Count())
        Dim data As CloudSensor.SDataPoint = cloud.CurrentDataFiltered
        Assert.Equal(CloudSensor.CloudCond.cloudVeryCloudy, data.cloudCond)
        Assert.Equal(CloudSensor.RainCond.rainRain, data.rainCond)
        Assert.Equal(CloudSensor.WindCond.windVeryWindy, data.windCond)
        ' The very windy threshold is taken from the file's veryWindyThresh.
        Assert.Equal(35, cloud.Parameters.vWindyThresh)
    End Sub

    <Fact>
    Public Sub SensorIGivesOneSkyConditionInWhichRainWins()
        My.Settings.SensorType = CloudSensor.SensorType.CloudSensorI
        folder.WriteClarity("relSkyT=-20", "rain=1")
        cloud.Start()
        cloud.Poll()
        folder.WriteClarity("relSkyT=-20")
        cloud.Poll()
        Assert.Equal({"Wet", "Cloudy"}, SkyEvents())
        Assert.Equal(CloudSensor.ClaritySkyCond.skyCloudy, cloud.CurrentDataFiltered.skyCond)
    End Sub

    <Fact>
    Public Sub TimeoutIsRaisedOnceUntilGoodDataComesBack()
        folder.WriteClarity()
        ' Dating the file two minutes back makes its reading count as stale.
        File.SetLastWriteTime("clarity.txt", Now.AddMinutes(-2))
        cloud.Start()
        cloud.Poll()
        cloud.Poll()
        Assert.Equal({"Timeout", "Clear"}, SkyEvents())
        folder.WriteClarity()
        cloud.Poll()
        ' Timeout comes again only after a fresh file has been read in between.
        File.SetLastWriteTime("clarity.txt", Now.AddMinutes(-2))
        cloud.Poll()
        Assert.Equal({"Timeout", "Clear", "Timeout"}, SkyEvents())
    End Sub

    <Fact>
    Public Sub FilterAveragesTheLastFiveReadingsAndKeepsTheNewestConditions()
        folder.WriteClarity()
        cloud.Start()
        For Each relSkyT As Integer In {-40, -30, -20, -10, 0, 10}
            folder.WriteClarity("relSkyT=" & relSkyT, "humidity=" & (relSkyT + 50))
            cloud.Poll()
        Next
        ' Each entry averages up to the last five readings, so the first gives -40 and the second
        ' (-40-30)/2 = -35. The sixth gives (-30-20-10+0+10)/5 = -10, which no longer includes
        ' -40.
        Assert.Equal({-40.0, -35, -30, -25, -20, -10}, cloud.HistoryFiltered.Select(Function(d) d.relSkyT))
        ' Humidity is averaged too: (20+30+40+50+60)/5 = 40, not the newest 60.
        Assert.Equal(40, cloud.CurrentDataFiltered.humidityPercent)
        Assert.Equal(CloudSensor.CloudCond.cloudVeryCloudy, cloud.CurrentDataFiltered.cloudCond)

        cloud.ClearHistory()
        Assert.Empty(cloud.HistoryFiltered)
        cloud.Poll()
        ' With the history emptied, the file's relSkyT of 10 is averaged on its own.
        Assert.Equal(10, cloud.CurrentDataFiltered.relSkyT)
    End Sub

    <Fact>
    Public Sub HistoryDropsReadingsOlderThanTheHistoryLength()
        ' 1/3600 of an hour is one second, so after the 1.2-second sleep the first reading is too
        ' old to keep.
        My.Settings.HistoryLengthHours = 1 / 3600
        folder.WriteClarity()
        cloud.Start()
        cloud.Poll()
        Threading.Thread.Sleep(1200)
        cloud.Poll()
        Assert.Single(cloud.HistoryFiltered)
    End Sub
End Class
