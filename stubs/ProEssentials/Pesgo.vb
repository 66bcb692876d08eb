' Stand-in for the ProEssentials Pesgo chart control, a Windows DLL and renderer that cannot be
' had here. It keeps the properties that CSG2 sets and draws a plain chart: the titles and each
' subset's points in their point colours.
Imports System.Globalization
Imports Gigasoft.ProEssentials.Enums

''' <summary>
''' One indexed property, such as SubsetColors(i) or Y(subset, i); unset entries read as Nothing.
''' </summary>
Public Class PeArray(Of T)
    Private ReadOnly mItems As New Dictionary(Of (Integer, Integer), T)

    Default Public Property Item(ByVal index As Integer) As T
        Get
            Return Item(0, index)
        End Get
        Set(ByVal value As T)
            Item(0, index) = value
        End Set
    End Property

    Default Public Property Item(ByVal subset As Integer, ByVal index As Integer) As T
        Get
            Dim value As T
            mItems.TryGetValue((subset, index), value)
            Return value
        End Get
        Set(ByVal value As T)
            mItems((subset, index)) = value
        End Set
    End Property

    Public Sub Clear()
        mItems.Clear()
    End Sub

    ' Appends one value to every subset; the oldest of its points drops off.
    Friend Sub Append(ByVal subsets As Integer, ByVal points As Integer, ByVal valueOf As Func(Of Integer, T))
        For s As Integer = 0 To subsets - 1
            For i As Integer = 0 To points - 2
                Item(s, i) = Item(s, i + 1)
            Next
            Item(s, points - 1) = valueOf(s)
        Next
    End Sub
End Class

Public Class Api
    ''' <summary>
    ''' Appends count points to every subset of the chart named by hObject: id 3659 sets the X
    ''' values, 3276 the Y values and 3132 the point colours (packed R + 256 G + 65536 B). values
    ''' holds each subset's count points in turn.
    ''' </summary>
    Public Shared Function PEvsetW(ByVal hObject As Integer, ByVal id As Integer, ByVal values As Array, ByVal count As Integer) As Integer
        Dim chart As Pesgo = Pesgo.Charts(hObject)
        Dim d As DataGroup = chart.PeData
        For k As Integer = 0 To count - 1
            Dim point As Integer = k
            Dim valueAt As Func(Of Integer, Object) = Function(s) values.GetValue(s * count + point)
            Select Case id
                Case 3659
                    d.Xii.Append(d.Subsets, d.Points, Function(s) CDbl(valueAt(s)))
                Case 3276
                    d.Y.Append(d.Subsets, d.Points, Function(s) CSng(valueAt(s)))
                Case 3132
                    chart.PeColor.PointColors.Append(d.Subsets, d.Points,
                        Function(s) Color.FromArgb(valueAt(s) And 255, (valueAt(s) >> 8) And 255, (valueAt(s) >> 16) And 255))
                Case Else
                    Return 0
            End Select
        Next
        Return 1
    End Function
End Class

