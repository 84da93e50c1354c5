' Stand-in for the Chart control of System.Windows.Forms.DataVisualization, written because Mono's
' copy of that assembly throws NotImplementedException as soon as a series or chart area is added.
' It draws the titles, a legend and every series as a line, with dates on X and numbers on Y.
' A left drag over the plot zooms when the cursor selection is enabled; ZoomReset undoes it.

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property ChartAreas As ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Legends As ChartNamedElementCollection(Of Legend)
        Public ReadOnly Property Series As SeriesCollection
        Public ReadOnly Property Titles As ChartElementCollection(Of Title)
        Public ReadOnly Property Printing As PrintingManager

        ' Raised when a left drag over the plot ends while a cursor is user enabled.
        Public Event CursorPositionChanged As EventHandler(Of CursorEventArgs)

        ' The colours the series take in turn.
        Private Shared ReadOnly Palette() As Color = {
            Color.FromArgb(31, 119, 180), Color.FromArgb(255, 127, 14), Color.FromArgb(44, 160, 44),
            Color.FromArgb(214, 39, 40), Color.FromArgb(148, 103, 189), Color.FromArgb(140, 86, 75),
            Color.FromArgb(227, 119, 194), Color.FromArgb(127, 127, 127), Color.FromArgb(188, 189, 34),
            Color.FromArgb(23, 190, 207)}

        ' Where the plot was last drawn on screen and the ranges it showed, for the mouse zoom.
        Private plotRect As Rectangle
        Private xMin, xMax, yMin, yMax As Double
        Private dragging As Boolean
        Private dragStart, dragEnd As Point

        Public Sub New()
            ChartAreas = New ChartNamedElementCollection(Of ChartArea)(Me)
            Legends = New ChartNamedElementCollection(Of Legend)(Me)
            Series = New SeriesCollection(Me)
            Titles = New ChartElementCollection(Of Title)(Me)
            Printing = New PrintingManager(Me)
            BackColor = Color.White
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Draw(e.Graphics, ClientRectangle, True)
            If dragging Then
                Using selection As New SolidBrush(Color.FromArgb(60, Color.Gray))
                    e.Graphics.FillRectangle(selection, SelectionRect())
                End Using
            End If
        End Sub

        ' Draws the whole chart into bounds, on screen or on a printed page.
        Friend Sub Draw(g As Graphics, bounds As Rectangle, onScreen As Boolean)
            Using textBrush As New SolidBrush(ForeColor), centered As New StringFormat()
                If onScreen Then plotRect = Rectangle.Empty

                ' Titles, one below the other at the top
                Dim top As Single = bounds.Top + 4
                centered.Alignment = StringAlignment.Center
                For Each t As Title In Titles
                    Dim titleFont As Font = If(t.Font, Font)
                    Dim h As Single = g.MeasureString(t.Text, titleFont).Height
                    g.DrawString(t.Text, titleFont, textBrush, New RectangleF(bounds.Left, top, bounds.Width, h), centered)
                    top += h
                Next
                If Series.Count = 0 OrElse ChartAreas.Count = 0 Then Exit Sub

                ' Legend at the right: a line in the colour of each series and its name
                Dim right As Integer = bounds.Right - 50
                If Legends.Count > 0 Then
                    Dim w As Single = 0
                    For Each s In Series
                        w = Math.Max(w, g.MeasureString(s.Name, Font).Width)
                    Next
                    Dim lineH As Integer = Font.Height + 2
                    Dim box As New Rectangle(CInt(bounds.Right - w - 36), CInt(top) + 8, CInt(w) + 28, lineH * Series.Count + 6)
                    g.DrawRectangle(Pens.Gray, box)
                    For i As Integer = 0 To Series.Count - 1
                        Dim y As Integer = box.Top + 3 + i * lineH + lineH \ 2
                        Using p As New Pen(Palette(i Mod Palette.Length), 3)
                            g.DrawLine(p, box.Left + 4, y, box.Left + 20, y)
                        End Using
                        g.DrawString(Series(i).Name, Font, textBrush, box.Left + 24, y - Font.Height / 2.0F)
                    Next
                    right = box.Left - 16
                End If

                ' Plot frame; with no points there is nothing more to draw
                Dim plot As Rectangle = Rectangle.FromLTRB(bounds.Left + 60, CInt(top) + 8, right, bounds.Bottom - 24)
                If plot.Width < 20 OrElse plot.Height < 20 Then Exit Sub
                g.DrawRectangle(Pens.Gray, plot)
                Dim area As ChartArea = ChartAreas(0)
                Dim x0, x1, y0, y1 As Double
                If Not GetRange(area.AxisX, True, x0, x1) Then Exit Sub
                GetRange(area.AxisY, False, y0, y1)
                If onScreen Then
                    plotRect = plot
                    xMin = x0 : xMax = x1 : yMin = y0 : yMax = y1
                End If

                ' Y labels and grid lines at round steps
                Dim stepY As Double = NiceStep(y1 - y0)
                Dim formatY As String = If(area.AxisY.LabelStyle.Format = "", "0.###", area.AxisY.LabelStyle.Format)
                For v As Double = Math.Ceiling(y0 / stepY) * stepY To y1 + stepY / 1000 Step stepY
                    Dim y As Single = CSng(plot.Bottom - (v - y0) / (y1 - y0) * plot.Height)
                    g.DrawLine(Pens.LightGray, plot.Left, y, plot.Right, y)
                    Dim label As String = v.ToString(formatY)
                    Dim size As SizeF = g.MeasureString(label, Font)
                    g.DrawString(label, Font, textBrush, plot.Left - size.Width - 2, y - size.Height / 2)
                Next

                ' X labels as dates, as many as fit side by side
                Dim formatX As String = If(area.AxisX.LabelStyle.Format = "", "g", area.AxisX.LabelStyle.Format)
                Dim labelW As Single = g.MeasureString(DateTime.FromOADate(x0).ToString(formatX), Font).Width + 16
                Dim n As Integer = Math.Max(1, CInt(Math.Floor(plot.Width / labelW)))
                For i As Integer = 0 To n
                    Dim x As Single = CSng(plot.Left + plot.Width * i / n)
                    g.DrawLine(Pens.LightGray, x, plot.Top, x, plot.Bottom)
                    Dim label As String = DateTime.FromOADate(x0 + (x1 - x0) * i / n).ToString(formatX)
                    g.DrawString(label, Font, textBrush, x, plot.Bottom + 4, centered)
                Next
                g.DrawRectangle(Pens.Gray, plot)

                ' Series lines, cut off at the plot frame
                Dim oldClip As Region = g.Clip
                g.SetClip(plot)
                For i As Integer = 0 To Series.Count - 1
                    Dim pts As DataPointCollection = Series(i).Points
                    Dim line(pts.XValues.Count - 1) As PointF
                    For j As Integer = 0 To line.Length - 1
                        line(j) = New PointF(CSng(plot.Left + (pts.XValues(j) - x0) / (x1 - x0) * plot.Width),
                                             CSng(plot.Bottom - (pts.YValues(j) - y0) / (y1 - y0) * plot.Height))
                    Next
                    Using p As New Pen(Palette(i Mod Palette.Length), 2)
                        If line.Length > 1 Then
                            g.DrawLines(p, line)
                        ElseIf line.Length = 1 Then
                            g.DrawEllipse(p, line(0).X - 2, line(0).Y - 2, 4, 4)
                        End If
                    End Using
                Next
                g.Clip = oldClip
            End Using
        End Sub

        ' The range an axis shows: the data range (Y rounded out to round steps), replaced by
        ' Minimum and Maximum where they are set, and by the zoomed view. False with no points.
        Private Function GetRange(axis As Axis, isX As Boolean, ByRef min As Double, ByRef max As Double) As Boolean
            min = Double.MaxValue
            max = Double.MinValue
            For Each s In Series
                For Each v As Double In If(isX, s.Points.XValues, s.Points.YValues)
                    min = Math.Min(min, v)
                    max = Math.Max(max, v)
                Next
            Next
            If min > max Then Return False
            If Not isX Then
                Dim stepY As Double = NiceStep(max - min)
                min = Math.Floor(min / stepY) * stepY
                max = Math.Ceiling(max / stepY) * stepY
            End If
            If Not Double.IsNaN(axis.Minimum) Then min = axis.Minimum
            If Not Double.IsNaN(axis.Maximum) Then max = axis.Maximum
            If Not Double.IsNaN(axis.ScaleView.ViewMinimum) Then
                min = axis.ScaleView.ViewMinimum
                max = axis.ScaleView.ViewMaximum
            End If
            If max <= min Then max = min + 1
            Return True
        End Function

        ' A step of 1, 2 or 5 times a power of ten that cuts range into about 5 to 12 parts.
        Private Shared Function NiceStep(range As Double) As Double
            If range <= 0 Then Return 1
            Dim s As Double = 10 ^ Math.Floor(Math.Log10(range / 5))
            If range / s > 25 Then
                s *= 5
            ElseIf range / s > 10 Then
                s *= 2
            End If
            Return s
        End Function

        ' Zoom: a left drag over the plot selects a range of X (and of Y where CursorY allows).
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left AndAlso plotRect.Contains(e.Location) Then
                dragging = True
                dragStart = e.Location
                dragEnd = e.Location
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If dragging Then
                dragEnd = e.Location
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If Not dragging Then Exit Sub
            dragging = False
            Invalidate()
            If ChartAreas.Count = 0 Then Exit Sub
            Dim r As Rectangle = SelectionRect()
            Dim area As ChartArea = ChartAreas(0)
            If area.CursorX.IsUserSelectionEnabled AndAlso r.Width > 3 Then
                area.AxisX.ScaleView.ViewMinimum = xMin + (r.Left - plotRect.Left) / plotRect.Width * (xMax - xMin)
                area.AxisX.ScaleView.ViewMaximum = xMin + (r.Right - plotRect.Left) / plotRect.Width * (xMax - xMin)
            End If
            If area.CursorY.IsUserSelectionEnabled AndAlso r.Height > 3 Then
                area.AxisY.ScaleView.ViewMinimum = yMin + (plotRect.Bottom - r.Bottom) / plotRect.Height * (yMax - yMin)
                area.AxisY.ScaleView.ViewMaximum = yMin + (plotRect.Bottom - r.Top) / plotRect.Height * (yMax - yMin)
            End If
            If area.CursorX.IsUserEnabled OrElse area.CursorY.IsUserEnabled Then
                RaiseEvent CursorPositionChanged(Me, New CursorEventArgs())
            End If
        End Sub

        ' The form resets the zoom in its MouseClick handler, so repaint after it has run.
        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Invalidate()
        End Sub

        ' The dragged rectangle, kept inside the plot.
        Private Function SelectionRect() As Rectangle
            Dim r As Rectangle = Rectangle.FromLTRB(Math.Min(dragStart.X, dragEnd.X), Math.Min(dragStart.Y, dragEnd.Y),
                                                    Math.Max(dragStart.X, dragEnd.X), Math.Max(dragStart.Y, dragEnd.Y))
            Return Rectangle.Intersect(r, plotRect)
        End Function

    End Class

    Public Class PrintingManager
        Private chart As Chart

        Friend Sub New(owner As Chart)
            chart = owner
        End Sub

        ' Prints the chart on one page, after a print dialog if showPrintDialog is True.
        Public Sub Print(showPrintDialog As Boolean)
            Using document As New PrintDocument()
                AddHandler document.PrintPage, AddressOf PrintPage
                If showPrintDialog Then
                    Using dialog As New PrintDialog()
                        dialog.Document = document
                        dialog.UseEXDialog = True
                        If dialog.ShowDialog() <> DialogResult.OK Then Exit Sub
                    End Using
                End If
                document.Print()
            End Using
        End Sub

        ' Draws the chart inside the page margins.
        Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
            chart.Draw(e.Graphics, e.MarginBounds, False)
        End Sub
    End Class

End Namespace
