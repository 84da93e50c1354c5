' Stand-in for the Chart control of System.Windows.Forms.DataVisualization, written because Mono's
' copy of that assembly throws NotImplementedException as soon as a series or chart area is added.
' This file holds the parts of the chart: areas, axes, cursors, legends, series, titles, their
' collections and enums. Each has only the members that frmChart uses, and most are only stored.

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum Docking
        Top
    End Enum

    Public Enum SeriesChartType
        Line
        FastLine
    End Enum

    ' The stand-in always draws X values as OLE Automation dates.
    Public Enum ChartValueType
        DateTime
    End Enum

    Public Enum DateTimeIntervalType
        Seconds
    End Enum

    ' Same values as in the real assembly.
    <Flags()> Public Enum LabelAutoFitStyles
        DecreaseFont = 2
        StaggeredLabels = 4
        LabelsAngleStep90 = 32
        WordWrap = 64
    End Enum

    ' A collection of chart parts that repaints its chart whenever it changes.
    Public Class ChartElementCollection(Of T)
        Inherits Collection(Of T)

        Private Chart As Control

        Friend Sub New(owner As Control)
            Chart = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Chart.Invalidate()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            Chart.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Chart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Chart.Invalidate()
        End Sub
    End Class

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits ChartElementCollection(Of T)

        Friend Sub New(owner As Control)
            MyBase.New(owner)
        End Sub

        ' Looks the name up among the current names, so a renamed element is found by its new name
        ' only. An unknown name throws, as in the real control.
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each element As T In Me
                    If element.Name = name Then Return element
                Next
                Throw New ArgumentException("A chart element with the name '" & name & "' could not be found.")
            End Get
        End Property
    End Class

    Public Class SeriesCollection
        Inherits ChartNamedElementCollection(Of Series)

        Friend Sub New(owner As Control)
            MyBase.New(owner)
        End Sub

        Public Overloads Function Add(name As String) As Series
            Dim newSeries As New Series()
            newSeries.Name = name
            Add(newSeries)
            Return newSeries
        End Function
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement

        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
        Public ReadOnly Property CursorX As New Cursor()
        Public ReadOnly Property CursorY As New Cursor()
    End Class

    Public Class Axis
        ' NaN means automatic: the range of the data.
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
        Public ReadOnly Property LabelStyle As New LabelStyle()
        Public Property IsLabelAutoFit As Boolean = True
        Public Property LabelAutoFitStyle As LabelAutoFitStyles = LabelAutoFitStyles.DecreaseFont Or LabelAutoFitStyles.StaggeredLabels Or LabelAutoFitStyles.WordWrap
        Public Property IsMarginVisible As Boolean = True
        Public Property IntervalOffsetType As DateTimeIntervalType
        Public Property IntervalOffset As Double
        Public ReadOnly Property ScaleView As New AxisScaleView()
    End Class

    Public Class LabelStyle
        ' A .NET format string; empty gives "g" for dates on X and "0.###" for numbers on Y.
        Public Property Format As String = ""
    End Class

    Public Class AxisScaleView
        ' The zoomed range, NaN while the whole axis is shown.
        Friend ViewMinimum As Double = Double.NaN
        Friend ViewMaximum As Double = Double.NaN

        ' Only one zoom level is kept, so any count (0 meaning all levels) shows the full range
        ' again. The chart repaints after a mouse click; called elsewhere, call Invalidate too.
        Public Sub ZoomReset(numberOfViews As Integer)
            ViewMinimum = Double.NaN
            ViewMaximum = Double.NaN
        End Sub
    End Class

    Public Class Cursor
        Public Property IsUserEnabled As Boolean
        Public Property IsUserSelectionEnabled As Boolean
        Public Property IntervalType As DateTimeIntervalType
    End Class

    Public Class Legend
        Inherits ChartNamedElement
    End Class

    Public Class Series
        Inherits ChartNamedElement

        ' Every series is drawn as a line in the first chart area and listed in the legend,
        ' whatever these say.
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property ChartType As SeriesChartType = SeriesChartType.Line
        Public Property XValueType As ChartValueType = ChartValueType.DateTime
        Public Property IsXValueIndexed As Boolean
        Public ReadOnly Property Points As New DataPointCollection()
    End Class

    Public Class DataPointCollection
        Friend XValues As New List(Of Double)
        Friend YValues As New List(Of Double)

        Public Sub AddXY(xValue As Double, yValue As Double)
            XValues.Add(xValue)
            YValues.Add(yValue)
        End Sub
    End Class

    Public Class Title
        Friend Text As String
        Friend Docking As Docking
        ' Nothing means the font of the chart.
        Public Property Font As Font

        ' Only Docking.Top exists, so titles are stacked at the top.
        Public Sub New(text As String, docking As Docking)
            Me.Text = text
            Me.Docking = docking
        End Sub
    End Class

    Public Class CursorEventArgs
        Inherits EventArgs
    End Class

End Namespace
