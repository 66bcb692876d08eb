''' <summary>
''' Watches the cloud sensor through Clarity, the program that runs it, keeps the recent readings
''' and raises events when the sky changes. Events are raised on the UI thread, from a
''' Windows Forms timer.
''' </summary>
Public Class CloudSensor
    'Seconds between polls of Clarity
    Private Const cPollSeconds As Integer = 5
    'Number of raw readings averaged into each filtered reading
    Private Const cFilterLength As Integer = 5
    'Age (sec) of Clarity's last good data after which the sensor has timed out
    Private Const cTimeoutSeconds As Integer = 60

    Public Enum SensorType
        None = 0
        CloudSensorI = 1
        CloudSensorII = 2
    End Enum

    Public Enum ClaritySkyCond
        skyUnknown = 0
        skyClear = 1
        skyCloudy = 2
        skyVeryCloudy = 3
        skyWet = 4
    End Enum

    ' The first four values match ClaritySkyCond, so a cloud condition converts to a sky condition.
    Public Enum CloudCond
        cloudUnknown = 0
        cloudClear = 1
        cloudCloudy = 2
        cloudVeryCloudy = 3
    End Enum

    Public Enum RainCond
        rainUnknown = 0
        rainDry = 1
        rainWet = 2
        rainRain = 3
    End Enum

    Public Enum WindCond
        windUnknown = 0
        windCalm = 1
        windWindy = 2
        windVeryWindy = 3
    End Enum

    ''' <summary>
    ''' Temperatures in degrees C, wind speed in km/h.
    ''' </summary>
    Public Structure SDataPoint
        Public time As DateTime
        Public relSkyT As Double
        Public ambientT As Double
        Public dewPoint As Double
        Public humidityPercent As Double
        Public windSpeed As Double
        Public daylight As Double
        Public skyCond As ClaritySkyCond
        Public cloudCond As CloudCond
        Public rainCond As RainCond
        Public windCond As WindCond
    End Structure

    ''' <summary>
    ''' The units chosen in Clarity, and its thresholds in degrees C and km/h.
    ''' </summary>
    Public Structure SParameters
        Public fahrenheit As Boolean
        Public mph As Boolean
        Public cloudyThreshT As Double
        Public vCloudyThreshT As Double
        Public windyThresh As Double
        Public vWindyThresh As Double
    End Structure

    Public Event Clear()
    Public Event Cloudy()
    Public Event VeryCloudy()
    Public Event Wet()
    Public Event Timeout()
    Public Event SensorError(ByVal message As String)
    Public Event Updated()

    Private WithEvents mTimer As New System.Windows.Forms.Timer
    Private mClarity As Object
    Private mSensorType As SensorType
    Private mTimedOut As Boolean
    Private mSky As ClaritySkyCond
    Private mParameters As SParameters
    Private mHistory As New List(Of SDataPoint)
    Private mHistoryFiltered As New List(Of SDataPoint)

    Public ReadOnly Property Running() As Boolean
        Get
            Return mClarity IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Parameters() As SParameters
        Get
            Return mParameters
        End Get
    End Property

    ''' <summary>
    ''' Filtered readings, oldest first.
    ''' </summary>
    Public ReadOnly Property HistoryFiltered() As List(Of SDataPoint)
        Get
            Return mHistoryFiltered
        End Get
    End Property

    Public ReadOnly Property CurrentDataFiltered() As SDataPoint
        Get
            If mHistoryFiltered.Count = 0 Then Return New SDataPoint
            Return mHistoryFiltered(mHistoryFiltered.Count - 1)
        End Get
    End Property

    ''' <summary>
    ''' Connects to Clarity for the sensor type in the settings and starts polling. Returns False,
    ''' with nothing running, when Clarity cannot be started.
    ''' </summary>
    Public Function Start() As Boolean
        mSensorType = My.Settings.SensorType
        Try
            If mSensorType = SensorType.CloudSensorI Then
                mClarity = CreateObject("Clarity.CloudSensor")
            Else
                mClarity = CreateObject("ClarityII.CloudSensorII")
            End If
        Catch ex As Exception
            mClarity = Nothing
            Return False
        End Try
        mSky = ClaritySkyCond.skyUnknown
        mTimedOut = False
        mTimer.Interval = cPollSeconds * 1000
        mTimer.Start()
        Return True
    End Function

    Public Sub Close()
        mTimer.Stop()
        mClarity = Nothing
    End Sub

    Public Sub ClearHistory()
        mHistory.Clear()
        mHistoryFiltered.Clear()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        Poll()
    End Sub

    Friend Sub Poll()
        Dim data As SDataPoint
        Dim params As SParameters
        Dim secondsSinceGoodData As Double

        Try
            data.relSkyT = mClarity.RelSkyT
            data.ambientT = mClarity.AmbientT
            params.fahrenheit = mClarity.Fahrenheit
            params.cloudyThreshT = mClarity.CloudyThreshold
            params.vCloudyThreshT = mClarity.VeryCloudyThreshold
            If mSensorType = SensorType.CloudSensorI Then
                data.skyCond = mClarity.SkyCondition
            Else
                data.dewPoint = mClarity.DewPoint
                data.humidityPercent = mClarity.Humidity
                data.windSpeed = mClarity.WindSpeed
                data.daylight = mClarity.Daylight
                data.cloudCond = mClarity.CloudCondition
                data.rainCond = mClarity.RainCondition
                data.windCond = mClarity.WindCondition
                params.mph = mClarity.Mph
                params.windyThresh = mClarity.WindyThreshold
                params.vWindyThresh = mClarity.VeryWindyThreshold
            End If
            secondsSinceGoodData = mClarity.SecondsSinceGoodData
        Catch ex As Exception
            mTimer.Stop()
            RaiseEvent SensorError(ex.Message)
            Exit Sub
        End Try

        data.time = Now
        mParameters = params
        mHistory.Add(data)
        mHistoryFiltered.Add(Filtered(data))
        Dim oldest As DateTime = data.time.AddHours(-My.Settings.HistoryLengthHours)
        mHistory.RemoveAll(Function(d) d.time < oldest)
        mHistoryFiltered.RemoveAll(Function(d) d.time < oldest)

        ' Raised once; again only after good data has come back in between.
        If secondsSinceGoodData > cTimeoutSeconds Then
            If Not mTimedOut Then
                mTimedOut = True
                RaiseEvent Timeout()
            End If
        Else
            mTimedOut = False
        End If

        ' Cloud Sensor I gives one sky condition; for Cloud Sensor II wet overrides the cloud state.
        Dim sky As ClaritySkyCond = CType(data.cloudCond, ClaritySkyCond)
        If mSensorType = SensorType.CloudSensorI Then
            sky = data.skyCond
        ElseIf data.rainCond = RainCond.rainWet Or data.rainCond = RainCond.rainRain Then
            sky = ClaritySkyCond.skyWet
        End If
        If sky <> mSky Then
            mSky = sky
            Select Case sky
                Case ClaritySkyCond.skyClear
                    RaiseEvent Clear()
                Case ClaritySkyCond.skyCloudy
                    RaiseEvent Cloudy()
                Case ClaritySkyCond.skyVeryCloudy
                    RaiseEvent VeryCloudy()
                Case ClaritySkyCond.skyWet
                    RaiseEvent Wet()
            End Select
        End If

        RaiseEvent Updated()
    End Sub

    ''' <summary>
    ''' The newest reading with each number averaged over the last cFilterLength raw readings.
    ''' </summary>
    Private Function Filtered(ByVal newest As SDataPoint) As SDataPoint
        Dim recent As List(Of SDataPoint) = mHistory.Skip(Math.Max(0, mHistory.Count - cFilterLength)).ToList()
        newest.relSkyT = recent.Average(Function(d) d.relSkyT)
        newest.ambientT = recent.Average(Function(d) d.ambientT)
        newest.dewPoint = recent.Average(Function(d) d.dewPoint)
        newest.humidityPercent = recent.Average(Function(d) d.humidityPercent)
        newest.windSpeed = recent.Average(Function(d) d.windSpeed)
        newest.daylight = recent.Average(Function(d) d.daylight)
        Return newest
    End Function
End Class
