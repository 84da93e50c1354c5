''' <summary>
''' Checks the chart form that the main window's read opens: its series, points and title for a
''' sensor 80 log, the place it keeps after closing, and what deleting a log or showing an empty one
''' does. Chart returns the form's default instance, shown, so a call after a close reaches the form
''' again and the kept bounds can be read from it.
''' </summary>
Public Class ChartTests

    Private Shared Function Chart() As frmChart
        Return Shown(Global.Zenlenor.BL2.My.MyProject.Forms.frmChart)
    End Function

    <Fact>
    Public Sub DrawsTheLogReadAndKeepsItsPlace()
        ' Three records from a sensor 80 logger should give eight series, each holding three
        ' points.
        Dim dev = NewLogger("PBL3", 80, {21.5, 45, 40, 35, 28.5}, {22, 47.5, 41, 35.5, 28}, {23, 50, 42, 36, 27.5})
        WithLogger(dev, Sub() Run(Sub()
                                      Dim main = MainWindow()
                                      Click(main, "btnRead")
                                      Dim f = Chart()
                                      Assert.Equal({"Temp °F", "RH %", "MC1 %", "MC2 %", "MC3 %", "AH GPP", "EMC %", "Dewpoint °F"},
                                                   f.Chart1.Series.Select(Function(s) s.Name))
                                      Assert.All(f.Chart1.Series, Sub(s) Assert.Equal(3, s.Points.XValues.Count))
                                      ' The first title is the log file's name without its
                                      ' extension.
                                      Assert.Equal(IO.Path.GetFileNameWithoutExtension(main.sLogFile), f.Chart1.Titles(0).Text)
                                      f.SetBounds(40, 30, 700, 450)
                                      Click(f, "btnClose")
                                      ' Getting the default instance again after the close must
                                      ' bring back the bounds set before it.
                                      f = Chart()
                                      Assert.Equal(New Drawing.Rectangle(40, 30, 700, 450), f.Bounds)
                                      f.Close()
                                  End Sub))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheLogFile()
        Dim dev = NewLogger("PBL2r3", 40, {21.5, 45})
        WithLogger(dev, Sub() Run(Sub()
                                      Dim main = MainWindow()
                                      Click(main, "btnRead")
                                      Dim sFile As String = main.sLogFilePath
                                      Dim f = Chart()
                                      ' Yes answers the single confirmation box; once the file is
                                      ' gone, the chart keeps one empty-log title and no series.
                                      Run(Sub() Click(f, "btnDelete"), DialogResult.Yes)
                                      Assert.Equal({"Do you want to delete " & IO.Path.GetFileName(sFile) & " ?"}, Messages)
                                      Assert.False(IO.File.Exists(sFile))
                                      Assert.Equal("The log is empty.", f.Chart1.Titles.Single().Text)
                                      Assert.Empty(f.Chart1.Series)
                                      f.Close()
                                  End Sub))
    End Sub

    <Fact>
    Public Sub AnEmptyLogSaysSo()
        Run(Sub()
                Dim main = MainWindow()
                ' Clearing both names and the count gives an empty log without reading any logger,
                ' so Delete asks for a file instead.
                main.sLogFile = "" : main.sLogFilePath = ""
                nLogCount = 0
                Dim f = Chart()
                Assert.Equal("The log is empty.", f.Chart1.Titles.Single().Text)
                Click(f, "btnDelete")
                Assert.Equal({"Open a file first."}, Messages)
                f.Close()
            End Sub)
    End Sub

End Class
