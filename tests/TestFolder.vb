' The tests share the working folder and the settings, so they run one at a time; and all on one
' thread, as Windows Forms under Mono wants one thread for its windows.
<Assembly: CollectionBehavior(CollectionBehavior.CollectionPerAssembly, MaxParallelThreads:=1)>

''' <summary>
''' A fresh working folder for one test, with the settings back at their defaults; the program
''' keeps log.txt, chart.ggs, the chart image and the sensor stand-in's clarity.txt there.
''' </summary>
Friend Class TestFolder
    Implements IDisposable

    Private ReadOnly mPath As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(mPath)
        Environment.CurrentDirectory = mPath
        My.Settings.Reset()
    End Sub

    ''' <summary>
    ''' A clear, calm reading in degrees C, with name=value changes.
    ''' </summary>
    Public Sub WriteClarity(ByVal ParamArray changes() As String)
        Dim values As New Dictionary(Of String, String) From {
            {"relSkyT", "-35"}, {"ambientT", "12"}, {"dewPoint", "4"}, {"humidity", "58"}, {"windSpeed", "6"},
            {"daylight", "10"}, {"rain", "0"}, {"fahrenheit", "0"}, {"mph", "0"}, {"cloudyThresh", "-25"},
            {"veryCloudyThresh", "-15"}, {"windyThresh", "15"}, {"veryWindyThresh", "35"}}
        For Each change As String In changes
            values(change.Split("="c)(0)) = change.Split("="c)(1)
        Next
        File.WriteAllLines("clarity.txt", values.Select(Function(v) v.Key & "=" & v.Value))
    End Sub

    ''' <summary>
    ''' Runs the message loop until the condition holds or the seconds have passed.
    ''' </summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(mPath, True)
    End Sub
End Class

''' <summary>
''' Closes each message box that the code under test shows, as its OK button would, and keeps
''' its text; hands a Setup dialog that it opens to OnSetup.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Public OnSetup As Action(Of SetupForm)
    Private WithEvents mTimer As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" Then
                Texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                box.Close()
            ElseIf TypeOf box Is SetupForm AndAlso box.Modal Then
                Texts.Add("Setup")
                OnSetup(CType(box, SetupForm))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