Public Class Pesgo
    Inherits System.Windows.Forms.Control

    Friend Shared ReadOnly Charts As New Dictionary(Of Integer, Pesgo)
    Private Shared mLastHObject As Integer

    Public ReadOnly Property PeFunction As New FunctionGroup(Me)
    Public ReadOnly Property PeSpecial As New SpecialGroup
    Public Property PeColor As ColorGroup
    Public Property PeGrid As GridGroup
    Public Property PeLegend As LegendGroup
    Public Property PeFont As FontGroup
    Public Property PeAnnotation As AnnotationGroup
    Public Property PePlot As PlotGroup
    Public Property PeConfigure As ConfigureGroup
    Public Property PeUserInterface As UserInterfaceGroup
    Public Property PeString As StringGroup
    Public Property PeData As DataGroup

    Public Sub New()
        mLastHObject += 1
        PeSpecial.HObject = mLastHObject
        Charts(PeSpecial.HObject) = Me
        SetStartingValues()
        SetStyle(Windows.Forms.ControlStyles.OptimizedDoubleBuffer Or Windows.Forms.ControlStyles.ResizeRedraw, True)
    End Sub

    Friend Sub SetStartingValues()
        PeColor = New ColorGroup
        PeGrid = New GridGroup
        PeLegend = New LegendGroup
        PeFont = New FontGroup
        PeAnnotation = New AnnotationGroup
        PePlot = New PlotGroup
        PeConfigure = New ConfigureGroup
        PeUserInterface = New UserInterfaceGroup
        PeString = New StringGroup
        PeData = New DataGroup
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        PeSpecial.Painting = True
        Try
            Draw(e.Graphics, ClientSize.Width, ClientSize.Height)
        Finally
            PeSpecial.Painting = False
        End Try
    End Sub

    ''' <summary>
    ''' Draws only the titles and each subset's points as small dots. Each subset's points are
    ''' scaled to that subset's own Y range, and the X range comes from ManualMinX and ManualMaxX.
    ''' ProEssentials also draws lines, axes, the grid, legends and annotations, and honours the
    ''' manual Y scale and multiple axes; this stub does none of that.
    ''' </summary>
    Friend Sub Draw(ByVal g As Graphics, ByVal width As Integer, ByVal height As Integer)
        g.Clear(Color.White)
        Dim centred As New StringFormat With {.Alignment = StringAlignment.Center}
        Using titleFont As New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold), subFont As New Font(FontFamily.GenericSansSerif, 9)
            g.DrawString(PeString.MainTitle, titleFont, Brushes.Black, New RectangleF(0, 4, width, 20), centred)
            g.DrawString(PeString.SubTitle, subFont, Brushes.Black, New RectangleF(0, 24, width, 16), centred)
        End Using
        Dim plot As New Rectangle(10, 44, width - 20, height - 54)
        Dim minX As Double = PeGrid.Configure.ManualMinX, maxX As Double = PeGrid.Configure.ManualMaxX
        If plot.Width <= 0 OrElse plot.Height <= 0 OrElse maxX <= minX Then Return
        g.FillRectangle(Brushes.Gray, plot)
        Dim d As DataGroup = PeData
        For subset As Integer = 0 To d.Subsets - 1
            Dim s As Integer = subset
            Dim shown As New List(Of Integer)
            For i As Integer = 0 To d.Points - 1
                If d.Y(s, i) <> d.NullDataValue AndAlso d.Xii(s, i) >= minX AndAlso d.Xii(s, i) <= maxX Then shown.Add(i)
            Next
            If shown.Count = 0 Then Continue For
            Dim minY As Single = shown.Min(Function(i) d.Y(s, i)), maxY As Single = shown.Max(Function(i) d.Y(s, i))
            Dim spanY As Single = If(maxY > minY, maxY - minY, 1)
            For Each i As Integer In shown
                Dim x As Single = plot.Left + CSng((d.Xii(s, i) - minX) / (maxX - minX) * plot.Width)
                Dim y As Single = plot.Bottom - (d.Y(s, i) - minY) / spanY * plot.Height
                Using b As New SolidBrush(PeColor.PointColors(s, i))
                    g.FillEllipse(b, x - 2, y - 2, 4, 4)
                End Using
            Next
        Next
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Charts.Remove(PeSpecial.HObject)
        MyBase.Dispose(disposing)
    End Sub
End Class

