''' <summary>
''' Drives the table form: opening log files in each text layout it accepts, exporting and deleting
''' a log, and the settings form, which writes the INI and recaptions the main window. LogFile
''' writes a file into the current directory and returns its full path. Tests give that path to the
''' file dialog through FilePath or pass it to ReadLogFile directly.
''' </summary>
Public Class TableTests

    Private Shared Function Table() As frmTable
        Return Shown(Global.Zenlenor.BL2.My.MyProject.Forms.frmTable)
    End Function

    Private Shared Function LogFile(sName As String, sText As String) As String
        Dim sPath As String = IO.Path.GetFullPath(sName)
        IO.File.WriteAllText(sPath, sText)
        Return sPath
    End Function

    <Fact>
    Public Sub OpensEachLogFileForm()
        Dim sTab As String = LogFile("tab.txt", "3/1/2026 10:00" & vbTab & "70.7" & vbTab & "45.0" & vbCrLf & "3/1/2026 10:01" & vbTab & "71.6" & vbTab & "47.5" & vbCrLf)
        Run(Sub()
                MainWindow()
                Dim f = Table()
                FilePath = sTab
                Click(f, "btnOpen")
                ' A tab file with three columns is read as a sensor 40 log; the grid's row at
                ' index 1 holds the second record.
                Assert.Equal({40, 2}, {nSensorType, nLogCount})
                Assert.Equal("Log tab.txt", f.Text)
                Assert.Equal({"3/1/2026 10:01", "71.6", "47.5"}, {f.Grid1.Item(0, 1).Value, f.Grid1.Item(1, 1).Value, f.Grid1.Item(2, 1).Value})
                ' The file is let go, also when its values do not parse.
                IO.File.Open(sTab, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
                FilePath = LogFile("bad.txt", "3/1/2026 10:00" & vbTab & "n/a" & vbTab & "45.0" & vbCrLf)
                ' The click must throw on "n/a", and the exclusive open after it would fail if the
                ' handle were still held.
                Assert.ThrowsAny(Of Exception)(Sub() Click(f, "btnOpen"))
                IO.File.Open("bad.txt", IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
                f.Close()
            End Sub)
        ' Each entry is the file text, the expected sensor type, and temperature, MC1, MC2, MC3
        ' and RH; the second and third use a comma as the decimal point too, yet must give 70.7
        ' and 45.5, and MC values are compared only for sensor 80.
        Dim forms = {({"3/1/2026 10:00,70.7,40.0,35.0,28.5,45.0"}, 80, {70.7, 40, 35, 28.5, 45}),
                     ({"3/1/2026 10:00,70,7,45,5"}, 40, {70.7, 0, 0, 0, 45.5}),
                     ({"3/1/2026 10:00,70,7,40,0,35,0,28,5,45,5"}, 80, {70.7, 40, 35, 28.5, 45.5}),
                     ({"3/1/2026 10:00" & vbTab & "71" & vbTab & "45"}, 40, {71, 0, 0, 0, 45})}
        For Each form In forms
            ' ReadLogFile is called directly, bypassing the dialog; each entry overwrites
            ' form.txt.
            Run(Sub() Table().ReadLogFile(LogFile("form.txt", form.Item1(0))))
            Assert.Equal({CInt(form.Item2), 1}, {nSensorType, nLogCount})
            ' Compared to 6 decimal places, since the values are parsed doubles.
            Assert.Equal(form.Item3(0), dTempLog(0), 6)
            Assert.Equal(form.Item3(4), dRhLog(0), 6)
            If nSensorType = 80 Then Assert.Equal({form.Item3(1), form.Item3(2), form.Item3(3)}, {dMc1Log(0), dMc2Log(0), dMc3Log(0)})
        Next
    End Sub

    <Fact>
    Public Sub ExportWritesTheLogAndDeleteRemovesIt()
        Dim sLog As String = LogFile("export.txt", "3/1/2026 10:00" & vbTab & "70.7" & vbTab & "45.0" & vbCrLf)
        Dim sCsv As String = IO.Path.GetFullPath("export.CSV")
        Run(Sub()
                ' With no log path, Delete refuses with a message before anything is opened.
                MainWindow().sLogFilePath = ""
                Dim f = Table()
                Click(f, "btnDelete")
                Assert.Equal({"Open a file first."}, Messages)
                FilePath = sLog
                Click(f, "btnOpen")
                FilePath = sCsv
                Click(f, "btnExport")
                ' Export writes the log's tab-separated text unchanged, despite the CSV name.
                Assert.Equal("3/1/2026 10:00" & vbTab & "70.7" & vbTab & "45.0" & vbCrLf, IO.File.ReadAllText(sCsv))
                Run(Sub() Click(f, "btnDelete"), DialogResult.Yes)
                Assert.False(IO.File.Exists(sLog))
                ' After the delete, the grid's first cell shows the empty-log text.
                Assert.Equal("The log is empty.", f.Grid1.Item(0, 0).Value)
                f.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub SettingsCloseWritesTheIniAndTheCaption()
        Run(Sub()
                Dim main = MainWindow()
                Dim f = Shown(Global.Zenlenor.BL2.My.MyProject.Forms.frmSettings)
                ' Index 2 of the second species list is saved as id -3.
                f.cboSpecies2.SelectedIndex = 2
                f.optTempC.Checked = True
                f.chkDew.Checked = False
                Click(f, "btnClose")
                ' Closing writes the INI, sets the program's globals and recaptions the main
                ' window's temperature alarm.
                Assert.Contains("McSp2=-3" & vbCrLf, Ini())
                Assert.Contains("Celsius=1" & vbCrLf, Ini())
                Assert.Contains("Dewpoint=0" & vbCrLf, Ini())
                Assert.Equal({-3, 1, 0}, {nMcSpId2, nCelsius, nDew})
                Assert.Equal("Temperature °C Alarm", main.capTempAlarm.Text)
                ' With no species listed, no combo has a selection, and the ids are kept.
                Dim nCount As Integer = nSpeciesCount
                ' The count is zeroed only while this second form is shown and restored right
                ' after it closes.
                nSpeciesCount = 0
                f = Shown(Global.Zenlenor.BL2.My.MyProject.Forms.frmSettings)
                f.optTempC.Checked = False
                Click(f, "btnClose")
                nSpeciesCount = nCount
                ' Unchecking °C is still saved as 0, while McSp2 keeps -3.
                Assert.Equal({-3, 0}, {nMcSpId2, nCelsius})
                ' The defaults are written back and reloaded so later tests start from them.
                WriteIniSetting("General", "McSp2", "1")
                WriteIniSetting("General", "Celsius", "0")
                WriteIniSetting("General", "Dewpoint", "1")
                ReadIniSettings()
            End Sub)
    End Sub

End Class
