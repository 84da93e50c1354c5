' Shows a loaded log as a time-series line chart of temperature, relative humidity and optional
' derived or sensor-specific series, and keeps the window's position and size in ini settings
' between sessions. Load restores the geometry, then draws the current log; Open reads a chosen
' file through frmTable.ReadLogFile before redrawing; Delete removes the file, resets the shared
' log state and redraws. DrawChart reads shared state (nLogCount, the log arrays, sensor type and
' option flags) and feeds every point's derived values to frmTable.CalcMinMax after a single
' InitMinMax call.
Imports System.Windows.Forms.DataVisualization.Charting

Public Class frmChart

    Private Sub frmChart_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Geometry is saved on every close so the next Load can restore it; each value is stored
        ' as text and read back with CInt.
        Call WriteIniSetting("General", "ChartLeft", Format(Me.Left, ""))
        Call WriteIniSetting("General", "ChartTop", Format(Me.Top, ""))
        Call WriteIniSetting("General", "ChartWidth", Format(Me.Width, ""))
        Call WriteIniSetting("General", "ChartHeight", Format(Me.Height, ""))

    End Sub

    Private Sub frmChart_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Set standard position and size if ini setting = 0
        Dim ChartLeft As Integer = CInt(GetIniSetting("General", "ChartLeft", "0"))
        Dim ChartTop As Integer = CInt(GetIniSetting("General", "ChartTop", "0"))
        Dim ChartWidth As Integer = CInt(GetIniSetting("General", "ChartWidth", "0"))
        Dim ChartHeight As Integer = CInt(GetIniSetting("General", "ChartHeight", "0"))
        ' A window saved partly off a left or top screen edge (for example Left = -1200) reopens
        ' at 0 instead.
        If ChartLeft < 0 Then ChartLeft = 0
        If ChartTop < 0 Then ChartTop = 0
        ' All four values are zero or less only on the first run, when the "0" defaults are
        ' returned, so the chart opens at the main form's top-left corner.
        If ChartLeft <= 0 And ChartTop <= 0 And ChartWidth <= 0 And ChartHeight <= 0 Then
            ChartLeft = frmBL2App.Left
            ChartTop = frmBL2App.Top
        End If
        ' The default width and height of 0 fall below the minimum, so a first run opens at
        ' MinimumSize.
        If ChartWidth < Me.MinimumSize.Width Then ChartWidth = Me.MinimumSize.Width
        If ChartHeight < Me.MinimumSize.Height Then ChartHeight = Me.MinimumSize.Height

        ' Set the location and size of the form
        Me.Left = ChartLeft
        Me.Top = ChartTop
        Me.Width = ChartWidth
        Me.Height = ChartHeight

        ' Draw the chart for the current logfile
        Call DrawChart(frmBL2App.sLogFile)

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click

        Dim Dialog As OpenFileDialog = New OpenFileDialog
        Dim Result As DialogResult
        Dialog.InitialDirectory = sAppPath & "\DATA"
        Dialog.Filter = "Text files (*.txt)|*.txt"
        Dialog.FilterIndex = 1
        Dialog.AddExtension = True
        Dialog.RestoreDirectory = True
        Dialog.CustomPlaces.Add(sAppPath & "\DATA")
        Result = Dialog.ShowDialog()

        ' SafeFileName holds only the file name without its folder; DrawChart turns it into the
        ' chart title, while the full path is kept for reading and deleting.
        If Result = Windows.Forms.DialogResult.OK And Dialog.FileName <> "" Then
            frmBL2App.sLogFilePath = Dialog.FileName
            frmBL2App.sLogFile = Dialog.SafeFileName
            ' The file is read before DrawChart runs, because DrawChart draws from nLogCount and
            ' the shared log arrays, not from the file.
            frmTable.ReadLogFile(frmBL2App.sLogFilePath)
            Call DrawChart(frmBL2App.sLogFile)
        End If

    End Sub

    Private Sub DrawChart(sFileName As String)

        Dim sTitle As String
        Dim dStartDate As Date = Now
        ' An empty log shows only a message title. Returning early here also skips the later
        ' Substring call, which would fail on the empty file name Delete passes in.
        If nLogCount < 1 Then
            Chart1.Series.Clear()
            Chart1.Titles.Clear()
            Chart1.Titles.Add(New Title("The log is empty.", Docking.Top))
            Chart1.Titles(0).Font = New Font(FontFamily.GenericSansSerif, 14)
            Exit Sub
        End If

        ' Clear the chart and add chart series
        Chart1.Series.Clear()
        ' These keys are used to look series up until the renaming step below, so points must be
        ' added before any series is renamed.
        Chart1.Series.Add("Temp")
        Chart1.Series.Add("Rh")
        If nSensorType = SENSOR_TRACKER Then
            Chart1.Series.Add("Mc1")
            Chart1.Series.Add("Mc2")
            Chart1.Series.Add("Mc3")
        End If
        If nAhGpp Then
            Chart1.Series.Add("Gpp")
        End If
        If nEmc Then
            Chart1.Series.Add("Emc")
        End If
        If nDew Then
            Chart1.Series.Add("Dew")
        End If

        ' Add the data points
        Call frmTable.InitMinMax()
        For i As Integer = 0 To nLogCount - 1
            Dim dGpp As Double = CalcAh(dTempLog(i), dRhLog(i))
            Dim dEmc As Double = CalcEmc(dTempLog(i), dRhLog(i))
            Dim dDewpoint As Double = Dewpoint(dTempLog(i), dRhLog(i))
            Call frmTable.CalcMinMax(i, dGpp, dEmc, dDewpoint)
            ' The time text is parsed with CDate and plotted as an OLE Automation date, a Double
            ' of whole days plus a fraction, so noon gives a value ending in .5.
            Chart1.Series("Temp").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dTempLog(i))
            Chart1.Series("Rh").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dRhLog(i))
            If nSensorType = SENSOR_TRACKER Then
                Chart1.Series("Mc1").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dMc1Log(i))
                Chart1.Series("Mc2").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dMc2Log(i))
                Chart1.Series("Mc3").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dMc3Log(i))
            End If
            If nAhGpp Then
                Chart1.Series("Gpp").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dGpp)
            End If
            If nEmc Then
                Chart1.Series("Emc").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dEmc)
            End If
            If nDew Then
                Chart1.Series("Dew").Points.AddXY(CDate(sTimeLog(i)).ToOADate(), dDewpoint)
            End If
        Next i

        ' Set Type and Value for each Series
        For i As Integer = 0 To Chart1.Series.Count - 1
            ' Every series is drawn as a fast line with date/time X values.
            Chart1.Series(i).ChartType = SeriesChartType.FastLine
            Chart1.Series(i).XValueType = ChartValueType.DateTime
        Next

        ' Chart1Series Names
        If nCelsius = 0 Then
            ' Renaming sets the legend text. After this point the short keys no longer find these
            ' series until the next Series.Clear.
            Chart1.Series("Temp").Name = "Temp °F"
        Else
            Chart1.Series("Temp").Name = "Temp °C"
        End If
        Chart1.Series("Rh").Name = "RH %"
        If nSensorType = SENSOR_TRACKER Then
            Chart1.Series("Mc1").Name = "MC1 %"
            Chart1.Series("Mc2").Name = "MC2 %"
            Chart1.Series("Mc3").Name = "MC3 %"
        End If
        If nAhGpp Then
            Chart1.Series("Gpp").Name = "AH GPP"
        End If
        If nEmc Then
            Chart1.Series("Emc").Name = "EMC %"
        End If
        If nDew Then
            If nCelsius = 0 Then
                Chart1.Series("Dew").Name = "Dewpoint °F"
            Else
                Chart1.Series("Dew").Name = "Dewpoint °C"
            End If
        End If

        ' ChartArea
        Chart1.ChartAreas("ChartArea1").AxisY.Minimum = Double.NaN
        Chart1.ChartAreas("ChartArea1").AxisY.Maximum = Double.NaN
        ' "g" shows X labels as a short date with a short time.
        Chart1.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "g"
        Chart1.ChartAreas("ChartArea1").AxisX.IsLabelAutoFit = True
        Chart1.ChartAreas("ChartArea1").AxisX.LabelAutoFitStyle = LabelAutoFitStyles.DecreaseFont Or LabelAutoFitStyles.StaggeredLabels Or LabelAutoFitStyles.LabelsAngleStep90 Or LabelAutoFitStyles.WordWrap
        Chart1.ChartAreas("ChartArea1").AxisX.IsMarginVisible = False
        Chart1.ChartAreas("ChartArea1").AxisX.IntervalOffsetType = DateTimeIntervalType.Seconds
        Chart1.ChartAreas("ChartArea1").AxisX.IntervalOffset = 1

        Chart1.Titles.Clear()
        ' The last four characters are removed, so "log1.txt" becomes the title "log1". This
        ' assumes the name is at least four characters long.
        sTitle = sFileName.Substring(0, sFileName.Length - 4)
        Dim myTitle As Title = New Title(sTitle, Docking.Top)
        Chart1.Titles.Add(myTitle)
        Dim myFont As Font = New Font(FontFamily.GenericSansSerif, 14)
        Chart1.Titles(0).Font = myFont

        ' Enable range selection of X-Axis
        Chart1.ChartAreas(0).CursorY.IsUserEnabled = True
        Chart1.ChartAreas(0).CursorY.IsUserSelectionEnabled = True
        Chart1.ChartAreas(0).CursorX.IntervalType = DateTimeIntervalType.Seconds
        Chart1.ChartAreas(0).CursorX.IsUserEnabled = True
        Chart1.ChartAreas(0).CursorX.IsUserSelectionEnabled = True

        ' Reports the draw time in milliseconds to the debug output.
        Debug.Print("DrawChart = " & Format(Now.Subtract(dStartDate).TotalMilliseconds, "0") & "ms")

    End Sub

    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click

        ' Passing True shows the print dialog before printing.
        Chart1.Printing.Print(True)

    End Sub

    Private Sub Chart1_CursorPositionChanged(sender As Object, e As CursorEventArgs) Handles Chart1.CursorPositionChanged

    End Sub

    Private Sub Chart1_MouseClick(sender As Object, e As MouseEventArgs) Handles Chart1.MouseClick
        ' Reset zoom on right mouse click
        If e.Button = MouseButtons.Right Then
            ' ZoomReset(0) undoes every stored zoom level and returns both axes to the full view.
            Chart1.ChartAreas(0).AxisY.ScaleView.ZoomReset(0)
            Chart1.ChartAreas(0).AxisX.ScaleView.ZoomReset(0)

        End If
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
        Call frmTable.InfoBox()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        ' An empty path means no file is loaded, so there is nothing to delete.
        If frmBL2App.sLogFilePath = "" Then
            MsgBox("Open a file first.", MsgBoxStyle.Information)
        Else
            If MsgBox("Do you want to delete " & frmBL2App.sLogFile & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Confirm") = MsgBoxResult.Yes Then
                ' Kill deletes the file from disk. The lines after it clear the shared state, and
                ' nLogCount = 0 makes DrawChart take its empty-log branch.
                Kill(frmBL2App.sLogFilePath)
                frmBL2App.sLogFilePath = ""
                frmBL2App.sLogFile = ""
                nLogCount = 0
                nSensorType = SENSOR_NOREADING
                Call DrawChart(frmBL2App.sLogFile)
            End If
        End If

    End Sub

    Private Sub btnZoom_Click(sender As Object, e As EventArgs) Handles btnZoom.Click

        Dim sMsg As String
        ' Chr(13) pairs insert blank lines between the three help paragraphs.
        sMsg = "Zoom In - Click and drag the left mouse button on the chart to zoom a rectangle."
        sMsg = sMsg & Chr(13) & Chr(13) & "Zoom Out - Click the right mouse button on the chart to zoom out."
        sMsg = sMsg & Chr(13) & Chr(13) & "Pan - Use the chart scrollbars to pan the chart when zoomed."
        MsgBox(sMsg, MsgBoxStyle.Information)

    End Sub

End Class
