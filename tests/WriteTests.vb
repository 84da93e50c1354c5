''' <summary>
''' Drives the main window against a simulated logger to check the commands that write to the
''' device: starting a new log, resetting alarms and entering storage mode. Each test builds a
''' logger with NewLogger, installs it with WithLogger and opens the window inside Run. Most tests
''' click btnRead first so the form holds the device's settings, then clear dev.Received so only the
''' commands sent by the action under test remain. Messages collects the dialog texts shown, and a
''' DialogResult passed to Run answers the confirmation prompt.
''' </summary>
Public Class WriteTests

    ''' <summary>
    ''' Fills every setting field the first test checks after the write, with temperatures typed in
    ''' Fahrenheit.
    ''' </summary>
    Private Shared Sub TypeSettings(f As frmBL2App)
        f.txtLogDesc.Text = "Kiln 7"
        f.cboInterval.SelectedIndex = 2
        f.txtRhHi.Text = "80" : f.txtRhLo.Text = "20"
        f.txtTempHi.Text = "104" : f.txtTempLo.Text = "32"
        f.txtEmcHi.Text = "18" : f.txtEmcLo.Text = "6"
        f.chkHold.Checked = True : f.chkBeep.Checked = True
    End Sub

    <Fact>
    Public Sub StartNewLogClearsTheLogAndWritesTheSettings()
        Dim dev = NewLogger("PBL3", 40, {21.5, 45})
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      Click(f, "btnRead")
                                      TypeSettings(f)
                                      dev.Received.Clear()
                                      ' Answering No to the confirmation must send nothing to the
                                      ' device.
                                      Run(Sub() Click(f, "btnNewLog"), DialogResult.No)
                                      Assert.Empty(dev.Received)
                                      Run(Sub() Click(f, "btnNewLog"), DialogResult.Yes)
                                      Assert.Equal({"Do you want to clear the device log and start a new one?", "A new log was started."}, Messages)
                                      Assert.Empty(dev.Records)
                                      Assert.Equal("Kiln 7", dev.Description)
                                      Assert.Equal(10, dev.Interval)
                                      ' Limits are stored multiplied by 256, so RH 80 becomes
                                      ' 20480; the typed 104 and 32 arrive as 40 and 0, their
                                      ' Celsius values.
                                      Assert.Equal({80 * 256, 20 * 256, 40 * 256, 0}, {dev.RhHi, dev.RhLo, dev.TempHi, dev.TempLo})
                                      ' Each EMC limit takes two bytes, with the value in the
                                      ' first and 0 in the next.
                                      Assert.Equal({0, &HFF, &H80, 18, 0, 6, 0}, {dev.Mem(Logger.HOLD), dev.Mem(Logger.BEEP), dev.Mem(Logger.STORAGE),
                                                   dev.Mem(Logger.EMC_HI), dev.Mem(Logger.EMC_HI + 1), dev.Mem(Logger.EMC_LO), dev.Mem(Logger.EMC_LO + 1)})
                                      ' The log start must be the current time, with two minutes
                                      ' of slack.
                                      Assert.InRange((Date.Now - dev.LogStart).TotalSeconds, 0, 120)
                                      ' After writing, the form shows the settings again, with
                                      ' temperatures back in Fahrenheit to one decimal.
                                      Assert.Equal({"Kiln 7", "5 minutes", "104.0", "32.0"}, {f.txtLogDesc.Text, f.cboInterval.Text, f.txtTempHi.Text, f.txtTempLo.Text})
                                  End Sub))
    End Sub

    <Fact>
    Public Sub ANonNumericLimitStopsStartNewLogThere()
        Dim dev = NewLogger("PBL2r3", 40, {21.5, 45})
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      Click(f, "btnRead")
                                      f.txtRhHi.Text = "high"
                                      dev.Received.Clear()
                                      Run(Sub() Click(f, "btnNewLog"), DialogResult.Yes)
                                      ' Messages(0) is the confirmation prompt, then the RH
                                      ' high-limit step reports its own error, then the overall
                                      ' failure.
                                      Assert.StartsWith("ERROR: SetRhHi: ", Messages(1))
                                      Assert.StartsWith("ERROR: Starting a new log failed.", Messages(2))
                                      Assert.Equal(3, Messages.Count)
                                      ' SETINT being the last command shows that writing stops at
                                      ' the bad limit.
                                      Assert.StartsWith("SETINT ", dev.Received.Last())
                                  End Sub))
    End Sub

    <Fact>
    Public Sub ResetAlarmsClearsTrippedLatches()
        ' Readings of 60 and 95 trip both alarms, so both alarm labels show after reading.
        Dim dev = NewLogger("PBL2r3fix", 40, {60, 95})
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      Click(f, "btnRead")
                                      Assert.True(f.lblShowRhAlarm.Visible And f.lblShowTempAlarm.Visible)
                                      dev.Received.Clear()
                                      Run(Sub() Click(f, "btnResetAlarms"))
                                      Assert.Equal({"Alarms are reset."}, Messages)
                                      Assert.False(f.lblShowRhAlarm.Visible Or f.lblShowTempAlarm.Visible)
                                      ' A cleared latch byte holds 255.
                                      Assert.Equal({255, 255, 255}, {dev.Mem(Logger.RH_LATCH), dev.Mem(Logger.TEMP_LATCH), dev.Mem(Logger.EMC_LATCH)})
                                      ' Resetting must not read the log again, so the single
                                      ' record stays.
                                      Assert.DoesNotContain(dev.Received, Function(c) c.StartsWith("GETLOG2") Or c.StartsWith("GETLOG " & ChrW(1)))
                                      Assert.Single(dev.Records)
                                  End Sub))
    End Sub

    <Fact>
    Public Sub StorageModeOnlyOnLoggersWithStorage()
        ' Only the model name differs: this logger accepts storage mode, the second refuses it and
        ' gets no SETMEM.
        Dim dev = NewLogger("PBL2r3fix", 40)
        WithLogger(dev, Sub() Run(Sub() Click(MainWindow(), "btnStorage")))
        Assert.Equal(&HFF, dev.Mem(Logger.STORAGE))
        Assert.StartsWith("The device is now in storage mode", Messages.Single())
        dev = NewLogger("PBL2r3", 40)
        WithLogger(dev, Sub() Run(Sub() Click(MainWindow(), "btnStorage")))
        Assert.Equal({"This device does not support storage mode."}, Messages)
        Assert.DoesNotContain(dev.Received, Function(c) c.StartsWith("SETMEM"))
    End Sub

End Class