Public Class FunctionGroup
    Private ReadOnly mChart As Pesgo
    Public ReadOnly Property Image As ImageGroup

    Friend Sub New(ByVal chart As Pesgo)
        mChart = chart
        Image = New ImageGroup(chart)
    End Sub

    Public Sub Reset()
        mChart.SetStartingValues()
    End Sub

    ''' <summary>
    ''' This only repaints the control. In ProEssentials, this call rebuilds the chart's internal
    ''' image from its properties before redrawing.
    ''' </summary>
    Public Sub ReinitializeResetImage()
        mChart.Invalidate()
    End Sub

    ' The text form: main title, subtitle, "subsets points", then "X Y colour" for each point of
    ' each subset in turn.
    Public Sub SaveObjectToFile(ByVal fileName As String)
        ' Writes only the titles, the two counts and each point's X, Y and colour, as text.
        ' ProEssentials saves the chart's whole state in its own file format. So styles, scales,
        ' legends and annotations saved here are not restored by LoadObjectFromFile.
        Dim d As DataGroup = mChart.PeData
        Using w As New IO.StreamWriter(fileName)
            w.WriteLine(mChart.PeString.MainTitle)
            w.WriteLine(mChart.PeString.SubTitle)
            w.WriteLine(d.Subsets & " " & d.Points)
            For s As Integer = 0 To d.Subsets - 1
                For i As Integer = 0 To d.Points - 1
                    w.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0:R} {1:R} {2}",
                                              d.Xii(s, i), d.Y(s, i), mChart.PeColor.PointColors(s, i).ToArgb()))
                Next
            Next
        End Using
    End Sub

    Public Sub LoadObjectFromFile(ByVal fileName As String)
        Dim lines() As String = IO.File.ReadAllLines(fileName)
        Dim d As DataGroup = mChart.PeData
        mChart.PeString.MainTitle = lines(0)
        mChart.PeString.SubTitle = lines(1)
        Dim counts() As String = lines(2).Split(" "c)
        d.Subsets = CInt(counts(0))
        d.Points = CInt(counts(1))
        Dim n As Integer = 3
        For s As Integer = 0 To d.Subsets - 1
            For i As Integer = 0 To d.Points - 1
                Dim f() As String = lines(n).Split(" "c)
                d.Xii(s, i) = Double.Parse(f(0), CultureInfo.InvariantCulture)
                d.Y(s, i) = Single.Parse(f(1), CultureInfo.InvariantCulture)
                mChart.PeColor.PointColors(s, i) = Color.FromArgb(CInt(f(2)))
                n += 1
            Next
        Next
    End Sub
End Class

Public Class ImageGroup
    Private ReadOnly mChart As Pesgo

    Friend Sub New(ByVal chart As Pesgo)
        mChart = chart
    End Sub

    Public Sub BitmapToFile(ByVal width As Integer, ByVal height As Integer, ByVal fileName As String)
        Using bmp As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmp)
            mChart.Draw(g, width, height)
            bmp.Save(fileName, Imaging.ImageFormat.Bmp)
        End Using
    End Sub
End Class

Public Class SpecialGroup
    Public Property HObject As Integer
    Public Property Painting As Boolean
End Class

Public Class ColorGroup
    Public Property RYAxis As Color
    Public Property BitmapGradientMode As Boolean
    Public Property QuickStyle As Enums.QuickStyle
    Public ReadOnly Property SubsetColors As New PeArray(Of Color)
    Public ReadOnly Property PointColors As New PeArray(Of Color)
End Class

Public Class GridGroup
    Public Property WorkingAxis As Integer
    Public ReadOnly Property [Option] As New GridOption
    Public ReadOnly Property Configure As New GridConfigure
    Public ReadOnly Property MultiAxesSubsets As New PeArray(Of Integer)
End Class

Public Class GridOption
    Public Property ForceRightYAxis As Boolean
    Public Property ShowYAxis As ShowAxis
    Public Property MultiAxisStyle As Enums.MultiAxisStyle
    Public Property MultiAxisSeparatorSize As Integer
    Public Property TimeLabelType As Enums.TimeLabelType
End Class

Public Class GridConfigure
    Public Property ManualScaleControlX As ManualScaleControl
    Public Property ManualScaleControlY As ManualScaleControl
    Public Property ManualMinX As Double
    Public Property ManualMaxX As Double
    Public Property ManualMinY As Double
    Public Property ManualMaxY As Double
