''' <summary>
''' Starts the main window with no INI and no DATA folder and checks that it creates both with
''' defaults, then that switches added to the INI change the next start.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartLoadsSettingsSpeciesAndSwitches()
        Dim sIni As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BL2.INI")
        Dim sData As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DATA")
        ' Disposing the default instance makes the next MainWindow call create a new one, whose
        ' startup runs again.
        Run(Sub() MainWindow().Dispose())
        IO.File.Delete(sIni)
        If IO.Directory.Exists(sData) Then IO.Directory.Delete(sData, True)
        Run(Sub()
                Dim f = MainWindow()
                Assert.Equal("Zenlenor BL2 v2024.1.4", f.Text)
                Assert.Equal("Ready!  Click 'Read Device' to begin.", f.txtStatus.Text)
                Assert.True(IO.Directory.Exists(sData))
                Assert.Equal(3, nSpeciesCount)
                ' A missing INI is written anew as these eight lines, every switch at its default.
                Assert.Equal("[General]|Celsius=0|McSp1=1|McSp2=1|McSp3=1|AhGpp=1|Emc=1|Dewpoint=1|",
                             IO.File.ReadAllText(sIni).Replace(vbCrLf, "|"))
                Assert.Equal("Temperature °F Alarm", f.capTempAlarm.Text)
                Assert.False(f.btnFirmware.Visible Or f.btnInitTest.Visible Or f.btnTimingTest.Visible)
                Assert.True(f.txtSn.ReadOnly)

                ' The form is recreated after the edits so its startup reads Firmware, TestMode
                ' and Celsius=1.
                IO.File.AppendAllText(sIni, "Firmware=1" & vbCrLf & "TestMode=1" & vbCrLf)
                WriteIniSetting("General", "Celsius", "1")
                f.Dispose()
                f = MainWindow()
                Assert.Equal("Temperature °C Alarm", f.capTempAlarm.Text)
                Assert.True(f.btnFirmware.Visible And f.btnInitTest.Visible And f.btnTimingTest.Visible)
                Assert.False(f.txtSn.ReadOnly)
                f.Dispose()
                ' Deleting the INI and starting once more leaves the defaults in place for the
                ' tests that follow.
                IO.File.Delete(sIni)
                MainWindow()
            End Sub)
    End Sub

End Class
