''' <summary>
''' Reads loggers of both sensor types through the main window's Read button and checks the fields,
''' the saved log and the status text. It also covers the failures: no logger at all, a port that
''' will not open and an unknown revision. Stamp builds the date and time text the saved log holds
''' from the system's short date and short time formats, so expectations follow the machine's
''' culture.
''' </summary>
Public Class ReadDeviceTests

    Private Shared Function Stamp(t As Date) As String
        Return Format(t, "Short Date") & " " & Format(t, "Short Time")
    End Function

    <Fact>
    Public Sub ReadsSensor40SmallMemoryLoggerAndSavesItsLog()
        Dim dev = NewLogger("PBL2r3", 40, {21.5, 45}, {22, 47.5}, {30, 95})
        dev.Description = "Barn 2"
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      ' Emptying DATA makes the first save here end in -01.
                                      For Each sFile In IO.Directory.GetFiles(IO.Path.Combine(sAppPath, "DATA"))
                                          IO.File.Delete(sFile)
                                      Next
                                      Click(f, "btnRead")
                                      Assert.Empty(Messages)
                                      Assert.Equal("Update complete, read 3 records.", f.txtStatus.Text)
                                      Assert.Equal({"1234", "Barn 2", "90.0", "10.0", "122.0", "14.0"},
                                                   {f.txtSn.Text, f.txtLogDesc.Text, f.txtRhHi.Text, f.txtRhLo.Text, f.txtTempHi.Text, f.txtTempLo.Text})
                                      Assert.True(f.lblShowRhAlarm.Visible)
                                      ' chkBeep and btnStorage stay hidden for revision PBL2r3;
                                      ' the PBL3 test below expects both shown.
                                      Assert.False(f.lblShowTempAlarm.Visible Or f.chkBeep.Visible Or f.btnStorage.Visible)
                                      Dim t0 As New Date(2026, 3, 1, 10, 0, 0)
                                      Assert.Equal(Stamp(t0), f.txtLogStart.Text)
                                      Assert.Equal("SN1234-2026-03-01-10-00-01.txt", f.sLogFile)
                                      ' Temperatures are saved in °F to one decimal: 21.5 * 1.8 +
                                      ' 32 = 70.7, 22 gives 71.6 and 30 gives 86.0; RH keeps its
                                      ' value, and the records are 68 seconds apart.
                                      Assert.Equal(Stamp(t0) & vbTab & "70.7" & vbTab & "45.0" & vbCrLf &
                                                   Stamp(t0.AddSeconds(68)) & vbTab & "71.6" & vbTab & "47.5" & vbCrLf &
                                                   Stamp(t0.AddSeconds(136)) & vbTab & "86.0" & vbTab & "95.0" & vbCrLf,
                                                   IO.File.ReadAllText(f.sLogFilePath))
                                      ' Reading the same log again saves it under the next suffix,
                                      ' leaving the first file in place.
                                      Click(f, "btnRead")
                                      Assert.Equal("SN1234-2026-03-01-10-00-02.txt", f.sLogFile)
                                  End Sub))
    End Sub

    <Fact>
    Public Sub ReadsSensor80On32kLoggerAcrossSkippedBlock256WithSpeciesCorrection()
        Dim records As New List(Of Double())
        ' 255 * 32 + 3 = 8163 records, so the log runs three records into block 257; RH cycles as
        ' k Mod 90 + 0.5.
        For k As Integer = 0 To 255 * 32 + 2
            records.Add({20.5, (k Mod 90) + 0.5, 40, 30, 12.5})
        Next
        Dim dev = NewLogger("PBL3", 80, records.ToArray())
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      ' Species -3 for MC1 applies only to this read;
                                      ' ReadIniSettings loads each write, and the value is set
                                      ' back to 1 for later tests.
                                      WriteIniSetting("General", "McSp1", "-3")
                                      ReadIniSettings()
                                      Click(f, "btnRead")
                                      WriteIniSetting("General", "McSp1", "1")
                                      ReadIniSettings()
                                      Assert.Equal("Update complete, read 8163 records.", f.txtStatus.Text)
                                      Dim sLines() As String = IO.File.ReadAllLines(f.sLogFilePath)
                                      ' Each record gives one line, so the block boundary loses or
                                      ' doubles none. At index 8160 = 255 * 32, 20.5 °C shows as
                                      ' 68.9 °F and RH is 8160 Mod 90 + 0.5 = 60.5 in the last
                                      ' column. The third value, 40, comes out as 7.5 under
                                      ' species -3, while 30 and 12.5 pass unchanged under species
                                      ' 1, and the records are 60 seconds apart.
                                      Assert.Equal(8163, sLines.Length)
                                      ' The first record of block 257, after 255 full blocks.
                                      Assert.Equal(Stamp(New Date(2026, 3, 1, 10, 0, 0).AddSeconds(8160 * 60)) &
                                                   vbTab & "68.9" & vbTab & "7.5" & vbTab & "30.0" & vbTab & "12.5" & vbTab & "60.5", sLines(8160))
                                      ' For revision PBL3 both the beep box and the storage button
                                      ' show.
                                      Assert.True(f.chkBeep.Visible And f.btnStorage.Visible)
                                  End Sub))
    End Sub

    <Fact>
    Public Sub SaysSoWhenNoLoggerIsPluggedIn()
        Run(Sub()
                Click(MainWindow(), "btnRead")
                Assert.Equal({"The BL2 device was not found.  Make sure it is plugged in and try again."}, Messages)
            End Sub)
        ' Registered, but its port does not open.
        WithLogger(NewLogger("PBL2r3", 40), Sub() Run(Sub()
                                                          ' Removing the COM7 file from the current directory
                                                          ' keeps the logger registered while its port fails
                                                          ' to open.
                                                          IO.File.Delete("COM7")
                                                          Dim f = MainWindow()
                                                          Click(f, "btnRead")
                                                          ' The failed open gives exactly one box and leaves
                                                          ' the main window enabled.
                                                          Assert.Single(Messages)
                                                          Assert.True(f.Enabled)
                                                      End Sub))
    End Sub

    <Fact>
    Public Sub WarnsOfAnUnknownRevisionAndReadsWithDefaults()
        Dim dev = NewLogger("PBL9x", 40, {21.5, 45})
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      Click(f, "btnRead")
                                      Assert.StartsWith("WARNING: BL2 device reported unknown version.", Messages.Single())
                                      ' After the warning the read goes on with defaults, and the
                                      ' test expects the P command to have been sent three times.
                                      Assert.Equal(3, dev.Received.Where(Function(c) c = "P" & vbCr).Count())
                                      Assert.Equal("Update complete, read 1 records.", f.txtStatus.Text)
                                  End Sub))
    End Sub

End Class
