' Stand-in for Clarity (Cloud Sensor I) and Clarity II (Cloud Sensor II), the programs that run
' the cloud sensors, and for the sensors themselves. The readings come from clarity.txt in the
' working folder, one name=value a line (temperatures in degrees C, speeds in km/h); the time
' since the last good data is the age of the file's last write.
' Condition codes: 0 unknown; clouds 1 clear, 2 cloudy, 3 very cloudy; rain 1 dry, 2 wet, 3 rain;
' wind 1 calm, 2 windy, 3 very windy; Cloud Sensor I's sky condition is a cloud code, or 4 wet.
Imports System.Globalization
Imports System.Runtime.InteropServices

Public MustInherit Class ClarityFile
    Private Const cFileName As String = "clarity.txt"

    ' Without the file Clarity is not running.
    Protected Sub New()
        If Not IO.File.Exists(cFileName) Then Throw New IO.FileNotFoundException("Clarity is not running.", cFileName)
    End Sub

    Protected Function Value(ByVal name As String) As Double
        For Each line As String In IO.File.ReadAllLines(cFileName)
            Dim parts() As String = line.Split("="c)
            If parts.Length = 2 AndAlso parts(0).Trim() = name Then Return Double.Parse(parts(1), CultureInfo.InvariantCulture)
        Next
        Throw New InvalidOperationException(name & " is missing from " & cFileName & ".")
    End Function

    ' Above the upper threshold 3, above the lower one 2, else 1.
    Protected Function Level(ByVal reading As Double, ByVal threshold As Double, ByVal upperThreshold As Double) As Integer
        If reading > upperThreshold Then Return 3
        If reading > threshold Then Return 2
        Return 1
    End Function

    Public ReadOnly Property RelSkyT() As Double
        Get
            Return Value("relSkyT")
        End Get
    End Property

    Public ReadOnly Property AmbientT() As Double
        Get
            Return Value("ambientT")
        End Get
    End Property

    Public ReadOnly Property Fahrenheit() As Boolean
        Get
            Return Value("fahrenheit") <> 0
        End Get
    End Property

    Public ReadOnly Property CloudyThreshold() As Double
        Get
            Return Value("cloudyThresh")
        End Get
    End Property

    Public ReadOnly Property VeryCloudyThreshold() As Double
        Get
            Return Value("veryCloudyThresh")
        End Get
    End Property

    Public ReadOnly Property SecondsSinceGoodData() As Double
        Get
            Return Now.Subtract(IO.File.GetLastWriteTime(cFileName)).TotalSeconds
        End Get
    End Property

    Protected ReadOnly Property CloudLevel() As Integer
        Get
            Return Level(RelSkyT, CloudyThreshold, VeryCloudyThreshold)
        End Get
    End Property
End Class

<ProgId("Clarity.CloudSensor")>
Public Class CloudSensorI
    Inherits ClarityFile

    ' Wet or rain wins over the clouds.
    Public ReadOnly Property SkyCondition() As Integer
        Get
            If Value("rain") > 0 Then Return 4
            Return CloudLevel
        End Get
    End Property
End Class

<ProgId("ClarityII.CloudSensorII")>
Public Class CloudSensorII
    Inherits ClarityFile

    Public ReadOnly Property DewPoint() As Double
        Get
            Return Value("dewPoint")
        End Get
    End Property

    Public ReadOnly Property Humidity() As Double
        Get
            Return Value("humidity")
        End Get
    End Property

    Public ReadOnly Property WindSpeed() As Double
        Get
            Return Value("windSpeed")
        End Get
    End Property

    Public ReadOnly Property Daylight() As Double
        Get
            Return Value("daylight")
        End Get
    End Property

    Public ReadOnly Property Mph() As Boolean
        Get
            Return Value("mph") <> 0
        End Get
    End Property

    Public ReadOnly Property WindyThreshold() As Double
        Get
            Return Value("windyThresh")
        End Get
    End Property

    Public ReadOnly Property VeryWindyThreshold() As Double
        Get
            Return Value("veryWindyThresh")
        End Get
    End Property

    Public ReadOnly Property CloudCondition() As Integer
        Get
            Return CloudLevel
        End Get
    End Property

    Public ReadOnly Property RainCondition() As Integer
        Get
            Return CInt(Value("rain")) + 1
        End Get
    End Property

    Public ReadOnly Property WindCondition() As Integer
        Get
            Return Level(WindSpeed, WindyThreshold, VeryWindyThreshold)
        End Get
    End Property
End Class
