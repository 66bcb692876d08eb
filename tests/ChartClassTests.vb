Imports Gigasoft.ProEssentials

Public Class ChartClassTests
    Implements IDisposable

    Private ReadOnly folder As New TestFolder
    Private ReadOnly cloud As New CloudSensor
    Private ReadOnly chart As New Pesgo

    ''' <summary>
    ''' Start reads the sensor type from the settings when it runs, so the type is set before Start
    ''' is called.
    ''' </summary>
    Public Sub New()
        My.Settings.SensorType = CloudSensor.SensorType.CloudSensorII
        folder.WriteClarity()
        cloud.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cloud.Close()
        chart.Dispose()
        folder.Dispose()
    End Sub

    ' The Y values of one subset that are not empty, oldest first.
    Private Function Plotted(ByVal subset As Integer) As Single()
        ' Entries that still hold the null value are empty slots. New points are written at the
        ' last index, so what remains is the plotted readings, oldest first.
        Return Enumerable.Range(0, ChartClass.cDataPoints).Select(Function(i) chart.PeData.Y(subset, i)) _
            .Where(Function(y) y <> ChartClass.cNullDataValue).ToArray()
    End Function

    ' Polls a reading and updates the chart, as a chart update does.
    Private Sub Update(ByVal charts As ChartClass, ByVal ParamArray changes() As String)
        folder.WriteClarity(changes)
        ' Poll is called directly instead of waiting for the five-second timer, so the reading is
        ' in the sensor's history before the chart reads it.
        cloud.Poll()
        charts.UpdateChart(cloud)
    End Sub

    <Fact>
    Public Sub UpdateAddsTheReadingAndWritesTheImageAndTheChart()
        My.Settings.ChartTitle = "Roof"
        My.Settings.ChartImageFilename = "sky.gif"
        My.Settings.ChartImageXSize = 320
        My.Settings.ChartImageYSize = 200
        Dim charts As New ChartClass(chart)
        Update(charts, "relSkyT=-20", "humidity=70")

        Assert.Equal("Roof", chart.PeString.MainTitle)
        Assert.Equal("Sky is Cloudy.", chart.PeString.SubTitle)
        ' This is the first poll of a new sensor, so the filtered relSkyT is the average of one
        ' value: -20.
        Assert.Equal(-20, chart.PeData.Y(0, ChartClass.cDataPoints - 1))
        Assert.Equal(Color.Yellow.ToArgb(), chart.PeColor.PointColors(0, ChartClass.cDataPoints - 1).ToArgb())
        Assert.Equal(70, chart.PeData.Y(3, ChartClass.cDataPoints - 1))
        Using image As New Bitmap("sky.gif")
            Assert.Equal(New Size(320, 200), image.Size)
        End Using
        Assert.False(File.Exists("__chart.bmp"))
        Assert.Contains("Roof", File.ReadAllLines("chart.ggs"))

        ' The next start loads the saved chart.
        Dim nextChart As New Pesgo
        Dim nextCharts As New ChartClass(nextChart)
        Assert.Equal(6, nextChart.PeData.Subsets)
    End Sub

    <Fact>
    Public Sub AFailedImageWriteStillSavesTheChart()
        ' The image path lies inside a subfolder, so the image write fails unless that folder
        ' exists. The chart file is still expected.
        My.Settings.ChartImageFilename = Path.Combine("missing", "sky.gif")
        Update(New ChartClass(chart))
        Assert.True(File.Exists("chart.ggs"))
    End Sub

    <Fact>
    Public Sub UnitChangeRedrawsTheWholeHistory()
        ' 0.01 hours is 36 seconds, so no reading taken in this test is trimmed from the history.
        My.Settings.HistoryLengthHours = 0.01
        Dim charts As New ChartClass(chart)
        Update(charts)
        Threading.Thread.Sleep(50)
        Update(charts, "fahrenheit=1", "mph=1")
        Assert.Equal({-63.0F, -63.0F, -63.0F}, Plotted(0))
        Assert.Equal({53.6F, 53.6F, 53.6F}, Plotted(1))
        Assert.Equal(CSng(MainForm.KphToMph(6)), Plotted(4).Last())
        Assert.Equal(CSng(MainForm.KphToMph(15)), chart.PeAnnotation.Line.YAxis(2), 3)
    End Sub

    <Fact>
    Public Sub GraphsTheTickedQuantitiesThatTheSensorGives()
        My.Settings.GraphHumidity = False
        Dim charts As New ChartClass(chart)
        Assert.Equal(5, chart.PeData.Subsets)

        My.Settings.SensorType = CloudSensor.SensorType.CloudSensorI
        cloud.Close()
        cloud.Start()
        charts.ResetChartStyle()
        Assert.Equal(2, chart.PeData.Subsets)
        Update(charts, "rain=1")
        Assert.Equal("It is raining or snowing.", chart.PeString.SubTitle)
        Assert.Equal(12.0F, Plotted(1).Last())

        ' With nothing ticked the update still writes the image.
        My.Settings.GraphCloudiness = False
        My.Settings.GraphAmbientT = False
        charts.ResetChartStyle()
        File.Delete("chart.gif")
        Update(charts)
        Assert.True(File.Exists("chart.gif"))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheChartAndResetRedrawsTheHistory()
        My.Settings.HistoryLengthHours = 0.01
        Dim charts As New ChartClass(chart)
        For Each relSkyT As Integer In {-30, -20, -10}
            Update(charts, "relSkyT=" & relSkyT)
            Threading.Thread.Sleep(50)
        Next
        charts.ClearChartData()
        Assert.Empty(Plotted(0))

        charts.ResetChartStyle()
        charts.HistoryToChart(cloud.HistoryFiltered)
        ' Each filtered value averages up to the last five raw readings: -30, then (-30 + -20) / 2
        ' = -25, then (-30 + -20 + -10) / 3 = -20.
        Assert.Equal({-30.0F, -25.0F, -20.0F}, Plotted(0))
    End Sub
End Class