End Class

Public Class LegendGroup
    Public Property Show As Boolean
    Public Property SimpleLine As Boolean
    Public Property Style As LegendStyle
    Public Property Location As LegendLocation
    Public ReadOnly Property SubsetsToLegend As New PeArray(Of Integer)
    Public ReadOnly Property SubsetLineTypes As New PeArray(Of LineType)
    Public ReadOnly Property AnnotationAxis As New PeArray(Of Integer)
    Public ReadOnly Property AnnotationType As New PeArray(Of Integer)
    Public ReadOnly Property AnnotationColor As New PeArray(Of Color)
    Public ReadOnly Property AnnotationText As New PeArray(Of String)
End Class

Public Class FontGroup
    Public Property FontSize As Enums.FontSize
    Public Property Fixed As Boolean
    Public ReadOnly Property Label As New FontItem
    Public ReadOnly Property MainTitle As New FontItem
    Public ReadOnly Property SubTitle As New FontItem
End Class

Public Class FontItem
    Public Property Font As String
    Public Property Bold As Boolean
End Class

Public Class AnnotationGroup
    Public Property Show As Boolean
    Public ReadOnly Property Line As New LineAnnotations
    Public ReadOnly Property Graph As New GraphAnnotations
End Class

Public Class LineAnnotations
    Public ReadOnly Property YAxis As New PeArray(Of Double)
    Public ReadOnly Property YAxisAxis As New PeArray(Of Integer)
    Public ReadOnly Property YAxisColor As New PeArray(Of Color)
    Public ReadOnly Property YAxisType As New PeArray(Of LineAnnotationType)
End Class

Public Class GraphAnnotations
    Public ReadOnly Property X As New PeArray(Of Double)
    Public ReadOnly Property Y As New PeArray(Of Double)
    Public ReadOnly Property Type As New PeArray(Of Integer)
    Public ReadOnly Property Text As New PeArray(Of String)
    Public ReadOnly Property Color As New PeArray(Of Color)
End Class

Public Class PlotGroup
    Public Property Method As SGraphPlottingMethod
    Public ReadOnly Property [Option] As New PlotOption
    Public ReadOnly Property Allow As New AllowGroup
    Public ReadOnly Property SubsetLineTypes As New PeArray(Of LineType)
    Public ReadOnly Property SubsetPointTypes As New PeArray(Of PointType)
End Class

Public Class PlotOption
    Public Property LineGapThreshold As Single
    Public Property GradientBars As Integer
    Public Property MinimumPointSize As Enums.MinimumPointSize
    Public Property LineShadows As Boolean
    Public Property NullDataGaps As Boolean
End Class

Public Class AllowGroup
    Public Property Bar As Boolean
    Public Property MultiAxesSizing As Boolean
    Public Property FocalRect As Boolean
    Public Property Popup As Boolean
End Class

Public Class ConfigureGroup
    Public Property TextShadows As Enums.TextShadows
    Public Property PrepareImages As Boolean
    Public Property CacheBmp As Boolean
End Class

Public Class UserInterfaceGroup
    Public ReadOnly Property Allow As New AllowGroup
    Public ReadOnly Property Dialog As New DialogGroup
End Class

Public Class DialogGroup
    Public Property RandomPointsToExport As Boolean
End Class

Public Class StringGroup
    Public Property MainTitle As String = ""
    Public Property SubTitle As String = ""
    Public Property XAxisLabel As String
    Public Property YAxisLabel As String
    Public Property RYAxisLabel As String
End Class

Public Class DataGroup
    Public Property Subsets As Integer
    Public Property Points As Integer
    Public Property DateTimeMode As Boolean
    Public Property UsingXDataii As Boolean
    Public Property NullDataValue As Double
    Public ReadOnly Property Xii As New PeArray(Of Double)
    Public ReadOnly Property Y As New PeArray(Of Single)
End Class
