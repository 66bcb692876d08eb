' Plots cloud sensor readings against time on a ProEssentials scientific graph control, with one
' subset per quantity turned on in My.Settings and one or more right-hand y axes. RebuildChartAxes
' gives each enabled quantity a subset index and an axis index, stored in the mSubset and mAxis
' fields (-1 when off). Every method that writes data relies on those indices, so the layout must
' be rebuilt before data is written and again whenever the graph options change. HistoryToChart
' fills the fixed point buffers from stored history, and AddDataToChart passes the newest reading
' to the control through raw API calls. UpdateChart ties these together with unit changes, image
' export and saving the chart object to disk. Most methods hold a SyncLock on the chart control
' while they change it; Monitor locks are re-entrant, so the nested calls between these methods on
' one thread do not block.
Imports Gigasoft.ProEssentials
Imports Gigasoft.ProEssentials.Enums
Imports System.Drawing.Imaging

Public Class ChartClass
    ''' <summary>
    ''' Fixed number of point slots in every subset. ClearChartData sizes the chart to this, and
    ''' HistoryToChart fills slots from index 1332 downward, one slot for each history entry it
    ''' keeps.
    ''' </summary>
    Public Const cDataPoints As Integer = 1333
    ''' <summary>
    ''' Event annotations use slots 0 to cEventMemory, so there are 51 of them. RecordEvent drops
    ''' the entry in the top slot each time it shifts the list.
    ''' </summary>
    Private Const cEventMemory As Integer = 50
    ''' <summary>
    ''' X values are OLE Automation dates counted in days, so 5 minutes is 5 / 1440, about 0.00347.
    ''' ConfigureAxis applies this to the line plot on every axis it sets up.
    ''' </summary>
    Private Const cLineGapThreshold As Single = 0.0034722222 '5 minutes as a portion of day

    Private Const cChartTitleDefault As String = "Cloud Sensor Graph"
    ''' <summary>
    ''' Relative name, so it resolves against the process's current directory. The constructor
    ''' reloads this file if it exists, and SaveChart rewrites it at the end of every UpdateChart.
    ''' </summary>
    Private Const cChartSaveFilename As String = "chart.ggs"
    Private Const cChartImageFilename As String = "chart.jpg"
    Private Const sectionName As String = "ChartClass"
    ''' <summary>
    ''' Y value written into empty slots. RebuildChartAxes registers it as the control's null value
    ''' with NullDataGaps on, so empty slots give gaps in the line instead of plunging to -9999.
    ''' </summary>
    Public Const cNullDataValue As Single = -9999


    ''' <summary>
    ''' Point colors for the relative sky temperature subset, chosen per reading by RelSkyTColor and
    ''' repeated in four legend entries. The cloudy and very cloudy colors are also used for the
    ''' threshold lines, including the wind ones.
    ''' </summary>
    Private cColorClear As Drawing.Color = Drawing.Color.White
    Private cColorCloudy As Drawing.Color = Drawing.Color.Yellow
    Private cColorVeryCloudy As Drawing.Color = Drawing.Color.Red
    Private cColorWet As Drawing.Color = Drawing.Color.Blue
    Private cColorUnknown As Drawing.Color = Drawing.Color.Black
    ''' <summary>
    ''' Fixed colors for the other quantities, each used for its subset line, its legend entry and
    ''' every one of its point colors.
    ''' </summary>
    Private cColorAmbientTemp As Drawing.Color = Drawing.Color.Yellow
    Private cColorDewpoint As Drawing.Color = Drawing.Color.Cyan
    Private cColorHumidity As Drawing.Color = Drawing.Color.DarkBlue
    Private cColorWindSpeed As Drawing.Color = Drawing.Color.Firebrick
    Private cColorDaylight As Drawing.Color = Drawing.Color.Yellow

    ''' <summary>
    ''' The control being drawn on, which is also the lock object for every SyncLock in this class.
    ''' Dispose sets it to Nothing.
    ''' </summary>
    Private mChart As Pesgo

    Private mChartTitle As String
    ''' <summary>
    ''' Copied from My.Settings once in the constructor. The image filename and pixel size control
    ''' the export in UpdateChart; an empty filename turns the export off.
    ''' </summary>
    Private mChartImageFilename As String
    Private mChartPixelsX As Integer
    Private mChartPixelsY As Integer
    Private mHistoryLengthHours As Double
    ''' <summary>
    ''' Units currently drawn. Stored readings are converted from Celsius and km/h as they are
    ''' copied to the chart, and UpdateChart compares these flags with the sensor parameters to
    ''' detect a unit change.
    ''' </summary>
    Private mFahrenheit As Boolean
    Private mMph As Boolean

    ''' <summary>
    ''' Number of enabled subsets, set by RebuildChartAxes. It is also the length of each array
    ''' AddDataToChart builds.
    ''' </summary>
    Private mNumSubsets As Integer
    ''' <summary>
    ''' Subset index of each quantity, or -1 when that quantity is not plotted. Every data writer
    ''' checks for -1 before writing to the subset.
    ''' </summary>
    Private mSubsetRelSkyT As Integer = -1
    Private mSubsetAmbientT As Integer = -1
    Private mSubsetDewPoint As Integer = -1
    Private mSubsetHumidity As Integer = -1
    Private mSubsetWindSpeed As Integer = -1
    Private mSubsetDaylight As Integer = -1

    ''' <summary>
    ''' Axis index holding each quantity, or -1. When ambient temperature and dew point are both
    ''' shown they share one axis, so those two fields then hold the same number.
    ''' </summary>
    Private mAxisRelSkyT As Integer = -1
    Private mAxisAmbientT As Integer = -1
    Private mAxisDewPoint As Integer = -1
    Private mAxisHumidity As Integer = -1
    Private mAxisWindSpeed As Integer = -1
    Private mAxisDaylight As Integer = -1

    ''' <summary>
    ''' Indices into the chart's y-axis line annotations for the threshold lines. AddDataToChart
    ''' moves these lines to the current thresholds on each reading. Each pair is set together with
    ''' its subset, so when the sky temperature or wind subset is non-negative its lines exist too.
    ''' </summary>
    Private mLineCloudy As Integer = -1
    Private mLineVeryCloudy As Integer = -1
    Private mLineWindy As Integer = -1
    Private mLineVeryWindy As Integer = -1

    '-------------------------------------------------
    ' Constructor - initial configuration of the chart
    '-------------------------------------------------
    Public Sub New(ByVal chart As Pesgo)
        ' required chart properties
        mChart = chart
        ' The whole setup writes to the control, so it runs under the control's lock. The methods
        ' called here take the same lock again on the same thread, which re-enters without
        ' blocking.
        SyncLock mChart
            ' A saved chart object from an earlier run restores the stored layout and style.
            ' Without that file, the style is built from scratch in code.
            Dim filecheck As New IO.FileInfo(cChartSaveFilename)
            If filecheck.Exists Then
                ' Re-Load the Custom Object from disk. If you save the file to the Debug directory of your project
                ' and always load it from there, you do not have define a full path or local directory.
                mChart.PeFunction.LoadObjectFromFile(cChartSaveFilename)
            Else
                ' setting all property values below is an alternative to the "load a predefined custom object from disk" technique above
                ResetChartStyle()
            End If
            ' When the file was loaded, mNumSubsets is still 0 here, so only the point count and
            ' the cleared arrays take effect. RebuildChartAxes then assigns the subsets and clears
            ' the data again.
            ClearChartData()
            ' Runs on both branches, so the subset and axis layout always follows the current
            ' settings rather than whatever was in the loaded file.
            RebuildChartAxes()
            ' settings from program
            mChartTitle = My.Settings.ChartTitle
            mChartImageFilename = My.Settings.ChartImageFilename
            mChartPixelsX = My.Settings.ChartImageXSize
            mChartPixelsY = My.Settings.ChartImageYSize
            mHistoryLengthHours = My.Settings.HistoryLengthHours
            ' Starts in Fahrenheit, and in km/h because mMph defaults to False. The first
            ' UpdateChart whose sensor parameters differ switches the units and redraws the
            ' history in them.
            mFahrenheit = True
            SetChartUnits(mFahrenheit, mMph)
            mChart.PeString.MainTitle = mChartTitle
            mChart.PeString.SubTitle = " "
            UpdateXAxisLimits()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only drops the reference to the control. UpdateChart and AddDataToChart check for Nothing
    ''' and return early, but the other public methods lock on mChart directly, so they rely on it
    ''' still being set.
    ''' </summary>
    Public Sub Dispose()
        mChart = Nothing
    End Sub


    '-------------------------------------------------
    ' Reconfigure Chart when changing things like graph display options
    '-------------------------------------------------

    Private Sub ConfigureAxis(ByVal axis As Integer)
        ' Configure axis[subset]
        ' Subsequent property settings affect the working axis...
        mChart.PeGrid.WorkingAxis = axis

        ' formatting
        mChart.PeGrid.Option.ForceRightYAxis = True
        ' The settings from here down apply to the working axis chosen above. RebuildChartAxes
        ' calls this once for each axis before it assigns that axis its subset count.
        mChart.PeColor.RYAxis = Color.Black
        mChart.PeGrid.Option.ShowYAxis = ShowAxis.AxisLabels
        mChart.PeString.YAxisLabel = ""
        mChart.PePlot.Method = SGraphPlottingMethod.Line
        ' With x values in days, this threshold is 5 minutes, which lets the control break the
        ' line where readings are further apart than that.
        mChart.PePlot.Option.LineGapThreshold = cLineGapThreshold
        ' Turns on manual minimum and maximum scaling for the axis. SetChartUnits later sets the
        ' actual limits, or turns manual scaling off again for the temperature axis.
        mChart.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.MinMax
        mChart.PeFont.Label.Bold = True
        ' X values come from the double-precision Xii array, which ClearChartData and
        ' HistoryToChart fill with OLE Automation dates.
        mChart.PeData.UsingXDataii = True

        ' Remember to set the work axis to what you normally expect (like 0).
        mChart.PeGrid.WorkingAxis = 0
    End Sub

    Public Sub ResetChartStyle()
        ' Returns the control to its defaults first, so every style property below is set from a
        ' known state rather than on top of a loaded chart object.
        mChart.PeFunction.Reset()

        mChart.PeColor.BitmapGradientMode = False
        mChart.PeColor.QuickStyle = QuickStyle.MediumShadow

        ' axis default formats
        mChart.PeGrid.Option.MultiAxisStyle = MultiAxisStyle.GroupAllAxes
        ' All axes are stacked in one group, and the user may resize the parts of the stack.
        mChart.PeGrid.Option.MultiAxisSeparatorSize = 100
        mChart.PeUserInterface.Allow.MultiAxesSizing = True

        mChart.PeLegend.Show = True
        mChart.PeLegend.SimpleLine = True
        mChart.PeLegend.Style = LegendStyle.OneLineInsideAxis
        mChart.PeLegend.Location = LegendLocation.Right
        mChart.PeLegend.SubsetsToLegend(0) = -1

        mChart.PeFont.MainTitle.Font = "Arial"
        mChart.PeFont.FontSize = FontSize.Small
        mChart.PeFont.Fixed = True

        mChart.PeAnnotation.Show = True

        mChart.PeFont.Label.Bold = True

        mChart.PePlot.Option.GradientBars = 8
        mChart.PePlot.Option.MinimumPointSize = MinimumPointSize.MediumSmall

        mChart.PeConfigure.TextShadows = TextShadows.NoShadows

        mChart.PeFont.MainTitle.Bold = True
        mChart.PeFont.SubTitle.Bold = True
        mChart.PeFont.Label.Bold = True

        mChart.PePlot.Option.LineShadows = False

        mChart.PeUserInterface.Dialog.RandomPointsToExport = True

        mChart.PeUserInterface.Allow.FocalRect = False
        mChart.PePlot.Allow.Bar = False
        mChart.PeUserInterface.Allow.Popup = True

        mChart.PeConfigure.PrepareImages = True
        mChart.PeConfigure.CacheBmp = True

        ' A reset clears the subset and axis settings as well, so the layout is rebuilt from
        ' My.Settings. The rebuild also clears all data and resets the x range.
        RebuildChartAxes()
    End Sub

    ''' <summary>
    ''' Assigns subsets and axes in a fixed order: relative sky temperature, ambient temperature,
    ''' dew point, humidity, wind speed, daylight. Quantities turned off in My.Settings are skipped,
    ''' and the last four are set up only for SensorType 2. With everything on, the result is axis 0
    ''' for sky temperature (subset 0), axis 1 for ambient temperature and dew point (subsets 1 and
    ''' 2), and axes 2 to 4 for humidity, wind and daylight (subsets 3 to 5). That gives 6 subsets,
    ''' 4 threshold lines and 9 legend annotations.
    ''' </summary>
    Public Sub RebuildChartAxes()
        ' rebuild chart config
        SyncLock mChart
            ' sort out which quantity is on which axis
            '(arbitrary order: cloudiness on first axis, ambient temperature on second axis, etc)
            Dim axis As Integer = 0
            ' subset counts every plotted series. axis only advances when an axis is finished,
            ' which is what lets ambient temperature and dew point share one axis.
            Dim subset As Integer = 0
            ' Number of subsets on the axis being built, written to MultiAxesSubsets. It is reset
            ' to 0 before each quantity except dew point, which continues ambient temperature's
            ' count.
            Dim axisSubset As Integer = 0

            ' some things get configured differently depending on the sensor type
            Dim annotationAxis As Integer = 0
            ' Next free slot in the y-axis line annotations. Threshold lines are numbered in the
            ' order they are created: the cloudiness pair first, then the wind pair.
            Dim lineCount As Integer = 0
            '---
            ' Cloud Temperature (ie Relative SkyT) 
            axisSubset = 0
            If My.Settings.GraphCloudiness Then
                ' configure sub-axis or just this one axis
                ConfigureAxis(axis)

                '---axis specific items
                axisSubset = axisSubset + 1
                mChart.PeGrid.MultiAxesSubsets(axis) = axisSubset

                '---subset specific items
                mChart.PePlot.SubsetLineTypes(subset) = LineType.MediumSolid
                mChart.PePlot.SubsetPointTypes(subset) = PointType.FilledCircle4
                mChart.PeLegend.SubsetLineTypes(subset) = LineType.MediumSolid
                mChart.PeColor.SubsetColors(subset) = cColorWet

                ' add to legend - in put this axis first because it foregrounds things
                ' in the legend
                mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                mChart.PeLegend.AnnotationType(annotationAxis) = 43
                mChart.PeLegend.AnnotationColor(annotationAxis) = cColorClear
                mChart.PeLegend.AnnotationText(annotationAxis) = "Clear"
                annotationAxis = annotationAxis + 1
                mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                mChart.PeLegend.AnnotationType(annotationAxis) = 43
                mChart.PeLegend.AnnotationColor(annotationAxis) = cColorCloudy
                mChart.PeLegend.AnnotationText(annotationAxis) = "Cloudy"
                annotationAxis = annotationAxis + 1
                mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                mChart.PeLegend.AnnotationType(annotationAxis) = 43
                mChart.PeLegend.AnnotationColor(annotationAxis) = cColorVeryCloudy
                mChart.PeLegend.AnnotationText(annotationAxis) = "Very Cloudy"
                annotationAxis = annotationAxis + 1
                mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                mChart.PeLegend.AnnotationType(annotationAxis) = 43
                mChart.PeLegend.AnnotationColor(annotationAxis) = cColorWet
                mChart.PeLegend.AnnotationText(annotationAxis) = "Wet"
                annotationAxis = annotationAxis + 1


                ' annotation lines: for horizontal lines at cloudiness thresholds
                mChart.PeAnnotation.Line.YAxisColor(lineCount) = cColorCloudy
                mChart.PeAnnotation.Line.YAxisType(lineCount) = LineAnnotationType.Dot
                mChart.PeAnnotation.Line.YAxisAxis(lineCount) = axis
                mLineCloudy = lineCount
                lineCount = lineCount + 1
                mChart.PeAnnotation.Line.YAxisColor(lineCount) = cColorVeryCloudy
                mChart.PeAnnotation.Line.YAxisType(lineCount) = LineAnnotationType.Dot
                mChart.PeAnnotation.Line.YAxisAxis(lineCount) = axis
                mLineVeryCloudy = lineCount
                lineCount = lineCount + 1

                ' applies to this subset or axis
                mAxisRelSkyT = axis
                mSubsetRelSkyT = subset
                axis = axis + 1
                subset = subset + 1
            Else
                mLineCloudy = -1
                mLineVeryCloudy = -1
                mAxisRelSkyT = -1
                mSubsetRelSkyT = -1
            End If


            '---
            ' Ambient Temperature 
            axisSubset = 0
            ' The axis index is not advanced in this branch, so dew point can join the same axis
            ' as a second subset. The advance happens in the dew point branch, either way.
            If My.Settings.GraphAmbientT Then
                ' configure sub-axis or just this one axis
                ConfigureAxis(axis)

                '---axis specific items
                axisSubset = axisSubset + 1
                mChart.PeGrid.MultiAxesSubsets(axis) = axisSubset

                '---subset specific items
                mChart.PeLegend.SubsetLineTypes(subset) = LineType.MediumSolid
                mChart.PePlot.SubsetPointTypes(subset) = PointType.FilledCircle4
                mChart.PeColor.SubsetColors(subset) = cColorAmbientTemp

                ' add to legend
                mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                mChart.PeLegend.AnnotationType(annotationAxis) = 43
                mChart.PeLegend.AnnotationColor(annotationAxis) = cColorAmbientTemp
                mChart.PeLegend.AnnotationText(annotationAxis) = "Ambient Temp"
                annotationAxis = annotationAxis + 1

                ' applies to this subset or axis
                mAxisAmbientT = axis
                mSubsetAmbientT = subset
                subset = subset + 1
            Else
                mAxisAmbientT = -1
                mSubsetAmbientT = -1
            End If


            ' Dew point, humidity, wind speed and daylight are set up only for SensorType 2. For
            ' any other type, their subsets, axes and wind lines are all set to -1 below.
            If My.Settings.SensorType = 2 Then
                '---
                ' Dew Point
                If My.Settings.GraphDewpoint Then
                    ' configure sub-axis or just this one axis
                    ConfigureAxis(axis)

                    '---axis specific items
                    axisSubset = axisSubset + 1
                    ' If ambient temperature is shown, this is its axis and axisSubset becomes 2.
                    ' If not, dew point has the axis to itself with a count of 1.
                    mChart.PeGrid.MultiAxesSubsets(axis) = axisSubset

                    '---subset specific items
                    mChart.PeLegend.SubsetLineTypes(subset) = LineType.MediumSolid
                    mChart.PePlot.SubsetPointTypes(subset) = PointType.FilledCircle4
                    mChart.PeColor.SubsetColors(subset) = cColorDewpoint

                    ' add to legend
                    mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                    mChart.PeLegend.AnnotationType(annotationAxis) = 43
                    mChart.PeLegend.AnnotationColor(annotationAxis) = cColorDewpoint
                    mChart.PeLegend.AnnotationText(annotationAxis) = "Dew Point"
                    annotationAxis = annotationAxis + 1

                    ' applies to this subset or axis
                    mAxisDewPoint = axis
                    mSubsetDewPoint = subset
                    axis = axis + 1
                    subset = subset + 1
                Else
                    mAxisDewPoint = -1
                    mSubsetDewPoint = -1
                    ' With dew point off, ambient temperature's axis is closed here instead, so
                    ' humidity does not land on it.
                    If My.Settings.GraphAmbientT Then
                        axis = axis + 1
                    End If
                End If


                '---
                ' Relative Humidity
                axisSubset = 0
                If My.Settings.GraphHumidity Then
                    ' configure sub-axis or just this one axis
                    ConfigureAxis(axis)

                    '---axis specific items
                    axisSubset = axisSubset + 1
                    mChart.PeGrid.MultiAxesSubsets(axis) = axisSubset

                    '---subset specific items
                    mChart.PeLegend.SubsetLineTypes(subset) = LineType.MediumSolid
                    mChart.PePlot.SubsetPointTypes(subset) = PointType.FilledCircle4
                    mChart.PeColor.SubsetColors(subset) = cColorHumidity

                    ' add to legend
                    mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                    mChart.PeLegend.AnnotationType(annotationAxis) = 43
                    mChart.PeLegend.AnnotationColor(annotationAxis) = cColorHumidity
                    mChart.PeLegend.AnnotationText(annotationAxis) = "Relative Humidity"
                    annotationAxis = annotationAxis + 1

                    ' applies to this subset or axis
                    mAxisHumidity = axis
                    mSubsetHumidity = subset
                    axis = axis + 1
                    subset = subset + 1
                Else
                    mAxisHumidity = -1
                    mSubsetHumidity = -1
                End If


                '---
                ' Wind Speed
                axisSubset = 0
                If My.Settings.GraphWindSpeed Then
                    ' configure sub-axis or just this one axis
                    ConfigureAxis(axis)

                    '---axis specific items
                    axisSubset = axisSubset + 1
                    mChart.PeGrid.MultiAxesSubsets(axis) = axisSubset

                    '---subset specific items
                    mChart.PeLegend.SubsetLineTypes(subset) = LineType.MediumSolid
                    mChart.PePlot.SubsetPointTypes(subset) = PointType.FilledCircle4
                    mChart.PeColor.SubsetColors(subset) = cColorWindSpeed

                    ' add to legend
                    mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                    mChart.PeLegend.AnnotationType(annotationAxis) = 43
                    mChart.PeLegend.AnnotationColor(annotationAxis) = cColorWindSpeed
                    mChart.PeLegend.AnnotationText(annotationAxis) = "Wind Speed"
                    annotationAxis = annotationAxis + 1

                    ' annotation lines: for horizontal lines at windiness thresholds
                    mChart.PeAnnotation.Line.YAxisColor(lineCount) = cColorCloudy
                    mChart.PeAnnotation.Line.YAxisType(lineCount) = LineAnnotationType.Dot
                    mChart.PeAnnotation.Line.YAxisAxis(lineCount) = axis
                    mLineWindy = lineCount
                    lineCount = lineCount + 1
                    mChart.PeAnnotation.Line.YAxisColor(lineCount) = cColorVeryCloudy
                    mChart.PeAnnotation.Line.YAxisType(lineCount) = LineAnnotationType.Dot
                    mChart.PeAnnotation.Line.YAxisAxis(lineCount) = axis
                    mLineVeryWindy = lineCount
                    lineCount = lineCount + 1

                    ' applies to this subset or axis
                    mAxisWindSpeed = axis
                    mSubsetWindSpeed = subset
                    axis = axis + 1
                    subset = subset + 1
                Else
                    mLineWindy = -1
                    mLineVeryWindy = -1
                    mAxisWindSpeed = -1
                    mSubsetWindSpeed = -1
                End If


                '---
                ' Daylight Condition
                axisSubset = 0
                If My.Settings.GraphDaylight Then
                    ' configure sub-axis or just this one axis
                    ConfigureAxis(axis)

                    '---axis specific items
                    axisSubset = axisSubset + 1
                    mChart.PeGrid.MultiAxesSubsets(axis) = axisSubset

                    '---subset specific items
                    mChart.PeLegend.SubsetLineTypes(subset) = LineType.MediumSolid
                    mChart.PePlot.SubsetPointTypes(subset) = PointType.FilledCircle4
                    mChart.PeColor.SubsetColors(subset) = cColorDaylight

                    ' add to legend
                    mChart.PeLegend.AnnotationAxis(annotationAxis) = axis
                    mChart.PeLegend.AnnotationType(annotationAxis) = 43
                    mChart.PeLegend.AnnotationColor(annotationAxis) = cColorDaylight
                    mChart.PeLegend.AnnotationText(annotationAxis) = "Daylight"
                    annotationAxis = annotationAxis + 1

                    ' applies to this subset or axis
                    mAxisDaylight = axis
                    mSubsetDaylight = subset
                    axis = axis + 1
                    subset = subset + 1
                Else
                    mAxisDaylight = -1
                    mSubsetDaylight = -1
                End If
            Else
                mSubsetDewPoint = -1
                mSubsetHumidity = -1
                mSubsetWindSpeed = -1
                mSubsetDaylight = -1
                mAxisDewPoint = -1
                mAxisHumidity = -1
                mAxisWindSpeed = -1
                mAxisDaylight = -1

                mLineWindy = -1
                mLineVeryWindy = -1
            End If

            ' set up how many points to plot
            mNumSubsets = subset
            mChart.PeData.Subsets = mNumSubsets
            SetChartUnits(mFahrenheit, mMph)

            ' set up the graph
            mChart.PeData.DateTimeMode = True
            mChart.PeGrid.Option.TimeLabelType = TimeLabelType.Automatic
            ' settings from program
            mChart.PeString.MainTitle = My.Settings.ChartTitle
            mChart.PeString.SubTitle = " "
            mChart.PeString.XAxisLabel = "Time"
            mChart.PePlot.Option.NullDataGaps = True
            mChart.PeData.NullDataValue = cNullDataValue

            ' refresh display
            RefreshChart()

        End SyncLock

        ' re-setup data series
        ClearChartData()
        ' The old points were written under the previous subset numbering, so they are wiped just
        ' above and nothing is reloaded here. History reappears only after a later HistoryToChart
        ' call.
        UpdateXAxisLimits()
    End Sub


    '-------------------------------------------------
    ' Get data displayed (routines to display particular things
    ' for example image, data history)
    '-------------------------------------------------

    Public Sub ClearChartData()
        ' clear all chart data
        SyncLock mChart
            ' Every subset gets cDataPoints slots with x 0, the null y value and a white point
            ' color, so unfilled slots stay gaps until data overwrites them. The loop makes
            ' mNumSubsets × 1333 writes to each of the three arrays, for example 7998 per array
            ' for 6 subsets.
            mChart.PeData.Points = cDataPoints
            mChart.PeData.Xii.Clear()
            mChart.PeData.Y.Clear()
            mChart.PeColor.PointColors.Clear()
            For subset As Integer = 0 To mNumSubsets - 1
                For index As Integer = 0 To cDataPoints - 1
                    mChart.PeData.Xii(subset, index) = 0
                    mChart.PeData.Y(subset, index) = cNullDataValue
                    mChart.PeColor.PointColors(subset, index) = Drawing.Color.White
                Next
            Next
            RefreshChart()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Copies history into the chart from newest to oldest, filling slots from the last one
    ''' downward. An entry closer in time than displaySpan to the last copied entry is skipped,
    ''' which thins dense history to at most one point per span. The loop stops when the history
    ''' runs out or every slot is full. It does not clear the chart first, so callers clear it with
    ''' ClearChartData beforehand, as UpdateChart does.
    ''' </summary>
    Public Sub HistoryToChart(ByVal hist As List(Of CloudSensor.SDataPoint))
        ' copies history data into the chart
        SyncLock mChart
            ' An empty list leaves the points untouched; only the x-range update and refresh below
            ' still run.
            If hist.Count > 0 Then
                ' working from the most recent entries
                Dim fillPt As Integer = cDataPoints - 1
                Dim expectPt As Integer = hist.Count - 1
                Dim histStartSpan As DateTime = Now.Subtract(TimeSpan.FromHours(My.Settings.HistoryLengthHours))
                ' Minimum spacing between plotted points: the history length spread evenly over
                ' all slots. For 24 hours this is 24 / 1333 hours, about 65 seconds.
                Dim displaySpan As TimeSpan = TimeSpan.FromHours(My.Settings.HistoryLengthHours / cDataPoints)
                ' Starting at MaxValue makes the first comparison true, so the newest entry always
                ' gets the last slot.
                Dim timePrev As DateTime = DateTime.MaxValue
                Dim tOADate As Double

                Do While expectPt >= 0 And fillPt >= 0
                    ' find points that need filling in
                    If hist(expectPt).time < timePrev.Subtract(displaySpan) Then
                        ' put in the same x coordinate for every subset/plot
                        tOADate = hist(expectPt).time.ToOADate
                        ' Every subset gets the same x value in a slot, so each slot lines up
                        ' across all plotted quantities.
                        For subset As Integer = 0 To mNumSubsets - 1
                            mChart.PeData.Xii(subset, fillPt) = tOADate
                        Next

                        ' put in some data
                        If mSubsetRelSkyT >= 0 Then
                            ' Readings are stored in Celsius and km/h and are converted here as
                            ' they are copied. That is why a unit change needs the chart cleared
                            ' and the history copied again.
                            If mFahrenheit Then
                                mChart.PeData.Y(mSubsetRelSkyT, fillPt) = MainForm.RelTempCtoF(hist(expectPt).relSkyT)
                            Else
                                mChart.PeData.Y(mSubsetRelSkyT, fillPt) = hist(expectPt).relSkyT
                            End If
                            ' The point color encodes this entry's sky condition. The subtitle
                            ' text that RelSkyTColor also produces is discarded by this overload.
                            mChart.PeColor.PointColors(mSubsetRelSkyT, fillPt) = RelSkyTColor(hist(expectPt))
                        End If

                        If mSubsetAmbientT >= 0 Then
                            If mFahrenheit Then
                                mChart.PeData.Y(mSubsetAmbientT, fillPt) = MainForm.TempCtoF(hist(expectPt).ambientT)
                            Else
                                mChart.PeData.Y(mSubsetAmbientT, fillPt) = hist(expectPt).ambientT
                            End If
                            mChart.PeColor.PointColors(mSubsetAmbientT, fillPt) = cColorAmbientTemp
                        End If

                        If mSubsetDewPoint >= 0 Then
                            If mFahrenheit Then
                                mChart.PeData.Y(mSubsetDewPoint, fillPt) = MainForm.TempCtoF(hist(expectPt).dewPoint)
                            Else
                                mChart.PeData.Y(mSubsetDewPoint, fillPt) = hist(expectPt).dewPoint
                            End If
                            mChart.PeColor.PointColors(mSubsetDewPoint, fillPt) = cColorDewpoint
                        End If

                        If mSubsetHumidity >= 0 Then
                            mChart.PeData.Y(mSubsetHumidity, fillPt) = hist(expectPt).humidityPercent
                            mChart.PeColor.PointColors(mSubsetHumidity, fillPt) = cColorHumidity
                        End If

                        If mSubsetWindSpeed >= 0 Then
                            If mMph Then
                                mChart.PeData.Y(mSubsetWindSpeed, fillPt) = MainForm.KphToMph(hist(expectPt).windSpeed)
                            Else
                                mChart.PeData.Y(mSubsetWindSpeed, fillPt) = hist(expectPt).windSpeed
                            End If
                            mChart.PeColor.PointColors(mSubsetWindSpeed, fillPt) = cColorWindSpeed
                        End If

                        If mSubsetDaylight >= 0 Then
                            mChart.PeData.Y(mSubsetDaylight, fillPt) = hist(expectPt).daylight
                            mChart.PeColor.PointColors(mSubsetDaylight, fillPt) = cColorDaylight
                        End If

                        ' Only a copied entry moves the reference time and the fill slot; a
                        ' skipped entry only moves expectPt.
                        timePrev = hist(expectPt).time
                        fillPt = fillPt - 1
                    End If
                    expectPt = expectPt - 1
                Loop
            End If
        End SyncLock

        UpdateXAxisLimits()
        RefreshChart()
    End Sub

    ''' <summary>
    ''' Sets the x range to the history length ending now, plus a 1% margin at each end. For 24
    ''' hours this runs from 24.24 hours ago to 0.24 hours (14.4 minutes) ahead. The range only
    ''' moves when this is called, which UpdateChart does on each reading.
    ''' </summary>
    Private Sub UpdateXAxisLimits()
        ' center the graph on the current time
        SyncLock mChart
            ' make the very edges of the data invisible
            mChart.PeGrid.Configure.ManualScaleControlX = ManualScaleControl.MinMax
            mChart.PeGrid.Configure.ManualMaxX = Now.AddHours(My.Settings.HistoryLengthHours * 0.01).ToOADate
            mChart.PeGrid.Configure.ManualMinX = Now.AddHours(-My.Settings.HistoryLengthHours * 1.01).ToOADate
            RefreshChart()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sets the label and y scale for the current units on each axis that exists. It does not
    ''' convert any data; HistoryToChart and AddDataToChart do that. Each block switches WorkingAxis
    ''' and then restores it to 0, the axis the rest of the code expects to be working.
    ''' </summary>
    Private Sub SetChartUnits(ByVal fahrenheit As Boolean, ByVal mph As Boolean)
        '--Cloudiness
        If mAxisRelSkyT >= 0 Then
            mChart.PeGrid.WorkingAxis = mAxisRelSkyT
            mChart.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.MinMax
            ' The relative sky temperature axis has a fixed range in both units instead of scaling
            ' to the data.
            If fahrenheit Then
                mChart.PeString.RYAxisLabel = "(°F)"
                mChart.PeGrid.Configure.ManualMinY = -110
                mChart.PeGrid.Configure.ManualMaxY = 10
            Else
                mChart.PeString.RYAxisLabel = "(°C)"
                mChart.PeGrid.Configure.ManualMinY = -60
                mChart.PeGrid.Configure.ManualMaxY = 5
            End If
            mChart.PeGrid.WorkingAxis = 0
        End If

        '--Ambient temp, Dewpoint
        If mAxisAmbientT >= 0 Or mAxisDewPoint >= 0 Then
            ' When both temperature quantities are shown they share this axis, so the label is
            ' written once on whichever is present; ambient temperature's axis is used when it
            ' exists.
            If mAxisAmbientT >= 0 Then
                mChart.PeGrid.WorkingAxis = mAxisAmbientT
            Else
                mChart.PeGrid.WorkingAxis = mAxisDewPoint
            End If

            ' The control picks this axis's scale from the data, unlike the fixed ranges on the
            ' other axes.
            mChart.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.None
            If fahrenheit Then
                mChart.PeString.RYAxisLabel = "(°F)"
            Else
                mChart.PeString.RYAxisLabel = "(°C)"
            End If
            mChart.PeGrid.WorkingAxis = 0
        End If

        '--Humidity 
        If mAxisHumidity >= 0 Then
            mChart.PeGrid.WorkingAxis = mAxisHumidity
            mChart.PeString.RYAxisLabel = "(%)"
            mChart.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.MinMax
            mChart.PeGrid.Configure.ManualMinY = 0
            mChart.PeGrid.Configure.ManualMaxY = 100
            mChart.PeGrid.WorkingAxis = 0
        End If

        '--Wind Speed
        If mAxisWindSpeed >= 0 Then
            mChart.PeGrid.WorkingAxis = mAxisWindSpeed
            ' Only the minimum is pinned at 0, so the wind axis can still grow with the data.
            mChart.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.Min
            mChart.PeGrid.Configure.ManualMinY = 0
            If mph Then
                mChart.PeString.RYAxisLabel = "(mph)"
            Else
                mChart.PeString.RYAxisLabel = "(km/hr)"
            End If
            mChart.PeGrid.WorkingAxis = 0
        End If

        '--Daylight
        If mAxisDaylight >= 0 Then
            mChart.PeGrid.WorkingAxis = mAxisDaylight
            mChart.PeString.RYAxisLabel = ""
            mChart.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.Min
            mChart.PeGrid.Configure.ManualMinY = 0
            mChart.PeGrid.Configure.ManualMaxY = 100
            mChart.PeGrid.WorkingAxis = 0
        End If
    End Sub

    ''' <summary>
    ''' Runs once per new reading. It picks up unit changes from the sensor parameters, adds the
    ''' reading, slides the x range to now, exports an image if a filename is set, and saves the
    ''' chart object. On a unit change the order matters: the axis labels change first, then the
    ''' chart is emptied and the history copied again in the new units before the new reading goes
    ''' in, so old and new points share units.
    ''' </summary>
    Public Sub UpdateChart(ByVal cloud As CloudSensor)
        ' Re-draws the chart for the latest data when it changes. and redraws the image

        If mChart Is Nothing Then
            ' After Dispose, nothing is drawn or saved.
            Exit Sub
        End If

        ' update the axis parameters if they have changed
        Dim changedParams As Boolean = False
        If cloud.Parameters.fahrenheit <> mFahrenheit Then
            mFahrenheit = cloud.Parameters.fahrenheit
            changedParams = True
        End If

        If cloud.Parameters.mph <> mMph Then
            mMph = cloud.Parameters.mph
            changedParams = True
        End If

        ' Points already on the chart were converted when they were copied, so a unit change needs
        ' a full reload from history, not just new labels.
        If changedParams Then
            SetChartUnits(mFahrenheit, mMph)

            'clear and then write the existing data to the chart
            ClearChartData()
            HistoryToChart(cloud.HistoryFiltered)
        End If

        ' add the latest data to the history
        AddDataToChart(cloud.CurrentDataFiltered, cloud.Parameters)

        SyncLock mChart
            UpdateXAxisLimits()

            ' re-draws the image
            If mChartImageFilename <> "" Then
                Try
                    ' The temporary file has a relative name, so it is written and deleted in the
                    ' current directory.
                    mChart.PeFunction.Image.BitmapToFile(mChartPixelsX, mChartPixelsY, "__chart.bmp")
                    ' The bitmap keeps the temporary file open until it is disposed, so it has to
                    ' be disposed before the delete, also when the save fails.
                    Using bmp As New Drawing.Bitmap("__chart.bmp")
                        bmp.Save(mChartImageFilename, ImageFormat.Gif)
                    End Using
                    If IO.File.Exists("__chart.bmp") Then
                        IO.File.Delete("__chart.bmp")
                    End If
                Catch ex As Exception
                    'do nothing
                End Try
            End If
            ' save the chart to disk
            SaveChart()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds one element per subset, all stamped with the current time, and passes them to the
    ''' control in three raw API calls: times, then values, then colors. The arrays are indexed by
    ''' subset number, so their order follows the assignment made by RebuildChartAxes. It also moves
    ''' the threshold lines to the current parameters and builds the subtitle from the sky and wind
    ''' conditions.
    ''' </summary>
    Private Sub AddDataToChart(ByVal data As CloudSensor.SDataPoint, ByVal params As CloudSensor.SParameters)
        ' Just adds a single data point to the data set defined by Chatime, using primary and secondary
        '------
        ' gah, stupid limitation of proEssentails- data must be in arrays, and strings don't work properly
        ' so construct arrays to work on
        ' possible solutions: make seperate series for each axis, all at 'now';
        ' (would require storage arrays for data for different axes)
        '------

        Dim timeNow() As Double
        'changed to floats
        Dim dataArray() As Single
        Dim colorArray() As Drawing.Color
        Dim colorIntArray() As Integer
        Dim subTitle As String = ""

        If mChart Is Nothing Then
            Exit Sub
        End If

        SyncLock mChart
            ' Each array is sized to the current subset count, matching the number of subsets the
            ' chart was set to in RebuildChartAxes.
            ReDim timeNow(0 To mNumSubsets - 1)
            ReDim dataArray(0 To mNumSubsets - 1)
            ReDim colorArray(0 To mNumSubsets - 1)
            ReDim colorIntArray(0 To mNumSubsets - 1)
            subTitle = ""


            '--Cloudiness
            If mSubsetRelSkyT >= 0 Then
                If mFahrenheit Then
                    dataArray(mSubsetRelSkyT) = MainForm.RelTempCtoF(data.relSkyT)
                    ' The threshold lines follow the parameters on every reading and are converted
                    ' the same way as the data, so they stay on the data's scale.
                    mChart.PeAnnotation.Line.YAxis(mLineCloudy) = MainForm.RelTempCtoF(params.cloudyThreshT)
                    mChart.PeAnnotation.Line.YAxis(mLineVeryCloudy) = MainForm.RelTempCtoF(params.vCloudyThreshT)
                Else
                    dataArray(mSubsetRelSkyT) = data.relSkyT
                    mChart.PeAnnotation.Line.YAxis(mLineCloudy) = params.cloudyThreshT
                    mChart.PeAnnotation.Line.YAxis(mLineVeryCloudy) = params.vCloudyThreshT
                End If
                ' This overload overwrites subTitle with the sky text, and the wind text below is
                ' appended after it.
                colorArray(mSubsetRelSkyT) = RelSkyTColor(data, subTitle)
            End If

            '--Ambient temp, Dewpoint
            If mSubsetAmbientT >= 0 Then
                If mFahrenheit Then
                    dataArray(mSubsetAmbientT) = MainForm.TempCtoF(data.ambientT)
                Else
                    dataArray(mSubsetAmbientT) = data.ambientT
                End If
                colorArray(mSubsetAmbientT) = cColorAmbientTemp
            End If

            If mSubsetDewPoint >= 0 Then
                If mFahrenheit Then
                    dataArray(mSubsetDewPoint) = MainForm.TempCtoF(data.dewPoint)
                Else
                    dataArray(mSubsetDewPoint) = data.dewPoint
                End If
                colorArray(mSubsetDewPoint) = cColorDewpoint
            End If

            '--Humidity 
            If mSubsetHumidity >= 0 Then
                dataArray(mSubsetHumidity) = data.humidityPercent
                colorArray(mSubsetHumidity) = cColorHumidity
            End If

            '--Wind Speed
            If mSubsetWindSpeed >= 0 Then
                dataArray(mSubsetWindSpeed) = data.windSpeed
                colorArray(mSubsetWindSpeed) = cColorWindSpeed
                ' Wind text is only added when the wind subset is plotted, and it is appended to
                ' whatever the cloudiness step wrote.
                If data.windCond = CloudSensor.WindCond.windWindy Then
                    subTitle = subTitle & " It is windy."
                End If
                If data.windCond = CloudSensor.WindCond.windVeryWindy Then
                    subTitle = subTitle & " It is very windy."
                End If

                If mMph Then
                    '(will need to translate data if mph<->kph)
                    dataArray(mSubsetWindSpeed) = MainForm.KphToMph(data.windSpeed)
                    mChart.PeAnnotation.Line.YAxis(mLineWindy) = MainForm.KphToMph(params.windyThresh)
                    mChart.PeAnnotation.Line.YAxis(mLineVeryWindy) = MainForm.KphToMph(params.vWindyThresh)
                Else
                    dataArray(mSubsetWindSpeed) = data.windSpeed
                    mChart.PeAnnotation.Line.YAxis(mLineWindy) = params.windyThresh
                    mChart.PeAnnotation.Line.YAxis(mLineVeryWindy) = params.vWindyThresh
                End If
            End If

            '--Daylight
            If mSubsetDaylight >= 0 Then
                dataArray(mSubsetDaylight) = data.daylight
                colorArray(mSubsetDaylight) = cColorDaylight
            End If


            '--put data all in the same time bin
            ' With every graph option off there are no subsets and the arrays are empty.
            If mNumSubsets > 0 Then timeNow(0) = Now.ToOADate()
            ' Every subset gets the same timestamp, so the reading forms a single time slice
            ' across all the quantities.
            For i As Integer = 1 To mNumSubsets - 1
                timeNow(i) = timeNow(0)
            Next


            ' clearly proEssentials places other restrictions on what kind of variable you can put in - I chose color because it could via .r,.g,.b
            ' but it won't take Drawing.Color - have to convert to an integer
            For i As Integer = 0 To mNumSubsets - 1
                ' VB's RGB puts red in the low byte, green in the middle byte and blue in the high
                ' byte. For example, yellow (255, 255, 0) becomes 65535.
                colorIntArray(i) = RGB(colorArray(i).R, colorArray(i).G, colorArray(i).B)
            Next

            ' put data onto graph with one call (from sample custom class)
            Api.PEvsetW(mChart.PeSpecial.HObject, 3659, timeNow, 1)
            ' The values and colors follow the times passed just above, each array holding one
            ' element per subset, in the same order.
            Api.PEvsetW(mChart.PeSpecial.HObject, 3276, dataArray, 1)
            Api.PEvsetW(mChart.PeSpecial.HObject, 3132, colorIntArray, 1)
            ' set top line
            mChart.PeString.MainTitle = My.Settings.ChartTitle
            ' The subtitle is replaced on every reading, so it shows only the latest conditions.
            ' It is empty when the sky temperature subset is off and there is no wind text.
            mChart.PeString.SubTitle = subTitle

        End SyncLock

    End Sub

    ''' <summary>
    ''' For callers that only want the color; the subtitle goes to a throwaway local.
    ''' </summary>
    Private Function RelSkyTColor(ByVal data As CloudSensor.SDataPoint) As Drawing.Color
        ' find color given recent data
        Dim dummy As String = ""
        Return RelSkyTColor(data, dummy)
    End Function

    ''' <summary>
    ''' Chooses a point color and a condition text. SensorType 1 reads skyCond, which has its own
    ''' wet state. Any other type reads cloudCond and then lets a rain or wet rainCond override it.
    ''' Values that are not listed fall back to the unknown color and text.
    ''' </summary>
    Private Function RelSkyTColor(ByVal data As CloudSensor.SDataPoint, ByRef subTitle As String) As Drawing.Color
        ' find color and subtitle given recent data
        Dim col As Drawing.Color
        If My.Settings.SensorType = 1 Then
            ' clarity sensor
            Select Case data.skyCond
                Case CloudSensor.ClaritySkyCond.skyClear
                    col = cColorClear
                    subTitle = "Sky is Clear."
                Case CloudSensor.ClaritySkyCond.skyCloudy
                    col = cColorCloudy
                    subTitle = "Sky is Cloudy."
                Case CloudSensor.ClaritySkyCond.skyVeryCloudy
                    col = cColorVeryCloudy
                    subTitle = "Sky is Very Cloudy."
                Case CloudSensor.ClaritySkyCond.skyWet
                    col = cColorWet
                    subTitle = "It is raining or snowing."
                Case CloudSensor.ClaritySkyCond.skyUnknown
                    col = cColorUnknown
                    subTitle = "Sky conditions are Unknown."
                Case Else
                    col = cColorUnknown
                    subTitle = "Sky conditions are Unknown."
            End Select
        Else
            ' cloud sensor
            ' which takes precedance - rain or cloud state
            Select Case data.cloudCond
                Case CloudSensor.CloudCond.cloudClear
                    col = cColorClear
                    subTitle = "Sky is Clear."
                Case CloudSensor.CloudCond.cloudCloudy
                    col = cColorCloudy
                    subTitle = "Sky is Cloudy."
                Case CloudSensor.CloudCond.cloudVeryCloudy
                    col = cColorVeryCloudy
                    subTitle = "Sky is Very Cloudy."
                Case CloudSensor.CloudCond.cloudUnknown
                    col = cColorUnknown
                    subTitle = "Sky conditions are Unknown."
                Case Else
                    col = cColorUnknown
                    subTitle = "Sky conditions are Unknown."
            End Select

            ' 'wet' overrides 'cloud' if both are true
            If data.rainCond = CloudSensor.RainCond.rainRain Or data.rainCond = CloudSensor.RainCond.rainWet Then
                col = cColorWet
                subTitle = "It is raining or snowing."
            End If
        End If

        Return col
    End Function

    ''' <summary>
    ''' Writes the whole chart object to the relative save file that the constructor reloads.
    ''' UpdateChart calls it after every reading.
    ''' </summary>
    Public Sub SaveChart()
        SyncLock mChart
            If Not mChart Is Nothing Then
                mChart.PeFunction.SaveObjectToFile(cChartSaveFilename)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Keeps events as a newest-first list of graph annotations. Each call shifts slots 0 to 49 up
    ''' to slots 1 to 50, dropping whatever was in slot 50, then writes the new event into slot 0 at
    ''' the current time and a fixed y of -5. At most 51 events are therefore kept.
    ''' </summary>
    Public Sub RecordEvent(ByVal text As String, ByVal marker As GraphAnnotationType, ByVal color As Drawing.Color)
        ' record an event at the chart the latest version (invisible index 0)
        SyncLock mChart
            ' The loop runs downward so that each slot is copied before it is overwritten; an
            ' upward loop would copy slot 0 into every slot.
            For i As Integer = cEventMemory To 1 Step -1
                mChart.PeAnnotation.Graph.X(i) = mChart.PeAnnotation.Graph.X(i - 1)
                mChart.PeAnnotation.Graph.Y(i) = mChart.PeAnnotation.Graph.Y(i - 1)
                mChart.PeAnnotation.Graph.Type(i) = mChart.PeAnnotation.Graph.Type(i - 1)
                mChart.PeAnnotation.Graph.Text(i) = mChart.PeAnnotation.Graph.Text(i - 1)
                mChart.PeAnnotation.Graph.Color(i) = mChart.PeAnnotation.Graph.Color(i - 1)
            Next i
            mChart.PeAnnotation.Graph.X(0) = Now.ToOADate()
            mChart.PeAnnotation.Graph.Y(0) = -5
            mChart.PeAnnotation.Graph.Type(0) = marker
            mChart.PeAnnotation.Graph.Text(0) = text
            mChart.PeAnnotation.Graph.Color(0) = color
            RefreshChart()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Blanks the text and type of all 51 slots, the same range RecordEvent shifts. The x, y and
    ''' color values are left in place and are overwritten by later events.
    ''' </summary>
    Public Sub ClearEvents()
        ' clear all events
        SyncLock mChart
            For i As Integer = 0 To cEventMemory
                mChart.PeAnnotation.Graph.Text(i) = ""
                mChart.PeAnnotation.Graph.Type(i) = 0
            Next
            RefreshChart()
        End SyncLock
    End Sub

    ' Redraws the on screen chart, when a redraw is needed to show new information
    Private Sub RefreshChart()
        '(like update screen in basic graphics; check for screen)
        While mChart.PeSpecial.Painting
            ' Waits in 100 ms steps until the control has finished painting. Most callers hold the
            ' chart lock during this wait.
            System.Threading.Thread.Sleep(100)
        End While

        If Not mChart Is Nothing Then
            ' Called after most changes in this class, so each data or style change is redrawn on
            ' screen straight away.
            mChart.PeFunction.ReinitializeResetImage()
            mChart.Refresh()
        End If
    End Sub

End Class
