' Runs a Windows Forms front end that talks to a data logger over a serial port: it reads the
' logger's settings and stored log, writes new settings and alarm limits, and saves the readings
' as tab-separated text files. Each button handler follows the same pattern: disable the form,
' PortOpen, run a chain of Get/Set commands, PortClose, and re-enable the form. Every command goes
' out through SendBinaryCmd, which flushes the port first, and comes back through
' WaitForBinaryReply; setters succeed only when the device echoes the expected bytes, and getters
' check a fixed prefix and slice fixed positions. Numbers travel as big-endian 16-bit fixed point
' with 8 fractional bits. GetRevision runs first in every chain because it sets the shared flags
' nBeepAndStorage and nMem32k, which select the optional commands, the log block layout and the
' time step. Parsed records fill shared arrays counted by nLogCount, which WriteLogFile and the
' timing test read afterwards.
Option Explicit On

Imports System.IO.Ports
Imports Microsoft.VisualBasic.FileIO

Public Class frmBL2App
    ''' <summary>
    ''' Holds the single character that GetStatusBlock reads from status offset &amp;H80.
    ''' picBattery_Paint picks the gauge from it, and any value other than "5", "3", "2" or "L"
    ''' draws the unknown state, including the initial Nothing.
    ''' </summary>
    Private sBattery As String
    ''' <summary>
    ''' Holds the full path of the last saved log file. SaveLogFile sets it through its ByRef
    ''' parameter, and GetDeviceSettings clears it to "" when no records were read.
    ''' </summary>
    Public sLogFilePath As String
    ''' <summary>
    ''' Holds the bare file name of the last saved log. It has no folder, and btnTimingTest_Click
    ''' builds its own report name from it.
    ''' </summary>
    Public sLogFile As String
    ''' <summary>
    ''' Set to True only while the init-test timer runs. It suppresses the message boxes in
    ''' PortOpen, ClrLog, SetSn and StartNewLog so the unattended loop is not halted by them. Other
    ''' failures still show their boxes.
    ''' </summary>
    Public isInitMode As Boolean = False

    ''' <summary>
    ''' Performs a full read with log download (nGetLog = 1). The port stays open only for this
    ''' exchange, so the next action detects the device again.
    ''' </summary>
    Private Sub btnRead_Click(sender As Object, 
        e As EventArgs) Handles btnRead.Click

        ' Disables the whole form so the user cannot start a second command while this one holds
        ' the port on the UI thread.
        DisableControls()

        If PortOpen() Then
            GetDeviceSettings(1, Nothing)
            PortClose()
        End If

        EnableControls()

    End Sub

    ''' <summary>
    ''' Gets nBeep from GetRevision, and any nonzero value counts as True. The storage button, the
    ''' beep checkbox and the EMC limit captions and fields appear only for devices that support
    ''' those commands. The EMC alarm indicator label is hidden in both branches.
    ''' </summary>
    Private Sub ShowOrHideBeepAndStorage(nBeep As Integer)

        If nBeep Then
            Me.btnStorage.Visible = True
            Me.chkBeep.Visible = True

            Me.lblShowEmcAlarm.Visible = False

            Me.capEmcAlarm.Visible = True
            Me.capEmcHi.Visible = True
            Me.capEmcLo.Visible = True

            Me.txtEmcHi.Visible = True
            Me.txtEmcLo.Visible = True
        Else
            Me.btnStorage.Visible = False
            Me.chkBeep.Visible = False

            Me.lblShowEmcAlarm.Visible = False

            Me.capEmcAlarm.Visible = False
            Me.capEmcHi.Visible = False
            Me.capEmcLo.Visible = False

            Me.txtEmcHi.Visible = False
            Me.txtEmcLo.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Re-enables the form. Refresh repaints at once, because the serial work above ran on the UI
    ''' thread without pumping messages.
    ''' </summary>
    Private Sub EnableControls()

        Me.Enabled = True
        Me.Refresh()

    End Sub

    Private Sub DisableControls()

        Me.Enabled = False
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Refreshes the box immediately so progress text appears during long blocking sequences such
    ''' as the per-block log download.
    ''' </summary>
    Private Sub UpdateStatus(sText As String)

        Me.txtStatus.Text = sText
        Me.txtStatus.Refresh()

    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the chart form closes. Disposing the default instance makes the next
    ''' click build a fresh form.
    ''' </summary>
    Private Sub btnChart_Click(sender As Object, 
        e As EventArgs) Handles btnChart.Click

        frmChart.ShowDialog()
        frmChart.Dispose()

    End Sub

    Private Sub frmBL2App_Load(sender As System.Object, 
            e As System.EventArgs) Handles MyBase.Load

        ' Every data path below resolves against the shared sAppPath: the DATA folder, the species
        ' list and the help PDF.
        sAppPath = Application.StartupPath

        Me.Text = "Zenlenor BL2 v2024.1.4"

        ' Dir returns "" when the folder does not exist. The folder is created here so that
        ' SaveLogFile can write into it later.
        If Dir(sAppPath & "\DATA", FileAttribute.Directory) = "" Then
            MkDir(sAppPath & "\DATA")
        End If

        ' Fills the interval combo first, so its ten entries exist before GetInterval or
        ' SetInterval index them through CalcIntervals. ReadSpeciesFile must run before any log
        ' read, because CorrectMc searches the shared Species table.
        LoadIntervals()

        ReadSpeciesFile()

        ReadIniSettings()

        ' When nCelsius is 0, the display uses Fahrenheit. Values exchanged with the device are
        ' Celsius, and TempToFp, FpToTemp and the log parsers convert only in that case.
        If nCelsius = 0 Then
            Me.capTempAlarm.Text = "Temperature °F Alarm"
        Else
            Me.capTempAlarm.Text = "Temperature °C Alarm"
        End If

        If nFirmware Then btnFirmware.Visible = True

        ' Test mode exposes the init and timing buttons and makes the serial number editable, so
        ' that SetSn can send it.
        If nTestMode Then
            Me.btnInitTest.Visible = True
            Me.btnTimingTest.Visible = True
            Me.txtSn.ReadOnly = False
        End If

        Me.txtStatus.Text = "Ready!  Click 'Read Device' to begin."

    End Sub

    ''' <summary>
    ''' Hides all three alarm indicators. GetStatusBlock calls this first and then shows only the
    ''' indicators whose status bytes are 0.
    ''' </summary>
    Private Sub HideAlarms()

        lblShowRhAlarm.Visible = False
        lblShowTempAlarm.Visible = False
        lblShowEmcAlarm.Visible = False

    End Sub

    Private Sub btnShowLog_Click(sender As Object, 
        e As EventArgs) Handles btnShowLog.Click

        frmTable.ShowDialog()
        frmTable.Dispose()

    End Sub

    ''' <summary>
    ''' Decodes a big-endian signed 16-bit value with 8 fractional bits. Example: bytes &amp;H14
    ''' &amp;H80 are reversed to &amp;H80 &amp;H14, which BitConverter reads as &amp;H1480 = 5248,
    ''' and 5248 / 256 = 20.5. A first byte of &amp;H80 or more gives a negative value; &amp;HFF
    ''' &amp;H00 gives -1.0. Only the first two bytes are used. Array.Reverse works in place, so the
    ''' caller's array is left with those two bytes swapped.
    ''' </summary>
    Private Function FpToDbl(bRaw() As Byte) As Double
        Dim dbl As Double
        Dim n As Integer

        Array.Reverse(bRaw, 0, 2)

        n = BitConverter.ToInt16(bRaw, 0)

        dbl = n / 256

        Return dbl

    End Function

    ''' <summary>
    ''' Encodes a value as big-endian fixed point, the inverse of FpToDbl. The value is clamped to
    ''' ±127 so that times 256 it fits Int16. Example: 20.5 × 256 = 5248 = &amp;H1480, which
    ''' GetBytes returns little-endian as &amp;H80 &amp;H14, and the reverse turns into &amp;H14
    ''' &amp;H80. CType rounds to the nearest whole number, with exact halves going to even.
    ''' </summary>
    Private Function DblToFp(d As Double) As Byte()
        Dim bRaw() As Byte
        Dim n As Int16

        If d < -127 Then d = -127
        If d > 127 Then d = 127
        n = CType(d * 256, Int16)
        bRaw = BitConverter.GetBytes(n)
        Array.Reverse(bRaw, 0, 2)

        DblToFp = bRaw

    End Function

    ''' <summary>
    ''' Decodes a big-endian unsigned 16-bit value, so &amp;HFF &amp;HFF gives 65535 rather than -1.
    ''' Like FpToDbl, it swaps the caller's first two bytes in place.
    ''' </summary>
    Private Function U16ToInt(bRaw() As Byte) As Integer
        Dim n As Integer

        Array.Reverse(bRaw, 0, 2)

        n = BitConverter.ToUInt16(bRaw, 0)

        Return n

    End Function

    ''' <summary>
    ''' Encodes as big-endian unsigned 16-bit. Example: 30 becomes &amp;H00 &amp;H1E. CType throws
    ''' OverflowException outside 0 to 65535; the largest value CalcIntervals produces is 2880.
    ''' </summary>
    Private Function IntToU16(n As Integer) As Byte()
        Dim bRaw() As Byte
        Dim nn As UInt16

        nn = CType(n, UInt16)
        bRaw = BitConverter.GetBytes(nn)
        Array.Reverse(bRaw, 0, 2)

        Return bRaw

    End Function

    ''' <summary>
    ''' Keeps moisture and RH readings within 0 to 99.9, so the "0.0" display never exceeds three
    ''' digits before the point.
    ''' </summary>
    Private Function ClipMc(dMc As Double) As Double

        If dMc > 99.9 Then dMc = 99.9
        If dMc < 0 Then dMc = 0

        Return dMc

    End Function

    Private Function ClipDbl(d As Double, dMin As Double, dMax As Double) As Double

        If d < dMin Then d = dMin
        If d > dMax Then d = dMax

        Return d

    End Function

    ''' <summary>
    ''' Converts RH alarm limits for display. A stored 100.0 shows as 99.9 because of the clip.
    ''' </summary>
    Private Function FpToMc(bData() As Byte) As String
        Dim d As Double

        d = FpToDbl(bData)

        d = ClipMc(d)

        Return Format(d, "0.0")

    End Function

    ''' <summary>
    ''' Parses the device's ten-digit YYMMDDhhmm stamp by position into a local short date and time.
    ''' The year is always taken as 2000 plus YY. CInt throws on non-digit text, such as the "ERROR"
    ''' that GetTime stores on failure.
    ''' </summary>
    Private Function FormatTime(sData As String) As String
        Dim dt As Date
        Dim s As String
        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String
        Dim sHour As String
        Dim sMinute As String

        sYear = Mid(sData, 1, 2)
        sMonth = Mid(sData, 3, 2)
        sDay = Mid(sData, 5, 2)
        sHour = Mid(sData, 7, 2)
        sMinute = Mid(sData, 9, 2)

        dt = New Date(2000 + CInt(sYear), CInt(sMonth), CInt(sDay), CInt(sHour), CInt(sMinute), 0)
        s = Format(dt, "Short Date") & " " & Format(dt, "Short Time")

        Return s

    End Function

    ''' <summary>
    ''' Parses the same YYMMDDhhmm layout as FormatTime but returns the Date, so the log parsers can
    ''' add per-record offsets to it.
    ''' </summary>
    Private Function RawTimeToDate(sData As String) As Date
        Dim dt As Date
        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String
        Dim sHour As String
        Dim sMinute As String

        sYear = Mid(sData, 1, 2)
        sMonth = Mid(sData, 3, 2)
        sDay = Mid(sData, 5, 2)
        sHour = Mid(sData, 7, 2)
        sMinute = Mid(sData, 9, 2)

        dt = New Date(2000 + CInt(sYear), CInt(sMonth), CInt(sDay), CInt(sHour), CInt(sMinute), 0)
        Return dt

    End Function

    ''' <summary>
    ''' Each case paints the box white first and then a coloured bar whose width shows the level.
    ''' Example for an 80-pixel box: "3" fills CInt(60) = 60 pixels, "2" fills 80 \ 2 = 40 and "L"
    ''' fills 80 \ 4 = 20.
    ''' </summary>
    Private Sub picBattery_Paint(sender As Object, 
        e As PaintEventArgs) Handles picBattery.Paint

        Select Case sBattery
            Case "5"
                e.Graphics.FillRectangle(
                    Brushes.White, 0, 0, picBattery.Width, picBattery.Height)

                e.Graphics.FillRectangle(
                    Brushes.Green, 0, 0, picBattery.Width, picBattery.Height)
                CenterText(e.Graphics,
                    "GOOD", New SizeF(picBattery.Width, picBattery.Height))

            Case "3"
                e.Graphics.FillRectangle(
                    Brushes.White, 0, 0, picBattery.Width, picBattery.Height)
                e.Graphics.FillRectangle(
                    Brushes.Green, 0, 0, CInt(picBattery.Width * 0.75), picBattery.Height)

                CenterText(e.Graphics,
                    "OK", New SizeF(picBattery.Width, picBattery.Height))

            Case "2"
                e.Graphics.FillRectangle(
                    Brushes.White, 0, 0, picBattery.Width, picBattery.Height)
                e.Graphics.FillRectangle(
                    Brushes.Yellow, 0, 0, picBattery.Width \ 2, picBattery.Height)

                CenterText(e.Graphics,
                    "LOW", New SizeF(picBattery.Width, picBattery.Height))

            Case "L"
                e.Graphics.FillRectangle(
                    Brushes.White, 0, 0, picBattery.Width, picBattery.Height)
                e.Graphics.FillRectangle(
                    Brushes.Red, 0, 0, picBattery.Width \ 4, picBattery.Height)

                CenterText(e.Graphics,
                    "REPLACE", New SizeF(picBattery.Width, picBattery.Height))

            Case Else
                e.Graphics.FillRectangle(
                    Brushes.White, 0, 0, picBattery.Width, picBattery.Height)

                CenterText(e.Graphics,
                    "? ? ?", New SizeF(picBattery.Width, picBattery.Height))

        End Select

    End Sub

    ''' <summary>
    ''' Measures the string in a bold 10-point font and offsets it by half the spare space on each
    ''' axis. Text wider than the box gets a negative x and is clipped equally on both sides. The
    ''' font is created on each call and disposed after drawing.
    ''' </summary>
    Private Sub CenterText(
        ByRef g As Graphics,
         sText As String, boxSize As SizeF)

        Dim font As New Font("Arial", 10, FontStyle.Bold)
        Dim textSize As New SizeF

        textSize = g.MeasureString(sText, font)

        ' Calculate the position to center the text within the box
        Dim x As Single = (boxSize.Width - textSize.Width) / 2
        Dim y As Single = (boxSize.Height - textSize.Height) / 2

        ' Draw the text
        g.DrawString(sText, font, Brushes.Black, x, y)
        font.Dispose()

    End Sub

    ''' <summary>
    ''' The ten labels must stay index-for-index aligned with n(0) to n(9) in CalcIntervals. Both
    ''' SetInterval and GetInterval rely on that alignment. The previous selection is kept across
    ''' the refill, and -1 (nothing selected) becomes 0.
    ''' </summary>
    Private Sub LoadIntervals()
        Dim nIndex As Integer

        nIndex = Me.cboInterval.SelectedIndex
        If nIndex < 0 Then nIndex = 0
        Me.cboInterval.Items.Clear()

        Me.cboInterval.Items.Add("30 seconds")
        Me.cboInterval.Items.Add("1 minute")
        Me.cboInterval.Items.Add("5 minutes")
        Me.cboInterval.Items.Add("15 minutes")
        Me.cboInterval.Items.Add("30 minutes")
        Me.cboInterval.Items.Add("1 hour")
        Me.cboInterval.Items.Add("3 hours")
        Me.cboInterval.Items.Add("6 hours")
        Me.cboInterval.Items.Add("12 hours")
        Me.cboInterval.Items.Add("24 hours")

        Me.cboInterval.SelectedIndex = nIndex

    End Sub

    ''' <summary>
    ''' Returns the interval value the device stores, counted in units of nSeconds. Example with a
    ''' 30-second cycle: index 2 gives 300 / 30 = 10. With a 34-second cycle it gives 300 / 34 =
    ''' 8.82, which is rounded to 9 when stored into the Integer array, and index 9 gives 2541. An
    ''' index outside 0 to 9 throws.
    ''' </summary>
    Private Function CalcIntervals(nIndex As Integer) As Integer
        Dim nSeconds As Integer
        Dim nInterval As Integer
        Dim n(9) As Integer

        ' Reads nBeepAndStorage, which GetRevision sets, so a revision query must come first.
        ' GetDeviceSettings uses the same 30 or 34 as the seconds per unit when timing records.
        If nBeepAndStorage Then
            nSeconds = 30
        Else
            nSeconds = 34
        End If

        ' The first two entries are fixed at 1 and 2 units, whatever the cycle length.
        n(0) = 1
        n(1) = 2
        n(2) = 300 / nSeconds    '5 minutes
        n(3) = 900 / nSeconds
        n(4) = 1800 / nSeconds
        n(5) = 3600 / nSeconds
        n(6) = 10800 / nSeconds
        n(7) = 21600 / nSeconds
        n(8) = 43200 / nSeconds
        n(9) = 86400 / nSeconds

        nInterval = n(nIndex)

        Return nInterval

    End Function

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Close()
    End Sub

    Private Sub btnNewLog_Click(sender As Object, e As EventArgs) Handles btnNewLog.Click
        Dim nResponse As Integer

        ' DefaultButton2 makes "No" the default, so pressing Enter does not clear the device log.
        nResponse = MsgBox("Do you want to clear the device log and start a new one?",
             MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Confirm")

        If Not nResponse = vbYes Then Return

        DisableControls()

        If PortOpen() Then
            StartNewLog()
            PortClose()
        End If

        EnableControls()

    End Sub


    ''' <summary>
    ''' Rewrites the alarm limits and latch mode from the form and, on supported devices, clears the
    ''' stored alarm latches. The log itself is left alone.
    ''' </summary>
    Private Sub btnResetAlarms_Click(sender As Object, e As EventArgs) _
        Handles btnResetAlarms.Click

        DisableControls()

        If PortOpen() Then
            ResetAlarms()
            PortClose()
        End If

        EnableControls()

    End Sub

    ''' <summary>
    ''' Clears the device log and rewrites every setting from the form. Each step runs only while
    ''' nRet is still 0, so the first failure skips the rest and nRet ends as that step's failure
    ''' count. The clock is set right after the clear, from the PC's current time.
    ''' </summary>
    Private Function StartNewLog() As Integer
        Dim nRet As Integer = 0

        Try

            nRet = GetRevision(nBeepAndStorage, nMem32k)

            If nRet = 0 Then nRet += ClrLog()
            If nRet = 0 Then nRet += SetTime()
            If nRet = 0 Then nRet += SetDesc()
            If nRet = 0 Then nRet += SetInterval()
            If nRet = 0 Then nRet += SetRhHi()
            If nRet = 0 Then nRet += SetRhLo()
            If nRet = 0 Then nRet += SetTempHi()
            If nRet = 0 Then nRet += SetTempLo()
            If nRet = 0 Then nRet += SetLatch()

            ' These three steps run only on devices that GetRevision flagged for beep and storage.
            ' SetStorage(False) sends the value &H80 rather than the &HFF that StorageMode uses.
            If nBeepAndStorage Then
                If nRet = 0 Then nRet += SetEmcAlarmLimits()
                If nRet = 0 Then nRet += SetBeep()
                If nRet = 0 Then nRet += SetStorage(False)
            End If

            If nRet = 0 Then
                ' Re-reads all settings and the log (nGetLog = 1) so that the form shows what the
                ' device now holds.
                nRet += GetDeviceSettings(1, Nothing)

            End If

            ' During the init test no box is shown, and Timer1_Tick reports the returned value
            ' instead.
            If Not isInitMode Then
                If nRet = 0 Then
                    MsgBox("A new log was started.",
                        MsgBoxStyle.Information, "SUCCESS")
                Else
                    MsgBox("ERROR: Starting a new log failed. " & Format(nRet, ""),
                        MsgBoxStyle.Critical, Nothing)
                End If
            End If

            Return nRet

        Catch
            ' Any exception adds 1, so callers that test for 0 see a failure.
            MsgBox("ERROR: StartNewLog: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)
            nRet += 1

            Return nRet

        End Try

    End Function

    ''' <summary>
    ''' Sends the storage value &amp;HFF through SetStorage(True). A device without that support
    ''' returns 0 after an information box, so the caller treats it as success.
    ''' </summary>
    Private Function StorageMode() As Integer
        Dim nRet As Integer = 0

        Try

            nRet = GetRevision(nBeepAndStorage, nMem32k)

            If nRet = 0 Then
                If nBeepAndStorage Then
                    nRet += SetStorage(True)
                Else
                    MsgBox("This device does not support storage mode.",
                        MsgBoxStyle.Information, Nothing)

                    Return nRet
                End If
            End If

            Return nRet

        Catch
            MsgBox("ERROR: StorageMode: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)
            nRet += 1

            Return nRet

        End Try

    End Function

    Private Function ResetAlarms() As Integer
        Dim nRet As Integer = 0

        Try

            ' The revision query runs first, so nBeepAndStorage is current before the optional
            ' steps below.
            nRet = GetRevision(nBeepAndStorage, nMem32k)

            If nRet = 0 Then nRet += SetRhHi()
            If nRet = 0 Then nRet += SetRhLo()
            If nRet = 0 Then nRet += SetTempHi()
            If nRet = 0 Then nRet += SetTempLo()
            If nRet = 0 Then nRet += SetLatch()

            If nBeepAndStorage Then
                If nRet = 0 Then nRet += SetEmcAlarmLimits()
                If nRet = 0 Then nRet += SetBeep()
                If nRet = 0 Then nRet += ResetAlarmLatches()

            End If

            ' Re-reads the settings without the log (nGetLog = 0), so that the status indicators
            ' refresh quickly.
            If nRet = 0 Then nRet += GetDeviceSettings(0)

            If nRet = 0 Then
                MsgBox("Alarms are reset.",
                  MsgBoxStyle.Information, "SUCCESS")

                UpdateStatus("Alarms are reset.")
            Else
                MsgBox("ERROR: Resetting alarms failed. " & Format(nRet, ""),
                    MsgBoxStyle.Critical, Nothing)
            End If

            Return nRet

        Catch
            MsgBox("ERROR: ResetAlarms: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)
            nRet += 1

            Return nRet

        End Try

    End Function

    ''' <summary>
    ''' SetMsgText succeeds when the reply begins with the command echoed back with CRLF in place of
    ''' CR.
    ''' </summary>
    Private Function ClrLog() As Integer

        Try
            UpdateStatus("Clearing the Device Log")

            If SetMsgText("CLRLOG" & vbCr, "CLRLOG" & vbCrLf) = 0 Then Return 0

            If Not isInitMode Then
                MsgBox("ERROR: Clearing Device Log Failed!",
                MsgBoxStyle.OkOnly, Nothing)
            End If

            Return 1

        Catch
            MsgBox("ERROR: ClrLog: " & Err.Description,
              MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' The text box is rewritten with the parsed number before the range check, or with -1 when the
    ''' text is not an integer. A value outside 0 to 9999 returns 1 without any message box.
    ''' </summary>
    Private Function SetSn() As Integer
        Dim sCmd As String
        Dim nSn As Integer = -1

        Try
            UpdateStatus("Setting Serial Number")

            If Not Integer.TryParse(Trim(txtSn.Text), nSn) Then nSn = -1
            txtSn.Text = Format(nSn, "")
            If nSn < 0 Or nSn > 9999 Then Return 1

            sCmd = "SETSN " & Format(nSn, "")

            If SetMsgText(sCmd & vbCr, sCmd & vbCrLf) = 0 Then Return 0

            If Not isInitMode Then
                MsgBox("ERROR: Setting Serial Number Failed!",
                   MsgBoxStyle.OkOnly, Nothing)
            End If

            Return 1

        Catch
            MsgBox("ERROR: SetSn: " & Err.Description,
                      MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Builds "SETTIME YYMMDDhhmm" from the PC's local clock. Seconds are dropped. This is the same
    ''' layout that GetTime, FormatTime, RawTimeToDate and FormatTimeFileNameSafe parse by position.
    ''' </summary>
    Private Function SetTime() As Integer
        Dim dt As Date
        Dim sCmd As String

        Try
            UpdateStatus("Setting Time Stamp")

            dt = Now

            sCmd = Format(Year(dt), "")
            ' Keeps the last two digits of the four-digit year.
            sCmd = Strings.Right(sCmd, 2)
            sCmd = sCmd & Format(Month(dt), "00")
            sCmd = sCmd & Format(dt.Day, "00")
            sCmd = sCmd & Format(Hour(dt), "00")
            sCmd = sCmd & Format(Minute(dt), "00")

            sCmd = "SETTIME " & sCmd

            If SetMsgText(sCmd & vbCr, sCmd & vbCrLf) = 0 Then Return 0

            MsgBox("ERROR: Setting Time Stamp Failed!",
               MsgBoxStyle.OkOnly, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetTime: " & Err.Description,
              MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Sends the description padded or truncated to exactly 32 characters. GetDesc later reads
    ''' those 32 characters from position 9 and trims them, so trailing spaces do not survive the
    ''' round trip.
    ''' </summary>
    Private Function SetDesc() As Integer
        Dim sCmd As String
        Dim nLen As Integer

        Try
            UpdateStatus("Setting Description")

            sCmd = Trim(txtLogDesc.Text)
            nLen = Len(sCmd)

            If nLen < 32 Then sCmd = sCmd & Space(32 - nLen)
            If nLen > 32 Then sCmd = Strings.Left(sCmd, 32)

            sCmd = "SETDESC " & sCmd

            If SetMsgText(sCmd & vbCr, sCmd & vbCrLf) = 0 Then Return 0

            MsgBox("ERROR: Setting Description Failed!",
               MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetDesc: " & Err.Description,
              MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Sent as raw bytes because the interval bytes can be 0 or above 127, which the ASCII text
    ''' path would not carry unchanged.
    ''' </summary>
    Private Function SetInterval() As Integer
        Dim bInterval() As Byte
        Dim bCmd() As Byte
        Dim bExpect() As Byte

        Try
            UpdateStatus("Setting Interval")

            bInterval = IntToU16(CalcIntervals(cboInterval.SelectedIndex))

            ' "SETINT " is 7 bytes, two placeholders sit at 7 and 8, and CR is at 9, for 10 bytes.
            ' The expected echo is the same 9 bytes followed by CRLF CRLF, 13 bytes, with the
            ' interval copied into both.
            bCmd = System.Text.Encoding.ASCII.GetBytes("SETINT " & vbNullChar & vbNullChar & vbCr)
            Array.Copy(bInterval, 0, bCmd, 7, 2)

            bExpect = System.Text.Encoding.ASCII.GetBytes("SETINT " & vbNullChar & vbNullChar & vbCrLf & vbCrLf)
            Array.Copy(bInterval, 0, bExpect, 7, 2)

            If SetMsgBinary(bCmd, bExpect) = 0 Then Return 0

            MsgBox("ERROR: Setting Interval Failed!",
               MsgBoxStyle.OkOnly, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetInterval: " & Err.Description,
              MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    Private Function SetTempHi() As Integer
        Dim bCmd() As Byte
        Dim bTemp() As Byte
        Dim bExpect() As Byte

        Try
            UpdateStatus("Setting Temp High Alarm")
            ' TempToFp converts from display units. CDbl throws on non-numeric text, and the Catch
            ' turns that into a failure of 1.
            bTemp = TempToFp(txtTempHi.Text)

            bCmd = System.Text.Encoding.ASCII.GetBytes("SETTEMPHI " & vbNullChar & vbNullChar & vbCr)
            ' "SETTEMPHI " fills indices 0 to 9, so the two fixed-point bytes go to 10 and 11 in
            ' both the command and the expected echo.
            Array.Copy(bTemp, 0, bCmd, 10, 2)

            bExpect = System.Text.Encoding.ASCII.GetBytes("SETTEMPHI " & vbNullChar & vbNullChar & vbCrLf & vbCrLf)
            Array.Copy(bTemp, 0, bExpect, 10, 2)

            If SetMsgBinary(bCmd, bExpect) = 0 Then Return 0

            MsgBox("ERROR: Setting Temp High Alarm Failed!",
              MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetTempHi: " & Err.Description,
           MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    Private Function SetTempLo() As Integer
        Dim bCmd() As Byte
        Dim bTemp() As Byte
        Dim bExpect() As Byte

        Try
            UpdateStatus("Setting Temp Low Alarm")

            bTemp = TempToFp(txtTempLo.Text)

            bCmd = System.Text.Encoding.ASCII.GetBytes("SETTEMPLO " & vbNullChar & vbNullChar & vbCr)
            Array.Copy(bTemp, 0, bCmd, 10, 2)

            bExpect = System.Text.Encoding.ASCII.GetBytes("SETTEMPLO " & vbNullChar & vbNullChar & vbCrLf & vbCrLf)
            Array.Copy(bTemp, 0, bExpect, 10, 2)

            If SetMsgBinary(bCmd, bExpect) = 0 Then Return 0

            MsgBox("ERROR: Setting Temp Low Alarm Failed!",
               MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetTempLo: " & Err.Description,
               MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try
    End Function

    ''' <summary>
    ''' Turns display text into device bytes. Example with nCelsius = 0: 212 °F becomes (212 - 32) /
    ''' 1.8 = 100, which × 256 = 25600 = &amp;H6400 and is sent as &amp;H64 &amp;H00. The ±127 clamp
    ''' matches the range DblToFp accepts.
    ''' </summary>
    Private Function TempToFp(sTemp As String) As Byte()
        Dim dTemp As Double
        Dim bTemp() As Byte

        dTemp = CDbl(sTemp)

        If nCelsius = 0 Then
            dTemp = (dTemp - 32) / 1.8
        End If

        dTemp = ClipDbl(dTemp, -127, 127)
        bTemp = DblToFp(dTemp)

        Return bTemp

    End Function

    Private Function SetRhHi() As Integer
        Dim bCmd() As Byte
        Dim bRh() As Byte
        Dim bExpect() As Byte
        Dim DblRhHi As Double

        Try
            UpdateStatus("Setting RH High Alarm")
            DblRhHi = CDbl(txtRhHi.Text)
            ' The RH limit gets only the ±127 clamp inside DblToFp. No 0 to 100 range is applied
            ' here.
            bRh = DblToFp(DblRhHi)

            bCmd = System.Text.Encoding.ASCII.GetBytes("SETRHHI " & vbNullChar & vbNullChar & vbCr)
            ' "SETRHHI " is 8 characters, so the value bytes land at indices 8 and 9.
            Array.Copy(bRh, 0, bCmd, 8, 2)

            bExpect = System.Text.Encoding.ASCII.GetBytes("SETRHHI " & vbNullChar & vbNullChar & vbCrLf & vbCrLf)
            Array.Copy(bRh, 0, bExpect, 8, 2)

            If SetMsgBinary(bCmd, bExpect) = 0 Then Return 0

            MsgBox("ERROR: Setting RH High Alarm Failed!",
              MsgBoxStyle.OkOnly, Nothing)

            Return 1

        Catch

            MsgBox("ERROR: SetRhHi: " & Err.Description,
             MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    Private Function SetRhLo() As Integer
        Dim bCmd() As Byte
        Dim bRh() As Byte
        Dim bExpect() As Byte
        Dim DblRhLo As Double

        Try
            UpdateStatus("Setting RH Low Alarm")
            DblRhLo = CDbl(txtRhLo.Text)
            bRh = DblToFp(DblRhLo)

            bCmd = System.Text.Encoding.ASCII.GetBytes("SETRHLO " & vbNullChar & vbNullChar & vbCr)
            Array.Copy(bRh, 0, bCmd, 8, 2)

            bExpect = System.Text.Encoding.ASCII.GetBytes("SETRHLO " & vbNullChar & vbNullChar & vbCrLf & vbCrLf)
            Array.Copy(bRh, 0, bExpect, 8, 2)

            If SetMsgBinary(bCmd, bExpect) = 0 Then Return 0

            MsgBox("ERROR: Setting RH Low Alarm Failed!",
              MsgBoxStyle.OkOnly, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetRhLo: " & Err.Description,
              MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    Private Function SetLatch() As Integer
        Dim sCmd As String

        Try
            UpdateStatus("Setting Alarm Hold Latch")

            ' A checked hold box sends "SETLEDLA". GetStatusBlock later shows the box checked when
            ' status byte &H3C is 0.
            If chkHold.Checked Then
                sCmd = "SETLEDLA"
            Else
                sCmd = "SETLEDME"
            End If

            If SetMsgText(sCmd & vbCr, sCmd & vbCrLf) = 0 Then Return 0

            MsgBox("ERROR: Setting Alarm Hold Latch failed.",
                MsgBoxStyle.OkOnly, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetLatch: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Writes &amp;HFF (beep on) or &amp;H00 to device memory address &amp;H3D through SetMemCmd.
    ''' GetStatusBlock treats &amp;HFF at status offset &amp;H3E as beep on.
    ''' </summary>
    Private Function SetBeep() As Integer
        Dim bCmd As Byte
        Dim nRet As Integer

        Try
            UpdateStatus("Setting Alarm Beep")

            If chkBeep.Checked Then
                bCmd = &HFF
            Else
                bCmd = &H0
            End If

            nRet = SetMemCmd(&H3D, bCmd)

            If nRet = 0 Then Return 0

            MsgBox("ERROR: Setting Alarm Beep Failed!",
                MsgBoxStyle.OkOnly, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: SetBeep: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Writes to memory address &amp;H3C: &amp;HFF when fOff is True, which puts the device into
    ''' storage mode, and &amp;H80 otherwise. The status text shows "True" or "False".
    ''' </summary>
    Private Function SetStorage(fOff As Boolean) As Integer
        Dim bCmd As Byte
        Dim nRet As Integer

        Try
            UpdateStatus("Setting Storage Mode " & Format(fOff.ToString, ""))

            If fOff Then
                bCmd = &HFF
            Else
                bCmd = &H80
            End If

            nRet = SetMemCmd(&H3C, bCmd)

            If nRet = 0 Then
                If fOff Then
                    Dim sMsg As String

                    sMsg = "The device is now in storage mode to save battery power."
                    sMsg = sMsg & vbCr & "Inserting a sensor plug will wake the device and logging will continue."

                    MsgBox(sMsg, MsgBoxStyle.Information, Nothing)
                End If

                Return 0
            End If

            MsgBox("ERROR: Setting Storage Mode failed!",
                MsgBoxStyle.Critical, Nothing)
            Return 1

        Catch
            MsgBox("ERROR: SetStorage: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Five memory writes run without stopping at the first failure, so nRet counts failed writes
    ''' from 0 to 5. DblToFp returns big-endian bytes, so bb(0) is the integer part and bb(1) the
    ''' fraction. The high limit goes to &amp;H45 and &amp;H46, and the low limit to &amp;H47 and
    ''' &amp;H48.
    ''' </summary>
    Private Function SetEmcAlarmLimits() As Integer
        Dim bb() As Byte
        Dim nRet As Integer
        Dim d As Double

        Try
            UpdateStatus("Setting EMC Alarm Limits")

            nRet = SetMemCmd(&H44, 80)       ' enable EMC alarm

            d = CDbl(Me.txtEmcHi.Text)
            bb = DblToFp(d)
            nRet += SetMemCmd(&H45, bb(0))
            nRet += SetMemCmd(&H46, bb(1))

            d = CDbl(Me.txtEmcLo.Text)
            bb = DblToFp(d)
            nRet += SetMemCmd(&H47, bb(0))
            nRet += SetMemCmd(&H48, bb(1))

            If nRet > 0 Then
                MsgBox("ERROR: Setting EMC Alarm Limits failed!",
                    MsgBoxStyle.Critical, Nothing)
            End If

            Return nRet

        Catch
            MsgBox("ERROR: SetEmcAlarmLimits: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return nRet + 1

        End Try

    End Function

    ''' <summary>
    ''' Writes 255 to three memory addresses and returns the number of failed writes. A refused
    ''' write shows no box here; only an exception does.
    ''' </summary>
    Private Function ResetAlarmLatches() As Integer
        Dim nRet As Integer

        Try
            UpdateStatus("Resetting Alarm Latches")

            nRet = SetMemCmd(&H39, 255)
            nRet += SetMemCmd(&H3A, 255)
            nRet += SetMemCmd(&H63, 255)

            Return nRet

        Catch
            MsgBox("ERROR: ResetAlarmLatches: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return nRet + 1

        End Try

    End Function

    ''' <summary>
    ''' Writes one byte to device memory and checks that the device echoes the command.
    ''' </summary>
    Private Function SetMemCmd(bAddr As Byte, bData As Byte) As Integer

        '   CMD addr < data CR
        '   CMD addr < data CR LF

        '0123456789ABC= 13 chars

        Dim bCmd() As Byte
        Dim bExpect() As Byte

        Try
            ' After the two overwrites, the 13 bytes are "SETMEM ", 0, 0, the address at index 9
            ' (replacing the '<'), a space, the data byte at index 11, and CR. The expected echo
            ' carries the same bytes followed by CRLF CRLF.
            bCmd = System.Text.Encoding.ASCII.GetBytes("SETMEM " & vbNullChar & vbNullChar & "< " & vbNullChar & vbCr)
            bCmd(9) = bAddr
            bCmd(11) = bData
            bExpect = System.Text.Encoding.ASCII.GetBytes("SETMEM " & vbNullChar & vbNullChar & "< " & vbNullChar & vbCrLf & vbCrLf)
            bExpect(9) = bAddr
            bExpect(11) = bData
            Return SetMsgBinary(bCmd, bExpect)

        Catch
            MsgBox("ERROR: SetMemCmd: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Treats a as the expected bytes and compares it as a prefix of b. A longer b still matches,
    ''' and a shorter b returns False. A Nothing argument throws inside the Try and ends up as a box
    ''' and False.
    ''' </summary>
    Private Function IsByteArrayEqual(a() As Byte, b() As Byte) As Boolean
        Dim i As Integer = 0

        Try
            If a.Length > b.Length Then Return False

            For i = 0 To a.Length - 1
                If Not (a(i) = b(i)) Then
                    Return False
                End If
            Next

            Return True

        Catch ex As Exception
            MsgBox("ERROR: IsByteArrayEqual: " & ex.Message,
                MsgBoxStyle.Critical, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The check runs after adding 1, so the box accepts entries 0 to 9998. The value is only
    ''' checked and txtSn is not changed. Each click toggles the test loop, and isInitMode follows
    ''' the timer state.
    ''' </summary>
    Private Sub btnInitTest_Click(sender As Object, e As EventArgs) Handles btnInitTest.Click
        Dim nSn As Integer

        If Integer.TryParse(Me.txtSn.Text, nSn) Then
            nSn += 1
        Else
            nSn = -1
        End If

        If nSn < 1 Or nSn > 9999 Then
            MsgBox("Enter a serial number 1-9999 first!", MsgBoxStyle.Critical, Nothing)

        Else
            Timer1.Interval = 100
            Timer1.Enabled = Not Timer1.Enabled
            isInitMode = Timer1.Enabled

            If Timer1.Enabled Then
                Me.btnInitTest.Text = "Init Test ON"
            Else
                Me.btnInitTest.Text = "Init Test OFF"
            End If

        End If

    End Sub

    Private Function GetBlock2() As Boolean

        Return False

    End Function

    Private Function GetVersion() As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Fills the form from the device and, when nGetLog is nonzero, downloads and saves the log. It
    ''' returns the number of communication errors, and 0 means success. Omitted Optional ByRef
    ''' arguments bind to temporaries, so callers that pass Nothing simply discard nInterval and
    ''' nCycle.
    ''' </summary>
    Private Function GetDeviceSettings(
        nGetLog As Integer,
        Optional ByRef nInterval As Integer = Nothing,
        Optional ByRef nCycle As Integer = Nothing) As Integer

        Dim sLogSn As String
        Dim sLogTime As String
        Dim nCommErr As Integer = 0
        Dim nLargeMemory As Integer
        Dim dNow As Date

        Try
            sLogSn = ""
            sLogTime = ""

            dNow = Now

            ' The revision query must come first, because it sets nBeepAndStorage and nMem32k,
            ' which the interval math, the cycle length and the block layout below depend on.
            nCommErr = GetRevision(nBeepAndStorage, nMem32k)

            ' GetStatusBlock fills nLargeMemory and the shared nSensorType that choose the log
            ' parser. As in the other chains, each later query runs only while no error has
            ' occurred.
            If nCommErr = 0 Then nCommErr += GetStatusBlock(nLargeMemory, nSensorType)
            If nCommErr = 0 Then nCommErr += GetSn(sLogSn)
            If nCommErr = 0 Then nCommErr += GetTime(sLogTime)
            If nCommErr = 0 Then nCommErr += GetDesc()
            If nCommErr = 0 Then nCommErr += GetInterval(nInterval)
            If nCommErr = 0 Then nCommErr += GetTempHi()
            If nCommErr = 0 Then nCommErr += GetTempLo()
            If nCommErr = 0 Then nCommErr += GetRhHi()
            If nCommErr = 0 Then nCommErr += GetRhLo()

            ' nCycle is the number of seconds per device interval unit, matching CalcIntervals.
            ' Example: an interval of 10 units × 30 s = 300 s between records.
            If nCommErr = 0 And nGetLog <> 0 Then
                If nBeepAndStorage Then
                    nCycle = 30
                Else
                    nCycle = 34
                End If

                Dim bData() As Byte = {}
                ' Only these two sensor types have a log parser. Any other type reports no
                ' records, so no file is written.
                If nSensorType = SENSOR_TRACKER Or nSensorType = SENSOR_BLUEPEG Then
                    nCommErr += GetBluePegLog(nLogCount, bData, nMem32k, nLargeMemory, sLogTime,
                        nInterval, nCycle, nSensorType)
                Else
                    nLogCount = 0
                End If

                ' A file is saved only when records exist. Otherwise the names are cleared, so the
                ' timing report does not reuse an earlier file name.
                If nLogCount > 0 Then
                    SaveLogFile(sLogSn, sLogTime, sLogFilePath, sLogFile)
                    ' Logs the seconds elapsed since the read began, for timing.
                    Debug.Print("SaveLogFile = " & Format(DateDiff("s", dNow, Now), "0.0") & "s")
                Else
                    sLogFilePath = ""
                    sLogFile = ""
                End If

                If nLogCount < 1 Then
                    UpdateStatus("No log data / Sensor not yet found")
                Else
                    UpdateStatus("Update complete, read " & Format(nLogCount, "") & " records.")
                End If
            End If

            ' Any nonzero count, from a failed query or a failed log block, shows the error text.
            If nCommErr Then
                UpdateStatus("Communication Error!  Please try again.")
            End If

            Return nCommErr

        Catch
            MsgBox("ERROR: GetDeviceSettings: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return nCommErr + 1
        End Try

    End Function

    ''' <summary>
    ''' Identifies the firmware from the reply prefix and sets the two capability flags, which the
    ''' callers pass in as the shared nBeepAndStorage and nMem32k. It returns 0 once a prefix is
    ''' recognised or defaults are applied.
    ''' </summary>
    Private Function GetRevision(ByRef nBeep As Integer, ByRef nMem32k As Integer) As Integer
        Dim sReply As String = ""
        Dim bBadCmd As Integer
        Dim nExpected As Integer
        Dim nBadCmd As Integer = 0

        Try
            UpdateStatus("Getting Revision")

            Do
                nExpected = 24

                Debug.Print("Getting revision")
                Debug.Print("Expecting " & Format(nExpected, "") & " characters")

                Dim sCmd As String = "P" & vbCr
                SendTextCmd(sCmd)
                ' Reads 24 bytes or whatever arrives before the 2-second timeout. Only the prefix
                ' of the reply is examined.
                sReply = WaitForTextReply(nExpected)

                Debug.Print("Received " & Format(Len(sReply), "") & " characters")
                Debug.Print("Received <BEGIN>" & sReply & "<END>")

                ' The order matters: "PBL2r3" is also a prefix of "PBL2r3fix", so the longer
                ' prefix must be tested before it.
                If sReply.StartsWith("PBL3") Then
                    nBeep = 1
                    nMem32k = 1
                    bBadCmd = 0
                ElseIf sReply.StartsWith("PBL2r3fix") Then
                    nBeep = 1
                    nMem32k = 0
                    bBadCmd = 0
                ElseIf sReply.StartsWith("PBL2r3") Then
                    nBeep = 0
                    nMem32k = 0
                    bBadCmd = 0
                Else
                    nBeep = 0
                    nMem32k = 0
                    bBadCmd = 1
                End If

                ' Counts attempts. After the third unrecognised reply, both flags are set to 1 and
                ' bBadCmd is cleared, so the loop ends and the caller proceeds with a warning
                ' rather than an error.
                nBadCmd += 1
                If bBadCmd Then
                    If nBadCmd >= 3 Then
                        nBeep = 1
                        nMem32k = 1
                        bBadCmd = 0

                        MsgBox("WARNING: BL2 device reported unknown version.  Using defaults.  Please contact Zenlenor USA." &
                            vbCr & vbCr & "<" & sReply & ">", MsgBoxStyle.Critical, Nothing)
                    End If
                End If
            Loop While bBadCmd <> 0 And nBadCmd < 3

            Debug.Print("nBeep = " & Format(nBeep, "") & ", nMem32k = " & Format(nMem32k, ""))

            ' Updates the visible controls on every call, so the form always matches the last
            ' device queried.
            ShowOrHideBeepAndStorage(nBeep)

            Return bBadCmd

        Catch
            MsgBox("ERROR: GetRevision: " & Err.Description & vbCr & vbCr & "<" & sReply & ">",
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' The reply is 12 bytes: "GETSN ", a four-character serial and CRLF. On failure "ERROR" goes
    ''' into both the box and sLogSn. Because SaveLogFile builds the file name from sLogSn, it is
    ''' only reached when this step succeeds.
    ''' </summary>
    Private Function GetSn(ByRef sLogSn As String) As Integer

        Try
            UpdateStatus("Getting Serial Number")

            Dim nExpected As Integer = 12
            Debug.Print("Getting serial number")
            Debug.Print("Expecting " & Format(nExpected, "") & " characters")

            Dim sCmd As String = "GETSN" & vbCr
            SendTextCmd(sCmd)
            Dim sReply As String = WaitForTextReply(nExpected)

            Debug.Print("Received " & Format(Len(sReply), "") & " characters")

            If Strings.Left(sReply, 6) = "GETSN " Then
                sLogSn = Trim(Mid(sReply, 7, 4))
                txtSn.Text = sLogSn

                Return 0
            End If

            sLogSn = "ERROR"
            txtSn.Text = sLogSn

            Return 1

        Catch
            MsgBox("ERROR: GetSn: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            sLogSn = "ERROR"
            txtSn.Text = sLogSn

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' The reply is 20 bytes: "GETTIME ", the ten-digit YYMMDDhhmm stamp and CRLF. The raw stamp is
    ''' kept for the file name and for computing each record's time.
    ''' </summary>
    Private Function GetTime(ByRef sLogTime As String) As Integer

        Try
            UpdateStatus("Getting Time Stamp")

            Dim nExpected As Integer = 20
            Debug.Print("Getting time stamp")
            Debug.Print("Expecting " & Format(nExpected, "") & " characters")

            Dim sCmd As String = "GETTIME" & vbCr
            SendTextCmd(sCmd)
            Dim sReply As String = WaitForTextReply(nExpected)

            Debug.Print("Received " & Format(Len(sReply), "") & " characters")

            If Strings.Left(sReply, 8) = "GETTIME " Then
                sLogTime = Mid(sReply, 9, 10)
                txtLogStart.Text = FormatTime(sLogTime)

                Return 0
            End If

            MsgBox("ERROR: Getting Time Stamp Failed!",
                MsgBoxStyle.Critical, Nothing)

            sLogTime = "ERROR"
            txtLogStart.Text = sLogTime

            Return 1

        Catch
            MsgBox("ERROR: GetTime: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            sLogTime = "ERROR"
            txtLogStart.Text = sLogTime

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' The reply is 42 bytes: "GETDESC ", 32 description characters and CRLF.
    ''' </summary>
    Private Function GetDesc() As Integer

        Try
            UpdateStatus("Getting Description")

            Dim nExpected As Integer = 42
            Debug.Print("Getting description")
            Debug.Print("Expecting " & Format(nExpected, "") & " characters")

            Dim sCmd As String = "GETDESC" & vbCr
            SendTextCmd(sCmd)
            Dim sReply As String = WaitForTextReply(nExpected)

            Debug.Print("Received " & Format(Len(sReply), "") & " characters")

            If Strings.Left(sReply, 8) = "GETDESC " Then
                txtLogDesc.Text = Trim(Mid(sReply, 9, 32))

                Return 0
            End If

            MsgBox("ERROR: Getting Description Failed: ",
                MsgBoxStyle.Critical, Nothing)

            txtLogDesc.Text = "ERROR"

            Return 1

        Catch
            MsgBox("ERROR: GetDesc: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            txtLogDesc.Text = "ERROR"

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Measurement check used by the init test. The reply length is not fixed, so the code waits 2
    ''' seconds while pumping messages and then takes whatever is buffered.
    ''' </summary>
    Private Function GetM() As Integer

        Try
            Dim nExpected As Integer = 68
            Debug.Print("Getting measurement")

            Dim sCmd As String = "M" & vbCr
            SendTextCmd(sCmd)

            Dim dt As Date = Date.Now
            Do Until (Date.Now - dt).TotalMilliseconds >= 2000
                Application.DoEvents()
            Loop

            ' Reads exactly the byte count that is buffered at this moment. Anything arriving
            ' later is discarded by the next FlushPort.
            Dim sReply As String = WaitForTextReply(myPort.BytesToRead)

            Debug.Print("Received " & Format(Len(sReply), "") & " characters")

            ' Strips the trailing blank-line pair before the length and position checks.
            If sReply.EndsWith(vbCrLf & vbCrLf) Then
                sReply = Mid(sReply, 1, Len(sReply) - 4)
            End If
            Debug.Print(sReply)

            If Len(sReply) >= nExpected Then
                If Mid(sReply, 1, 1) = "M" Then
                    ' InStr gives the 1-based position of " S ". Labels are expected every 7
                    ' characters, so each value takes 4 characters. Example: " S 12.3 T 20.5 H
                    ' 45.0 EMC ..." has " T " at +7, " H " at +14 and " EMC " at +21.
                    Dim nInd As Integer = InStr(sReply, " S ")
                    If nInd >= 0 Then
                        If Mid(sReply, nInd + 7, 3) = " T " Then
                            If Mid(sReply, nInd + 14, 3) = " H " Then
                                If Mid(sReply, nInd + 21, 5) = " EMC " Then
                                    Dim sdata As String = Mid(sReply, nInd)

                                    UpdateStatus("PASSED GetM " & sdata)
                                    Debug.Print("PASSED GetM " & sdata)

                                    Return 0

                                End If
                            End If
                        End If
                    End If
                End If
            End If

            UpdateStatus("FAILED GetM " & sReply)
            Debug.Print("FAILED GetM " & sReply)
            Return 1

        Catch
            MsgBox("ERROR: GetM: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Binary read because the two value bytes may be 0 or above 127. The reply is 11 bytes:
    ''' "GETINT ", two bytes and CRLF.
    ''' </summary>
    Private Function GetInterval(ByRef nInterval As Integer) As Integer

        Try
            UpdateStatus("Getting Interval")

            Dim nExpected As Integer = 11
            Debug.Print("Getting interval")
            Debug.Print("Expecting " & Format(nExpected, "") & " characters")

            Dim sCmd As String = "GETINT" & vbCr
            SendTextCmd(sCmd)
            Dim bReply() As Byte = WaitForBinaryReply(nExpected)

            Debug.Print("Received " & Format(bReply.Length, "") & " characters")
            Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)

            If Strings.Left(sReply, 7) = "GETINT " Then
                Dim By() As Byte

                ReDim By(1)

                Array.Copy(bReply, 7, By, 0, 2)

                nInterval = U16ToInt(By)
                Debug.Print("Interval = " & Format(nInterval))

                ' Selects the largest index whose CalcIntervals value does not exceed the stored
                ' count. Example with a 30-second cycle: 30 selects index 3, 29 selects index 2,
                ' and anything below 1 stays at index 0.
                cboInterval.SelectedIndex = 0
                For i As Integer = 0 To cboInterval.Items.Count - 1
                    Debug.Print(Format(i, "") & vbTab & Format(CalcIntervals(i), ""))

                    If nInterval >= CalcIntervals(i) Then cboInterval.SelectedIndex = i
                    Debug.Print(cboInterval.Text)
                Next

                Return 0
            End If

            ' On a bad reply the combo falls back to its first entry, so a later SetInterval still
            ' has a valid index.
            cboInterval.SelectedIndex = 0

            MsgBox("ERROR: Getting Interval Failed!",
                MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: GetInterval: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' The reply is 14 bytes: "GETTEMPHI ", two fixed-point bytes at indices 10 and 11, and CRLF.
    ''' </summary>
    Private Function GetTempHi() As Integer

        Try
            UpdateStatus("Getting Temp High Alarm")

            Dim nExpected As Integer = 14

            Dim sCmd As String = "GETTEMPHI" & vbCr
            SendTextCmd(sCmd)
            Dim bReply() As Byte = WaitForBinaryReply(nExpected)

            Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)

            If Strings.Left(sReply, 10) = "GETTEMPHI " Then
                Dim By() As Byte

                ReDim By(1)
                Array.Copy(bReply, 10, By, 0, 2)

                txtTempHi.Text = FpToTemp(By)

                Return 0
            End If
            txtTempHi.Text = "ERROR"
            MsgBox("ERROR: Getting Temp High Alarm Failed!",
                MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: GetTempHi: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            txtTempHi.Text = "ERROR"

            Return 1

        End Try

    End Function

    Private Function GetTempLo() As Integer

        Try
            UpdateStatus("Getting Temp Low Alarm")

            Dim nExpected As Integer = 14

            Dim sCmd As String = "GETTEMPLO" & vbCr
            SendTextCmd(sCmd)
            Dim bReply() As Byte = WaitForBinaryReply(nExpected)

            Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)

            If Strings.Left(sReply, 10) = "GETTEMPLO " Then
                Dim By() As Byte

                ReDim By(1)
                Array.Copy(bReply, 10, By, 0, 2)

                txtTempLo.Text = FpToTemp(By)

                Return 0
            End If
            txtTempLo.Text = "ERROR"
            MsgBox("ERROR: Getting Temp Low Alarm Failed!",
                MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: GetTempLo: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            txtTempLo.Text = "ERROR"

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Converts device bytes to display text. Example: &amp;H64 &amp;H00 = 25600 / 256 = 100 °C,
    ''' which shows as "212.0" when nCelsius is 0. The clamp applies to the Celsius value before
    ''' conversion.
    ''' </summary>
    Private Function FpToTemp(bData() As Byte) As String
        Dim d As Double

        d = FpToDbl(bData)
        d = ClipDbl(d, -127, 127)

        If nCelsius = 0 Then
            d = d * 1.8 + 32
        End If

        Return Format(d, "0.0")

    End Function

    ''' <summary>
    ''' The reply is 12 bytes with the value at indices 8 and 9. FpToMc caps the display at 99.9, so
    ''' a stored limit of 100 reads back as 99.9.
    ''' </summary>
    Private Function GetRhHi() As Integer

        Try
            UpdateStatus("Getting RH High Alarm")

            Dim nExpected As Integer = 12

            Dim sCmd As String = "GETRHHI" & vbCr
            SendTextCmd(sCmd)
            Dim bReply() As Byte = WaitForBinaryReply(nExpected)

            Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)

            If Strings.Left(sReply, 8) = "GETRHHI " Then
                Dim By() As Byte

                ReDim By(1)
                Array.Copy(bReply, 8, By, 0, 2)

                txtRhHi.Text = FpToMc(By)

                Return 0
            End If
            txtRhHi.Text = "ERROR"
            MsgBox("ERROR: Getting RH High Alarm Failed!",
                MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: GetRhHi: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            txtRhHi.Text = "ERROR"

            Return 1

        End Try

    End Function

    Private Function GetRhLo() As Integer

        Try
            UpdateStatus("Getting RH Low Alarm")

            Dim nExpected As Integer = 12

            Dim sCmd As String = "GETRHLO" & vbCr
            SendTextCmd(sCmd)
            Dim bReply() As Byte = WaitForBinaryReply(nExpected)

            Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)

            If Strings.Left(sReply, 8) = "GETRHLO " Then
                Dim By() As Byte

                ReDim By(1)
                Array.Copy(bReply, 8, By, 0, 2)

                txtRhLo.Text = FpToMc(By)

                Return 0
            End If
            txtRhLo.Text = "ERROR"
            MsgBox("ERROR: Get RH Low Alarm Failed!",
                MsgBoxStyle.Critical, Nothing)

            Return 1

        Catch
            MsgBox("ERROR: GetRhLo: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            txtRhLo.Text = "ERROR"

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Reads log block 0, the status block, with the 8-bit GetLogBlock even on 32k devices. All
    ''' offsets below index its 258-byte payload. A failed read returns early.
    ''' </summary>
    Private Function GetStatusBlock(ByRef nLargeMemory As Integer, ByRef nSensorType As Integer) As Integer
        Dim nCommErr As Integer
        Dim bReply() As Byte

        Try
            bReply = {}
            UpdateStatus("Getting Status Block")

            nCommErr = GetLogBlock(0, bReply)

            If nCommErr Then
                MsgBox("ERROR: Getting Status Block Failed!",
                    MsgBoxStyle.Critical, Nothing)

                Return 1
            End If

            Dim nBeepReplyOff As Integer
            Dim nLoggingReplyOff As Integer
            Dim nHoldReplyOff As Integer
            Dim nFullMemoryReplyOff As Integer
            Dim nSensorReply As Integer
            Dim nHiResReplyOff As Integer
            Dim nReplyRhAlarm As Integer
            Dim nReplyTempAlarm As Integer

            If nCommErr = 0 Then
                ' Chr turns the battery byte into one character. Refresh repaints the gauge at
                ' once with the new value.
                sBattery = Chr(bReply(&H80))
                Me.picBattery.Refresh()

                nReplyRhAlarm = bReply(&H3A)
                nReplyTempAlarm = bReply(&H3B)
                HideAlarms()
                ' A status byte of 0 means that alarm is active, so its indicator is shown.
                If nReplyRhAlarm = 0 Then lblShowRhAlarm.Visible = True
                If nReplyTempAlarm = 0 Then lblShowTempAlarm.Visible = True

                nHoldReplyOff = bReply(&H3C)
                If nHoldReplyOff = 0 Then
                    Me.chkHold.CheckState = CheckState.Checked
                Else
                    Me.chkHold.CheckState = CheckState.Unchecked
                End If

                nBeepReplyOff = bReply(&H3E)
                If nBeepReplyOff = &HFF Then
                    Me.chkBeep.CheckState = CheckState.Checked
                Else
                    Me.chkBeep.CheckState = CheckState.Unchecked
                End If

                ' Of the four bytes read here, only the memory-size and sensor-type values are
                ' passed back to the caller.
                nFullMemoryReplyOff = bReply(&H7C)
                nHiResReplyOff = bReply(&H7D)
                nLoggingReplyOff = bReply(&H7E)
                nSensorReply = bReply(&H7F)

                ' Passes back the raw byte. GetBluePegLog treats any nonzero value as the
                ' 128-block layout.
                nLargeMemory = nFullMemoryReplyOff
                nSensorType = nSensorReply
            Else
                sBattery = ""
                Me.picBattery.Refresh()
                HideAlarms()

                Me.chkBeep.CheckState = CheckState.Unchecked
                Me.chkHold.CheckState = CheckState.Unchecked

                nLargeMemory = &HFF
                nHiResReplyOff = &HFF
                nLoggingReplyOff = &H80
                nSensorType = SENSOR_NOREADING
            End If

            ' The EMC limits are parsed from the same status payload, so no further exchange is
            ' needed.
            GetEmcAlarmLimits(bReply, nCommErr)

            Return nCommErr

        Catch
            MsgBox("ERROR: GetStatusBlock: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return nCommErr + 1

        End Try

    End Function

    ''' <summary>
    ''' Reads the high limit from payload offset &amp;H46 and the low limit from &amp;H48 as
    ''' big-endian fixed point, clipped to 0 to 100. When nCommErr is nonzero, both boxes show
    ''' "ERROR".
    ''' </summary>
    Private Sub GetEmcAlarmLimits(ByRef bData() As Byte, nCommErr As Integer)
        Dim DblEmcAlarmHi As Double
        Dim DblEmcAlarmLo As Double
        Dim bCopy() As Byte

        Try
            ReDim bCopy(1)
            If nCommErr = 0 Then
                Array.Copy(bData, &H46, bCopy, 0, 2)
                DblEmcAlarmHi = FpToDbl(bCopy)
                DblEmcAlarmHi = ClipDbl(DblEmcAlarmHi, 0, 100)
                Me.txtEmcHi.Text = Format(DblEmcAlarmHi, "0.0")
            Else
                Me.txtEmcHi.Text = "ERROR"
            End If

            If nCommErr = 0 Then
                Array.Copy(bData, &H48, bCopy, 0, 2)
                DblEmcAlarmLo = FpToDbl(bCopy)
                DblEmcAlarmLo = ClipDbl(DblEmcAlarmLo, 0, 100)
                Me.txtEmcLo.Text = Format(DblEmcAlarmLo, "0.0")
            Else
                Me.txtEmcLo.Text = "ERROR"
            End If

            ' Repairs inconsistent limits for display. Example: high 20 and low 25 become high 100
            ' and low 25; equal limits of 15 and 15 become 100 and 0.
            If nCommErr = 0 Then
                If CDbl(txtEmcHi.Text) < CDbl(txtEmcLo.Text) Then
                    txtEmcHi.Text = Format(100, "0.0")
                End If

                If CDbl(txtEmcHi.Text) = CDbl(txtEmcLo.Text) Then
                    txtEmcHi.Text = Format(100, "0.0")
                    txtEmcLo.Text = Format(0, "0.0")
                End If
            End If

        Catch
            MsgBox("ERROR: GetEmcAlarmLimits: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Downloads the log blocks one by one and hands each to the parser for the sensor type.
    ''' nLogCount is passed in by reference; here it is reset, and the parsers advance it as they
    ''' store records.
    ''' </summary>
    Private Function GetBluePegLog(
        ByRef nLogCount As Integer,
        ByRef bData() As Byte,
        nMem32k As Integer,
        nLargeMemory As Integer,
        sLogTime As String,
        nInterval As Integer,
        nCycle As Integer,
        nSensorType As Integer) As Integer

        Dim nLastBlock As Integer
        Dim nSensorCount As Integer
        Dim nCommErr As Integer

        ' Block 0 is the status block, so the log starts at block 1. The last block is 509 on 32k
        ' devices, 127 when the memory byte is nonzero, and 255 otherwise.
        If nMem32k Then
            nLastBlock = 512 - 3
        Else
            If nLargeMemory Then
                nLastBlock = 128 - 1
            Else
                nLastBlock = 256 - 1
            End If
        End If

        nLogCount = 0

        For x As Integer = 1 To nLastBlock
            ' Index 128 is passed over on 8-bit layouts, and 256 (page 1, block 0 in
            ' GetLogBlockEx) on 32k devices.
            If (x = 128 And nMem32k = 0) Or (x = 256 And nMem32k <> 0) Then
                UpdateStatus("Skipping Log Block " & Format(x, ""))
                Continue For
            End If

            UpdateStatus("Getting Log Block " & Format(x, ""))

            If nMem32k Then
                nCommErr = GetLogBlockEx(x, bData)
            Else
                nCommErr = GetLogBlock(CType(x, Byte), bData)
            End If

            ' A single failed block discards everything: the count drops to 0, so nothing is
            ' saved.
            If nCommErr Then
                nLogCount = 0

                Return 1
            End If

            ' Byte 0 of each block counts its entries, and a full block holds 64. Example: 64
            ' four-byte RH/temperature records fill 1 + 256 of the 258 payload bytes. A count
            ' below 64 marks the last block, so the download stops there.
            nSensorCount = bData(0)

            If nSensorCount > 0 Then
                If nSensorType = SENSOR_TRACKER Then
                    ParseTrackerLog(bData, sLogTime, nInterval, nCycle)
                Else
                    If nSensorType = SENSOR_BLUEPEG Then
                        ParseLog(bData, sLogTime, nInterval, nCycle)
                    End If
                End If
            End If
            If nSensorCount < 64 Then
                Return 0

            End If
        Next

        Return 0

    End Function
    ''' <summary>
    ''' Each record is 4 bytes: temperature at 1 + 4i and RH at 3 + 4i, both big-endian fixed point.
    ''' Temperature is converted to °F when nCelsius is 0 and is not clipped; RH is clipped to 0 to
    ''' 99.9.
    ''' </summary>
    Private Sub ParseLog(
         ByRef bData() As Byte,
         sLogTime As String,
         nInterval As Integer,
         nCycle As Integer)

        Dim nEchoCount As Integer
        Dim bCopy() As Byte
        Dim bCopyRh() As Byte
        Dim dRh As Double
        Dim dTemp As Double
        Dim dTime As Date
        Dim sTime As String

        Try
            nEchoCount = bData(0)

            For i = 0 To nEchoCount - 1

                ReDim bCopy(1)
                Array.Copy(bData, 1 + i * 4, bCopy, 0, 2)
                dTemp = FpToDbl(bCopy)

                If nCelsius = 0 Then dTemp = dTemp * 1.8 + 32

                ReDim bCopyRh(1)
                Array.Copy(bData, 3 + i * 4, bCopyRh, 0, 2)

                dRh = FpToDbl(bCopyRh)
                nLogCount += 1

                ' Record times are derived rather than stored. Example: with an interval of 10 and
                ' a cycle of 30, the third record is the start time plus 10 × 30 × 2 = 600
                ' seconds.
                dTime = DateAdd("s", nInterval * nCycle * (nLogCount - 1), RawTimeToDate(sLogTime))

                sTime = Format(dTime, "Short Date") & " " & Format(dTime, "Short Time")

                ' Indexes use the running count across all blocks, so the records from successive
                ' blocks follow on in order.
                sTimeLog(nLogCount - 1) = sTime
                dRhLog(nLogCount - 1) = ClipMc(dRh)
                dTempLog(nLogCount - 1) = dTemp

            Next

        Catch ex As Exception
            MsgBox("ERROR: ParseLog: " & ex.Message,
                MsgBoxStyle.Critical, Nothing)

        End Try


    End Sub

    ''' <summary>
    ''' Each record is 8 bytes. Four 12-bit readings (three moisture channels and RH) use a full
    ''' high byte plus the high nibble of the next byte. The spare low nibbles of bytes 2, 4 and 6
    ''' carry a 12-bit temperature. Byte 0 is halved, so a full block holds 32 records.
    ''' </summary>
    Private Sub ParseTrackerLog(
        ByRef bData() As Byte,
        sLogTime As String,
        nInterval As Integer,
        nCycle As Integer)
        Dim nEchoCount As Integer
        Dim dRh As Double
        Dim dTemp As Double
        Dim dTime As Date
        Dim sTime As String
        Dim dMc1 As Double
        Dim dMc2 As Double
        Dim dMc3 As Double
        Dim nB2 As Integer
        Dim nB3 As Integer
        Dim nB5 As Integer
        Dim nB6 As Integer
        Dim nB7 As Integer
        Dim nB8 As Integer

        Try
            nEchoCount = bData(0)
            nEchoCount \= 2

            For i = 0 To nEchoCount - 1
                nB2 = bData(1 + i * 8) 'Mc1 byte 1
                nB3 = bData(2 + i * 8) 'Mc1 byte 2
                Dim nB23_3 As Integer = nB3 And &HF0
                nB3 = nB3 Mod 16
                nB5 = bData(3 + i * 8) 'Mc2 byte 1
                nB6 = bData(4 + i * 8) 'Mc2 byte 2
                Dim nB56_4 As Integer = nB6 And &HF0
                nB6 = nB6 Mod 16
                nB7 = bData(5 + i * 8) 'Mc3 byte 1
                nB8 = bData(6 + i * 8) 'Mc3 byte 2
                Dim nB78_5 As Integer = nB8 And &HF0
                nB8 = nB8 Mod 16
                Dim nEmc9 As Integer = bData(7 + i * 8)
                Dim nB10 As Integer = bData(8 + i * 8)
                Dim nB910_6 As Integer = nB10 And &HF0

                nLogCount += 1

                Dim bB(1) As Byte
                ' Example: bytes &H0C then &H81 give the pair &H0C &H80, which is &H0C80 = 3200 /
                ' 256 = 12.5. The &H1 left in the low nibble belongs to the temperature.
                bB(0) = nB2 : bB(1) = nB23_3
                dMc1 = FpToDbl(bB)
                bB(0) = nB5 : bB(1) = nB56_4
                dMc2 = FpToDbl(bB)
                bB(0) = nB7 : bB(1) = nB78_5
                dMc3 = FpToDbl(bB)
                bB(0) = nEmc9 : bB(1) = nB910_6
                dRh = FpToDbl(bB)

                ' Rebuilds the temperature from the three low nibbles. Example: nibbles 1, 4 and 8
                ' give &H14 &H80 = 20.5 °C.
                bB(0) = (nB3 * 16) + nB6 : bB(1) = (nB8 * 16)
                dTemp = FpToDbl(bB)

                ' Each moisture channel is corrected with its own species ID. RH and temperature
                ' are stored uncorrected.
                dMc1Log(nLogCount - 1) = CorrectMc(nMcSpId1, dMc1)
                dMc2Log(nLogCount - 1) = CorrectMc(nMcSpId2, dMc2)
                dMc3Log(nLogCount - 1) = CorrectMc(nMcSpId3, dMc3)

                dRhLog(nLogCount - 1) = ClipMc(dRh)

                If nCelsius = 0 Then dTemp = dTemp * 1.8 + 32
                dTempLog(nLogCount - 1) = dTemp

                dTime = DateAdd("s", nInterval * nCycle * (nLogCount - 1), RawTimeToDate(sLogTime))

                sTime = Format(dTime, "Short Date") & " " & Format(dTime, "Short Time")

                sTimeLog(nLogCount - 1) = sTime
            Next

        Catch ex As Exception
            MsgBox("ERROR: ParseTrackerLog: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Applies a linear correction mc × dB + dA and then clips to 0 to 99.9. Species ID -3 uses a
    ''' built-in table keyed on the raw reading. Any other ID is looked up in the shared Species
    ''' list, and an unknown ID leaves the identity values dA = 0 and dB = 1.
    ''' </summary>
    Public Function CorrectMc(nSpId As Integer, dMc As Double) As Double
        Dim dA As Double
        Dim dB As Double

        Try
            dA = 0
            dB = 1
            ' The band is chosen by the raw reading. Example: 30 falls in the "< 31" band, so 30 ×
            ' 0.25 - 3 = 4.5.
            If nSpId = -3 Then
                'RS
                If dMc < 18 Then
                    dA = -0.375
                    dB = 0.125
                ElseIf dMc < 26 Then
                    dA = -1.5
                    dB = 0.1875
                ElseIf dMc < 31 Then
                    dA = -3
                    dB = 0.25

                ElseIf dMc < 36 Then
                    dA = -2.875
                    dB = 0.25
                ElseIf dMc < 41 Then
                    dA = -5
                    dB = 0.3125
                ElseIf dMc < 51 Then
                    dA = -7.625
                    dB = 0.375
                ElseIf dMc < 65 Then
                    dA = -10.81
                    dB = 0.4375
                Else
                    dA = -14.81
                    dB = 0.5
                End If
            Else
                ' The first entry with a matching ID wins.
                For x As Integer = 0 To nSpeciesCount - 1
                    If Species(x).nId = nSpId Then
                        dA = Species(x).dA
                        dB = Species(x).dB
                        Exit For
                    End If
                Next
            End If
            dMc = dMc * dB + dA
            dMc = ClipMc(dMc)

            Return dMc

        Catch ex As Exception
            MsgBox("ERROR: CorrectMc: " & ex.Message)

            Return 0.0
        End Try

    End Function

    ''' <summary>
    ''' Reads a block on 32k devices by splitting the index into a page and an 8-bit block. Example:
    ''' 300 becomes page 1, block 44. The 10-byte command has no CR. The 278-byte reply has a
    ''' 14-byte header and a 6-byte trailer, leaving 258 payload bytes, the same size GetLogBlock
    ''' returns.
    ''' </summary>
    Private Function GetLogBlockEx(nBlock As Integer, ByRef bData() As Byte) As Integer
        Dim nExpected As Integer
        Dim nPage As Integer
        Dim nBlk As Integer

        Try
            If nBlock > 255 Then
                nPage = 1
                nBlk = nBlock - 256
            Else
                nPage = 0
                nBlk = nBlock
            End If

            nExpected = 278
            Debug.Print("GetLogBlockEx page " & Format(nPage, "") & " block " & Format(nBlk, ""))
            Debug.Print("Expecting " & Format(nExpected, "") & " characters")

            Dim bCmd() As Byte
            bCmd = System.Text.Encoding.ASCII.GetBytes("GETLOG2" & " " & vbNullChar & vbNullChar)
            bCmd(8) = CType(nPage, Byte)
            bCmd(9) = CType(nBlk, Byte)

            SendBinaryCmd(bCmd)
            Dim bReply() As Byte = WaitForBinaryReply(nExpected)
            Dim nLen As Integer = bReply.Length
            Debug.Print("Received " & Format(nLen, "") & " characters")

            If nLen >= nExpected Then
                Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, nExpected)

                ' The header echoes the page as a raw character, Chr(0) or Chr(1), between
                ' "GETLOG2 " and the "!@#$" marker.
                If sReply.StartsWith("GETLOG2 " & Chr(nPage) & " !@#$") Then
                    If sReply.EndsWith("%^&*" & vbCrLf) Then
                        ReDim bData(nExpected - 14 - 6 - 1)
                        Array.Copy(bReply, 14, bData, 0, bData.Length)

                        Debug.Print("Success")
                        Return 0
                    End If
                End If
            End If
            Debug.Print("Failed")

            Return 1

        Catch
            MsgBox("ERROR: GetLogBlock: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function
    ''' <summary>
    ''' Sends "GETLOG " followed by the block byte, 8 bytes with no CR. The 276-byte reply must
    ''' start with the 12-character header and end with "%^&amp;*" and CRLF; the 258 bytes in
    ''' between become bData. Only the first 276 bytes are checked.
    ''' </summary>
    Private Function GetLogBlock(bBlock As Byte, ByRef bData() As Byte) As Integer
        Dim nExpected As Integer
        Dim nBytesRead As Integer

        Try
            nExpected = 276
            Debug.Print("Getting log block " & Format(bBlock, ""))
            Debug.Print("Expecting " & Format(nExpected, "") & " characters")

            Dim bCmd() As Byte
            bCmd = System.Text.Encoding.ASCII.GetBytes("GETLOG " & vbNullChar)
            bCmd(7) = bBlock

            SendBinaryCmd(bCmd)

            Dim bReply() As Byte = WaitForBinaryReply(nExpected)
            nBytesRead = bReply.Length
            Debug.Print("Received " & Format(nBytesRead, "") & " characters")

            If nBytesRead >= nExpected Then
                Dim sReply = System.Text.Encoding.ASCII.GetString(bReply, 0, nExpected)

                If sReply.StartsWith("GETLOG  !@#$") Then
                    If sReply.EndsWith("%^&*" & vbCrLf) Then
                        ReDim bData(nExpected - 12 - 6 - 1)
                        Array.Copy(bReply, 12, bData, 0, bData.Length)

                        Debug.Print("Success")
                        Return 0
                    End If
                End If
            End If
            Debug.Print("Failed")

            Return 1

        Catch
            MsgBox("ERROR: GetLogBlock: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Reads exactly as many bytes as the expected echo and succeeds when the reply starts with it.
    ''' </summary>
    Private Function SetMsgText(sCmd As String, sExpect As String) As Integer
        Dim sReply As String

        SendTextCmd(sCmd)
        sReply = WaitForTextReply(Len(sExpect))
        If Strings.Left(sReply, Len(sExpect)) = sExpect Then Return 0

        Return 1

    End Function

    ''' <summary>
    ''' Reads exactly as many bytes as the expected echo and compares them with IsByteArrayEqual.
    ''' </summary>
    Public Function SetMsgBinary(bCmd() As Byte, bExpect() As Byte) As Integer
        Dim bReply() As Byte

        SendBinaryCmd(bCmd)
        bReply = WaitForBinaryReply(bExpect.Length)
        If IsByteArrayEqual(bExpect, bReply) Then Return 0

        Return 1

    End Function

    ''' <summary>
    ''' ASCII decoding turns any byte above 127 into '?'. That is why replies carrying numeric bytes
    ''' are read with WaitForBinaryReply instead.
    ''' </summary>
    Private Function WaitForTextReply(nExpected As Integer) As String
        Dim bReply() As Byte

        bReply = WaitForBinaryReply(nExpected)
        Return System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)

    End Function

    Private Sub SendTextCmd(sCmd As String)
        Dim bCmd() As Byte

        bCmd = System.Text.Encoding.ASCII.GetBytes(sCmd)
        SendBinaryCmd(bCmd)

    End Sub

    ''' <summary>
    ''' Reads until nExpected bytes arrive or a read times out, then returns only what arrived,
    ''' minus any leading zero bytes. The result can therefore be shorter than nExpected or empty.
    ''' An nExpected above the 512-byte buffer throws, and the outer Catch returns Nothing.
    ''' </summary>
    Public Function WaitForBinaryReply(nExpected As Integer, Optional nTimeout As Integer = 2000) As Byte()
        Dim nStart As Integer = 0
        Dim bReply(512 - 1) As Byte

        Try
            Try
                myPort.ReadTimeout = nTimeout
                Do
                    ' Read returns whatever is available, up to the bytes still missing.
                    ' ReadTimeout applies to each call, so a slow but steady trickle can take
                    ' longer than nTimeout in total.
                    nStart += myPort.Read(bReply, nStart, nExpected - nStart)
                Loop While nStart < nExpected
            Catch ex As TimeoutException
                Debug.Print("Timeout")
            End Try

            ' Shrinks the buffer to the bytes received. With none received the upper bound is -1,
            ' which gives an empty array.
            ReDim Preserve bReply(nStart - 1)
            If nStart > nExpected Then Debug.Print("Extra bytes received")
            ' Stripping leading zero bytes lets the prefix checks in the callers line up with the
            ' first real reply character.
            DropLeadingNulls(bReply)

            Return bReply

        Catch
            MsgBox("ERROR: WaitForBinaryReply: " & Err.Description,
                MsgBoxStyle.Critical, Nothing)

            bReply = Nothing

            Return bReply

        End Try

    End Function

    ''' <summary>
    ''' Example: 0, 0, 71, ... keeps everything from index 2 onwards. If every byte is 0, the For
    ''' loop leaves i at Length and the result is empty.
    ''' </summary>
    Private Sub DropLeadingNulls(ByRef bReply() As Byte)
        Dim i As Integer

        i = 0
        For i = 0 To bReply.Length - 1
            If bReply(i) = 0 Then
                Debug.Print("Leading NULL discarded")
            Else
                Exit For
            End If
        Next

        If i > 0 Then
            Dim bCopy(bReply.Length - i - 1) As Byte
            Array.Copy(bReply, i, bCopy, 0, bReply.Length - i)
            bReply = bCopy
        End If

    End Sub

    ''' <summary>
    ''' Flushes first so that stale bytes are not mistaken for this command's reply. A write that
    ''' blocks for more than 500 ms throws into the caller's Try.
    ''' </summary>
    Public Sub SendBinaryCmd(bData() As Byte)

        FlushPort()

        myPort.WriteTimeout = 500
        myPort.Write(bData, 0, bData.Length)

    End Sub

    ''' <summary>
    ''' Anything already buffered is read out only for the debug trace, and both buffers are then
    ''' emptied.
    ''' </summary>
    Private Sub FlushPort()

        If myPort.BytesToRead > 0 Then
            Dim sData As String = WaitForTextReply(myPort.BytesToRead)
            Debug.Print("FlushPort=" & sData)
        End If

        myPort.DiscardOutBuffer()
        myPort.DiscardInBuffer()

    End Sub

    ''' <summary>
    ''' Clearing myPort makes the next PortOpen look for the device again.
    ''' </summary>
    Public Sub PortClose()

        If Not IsNothing(myPort) Then
            myPort.Close()
            myPort = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Reuses an already open port. Otherwise it asks GetUsbDevicePort for a COM number, where a
    ''' value above 0 means the device was found. The result is True exactly when myPort ends up
    ''' set.
    ''' </summary>
    Public Function PortOpen() As Boolean
        Dim sPort As String

        If myPort Is Nothing Then
            Dim nPort As Integer = GetUsbDevicePort()

            If nPort > 0 Then
                sPort = "COM" & Format(nPort, "")

                Try
                    myPort = My.Computer.Ports.OpenSerialPort(sPort)
                Catch ex As Exception
                    ' A port held by another program, or gone, is reported like a missing device.
                    If Not isInitMode Then
                        MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
                    End If
                    Return False
                End Try
                ' The device link runs at 9600 baud, 8 data bits, no parity, one stop bit and no
                ' flow control.
                myPort.BaudRate = 9600
                myPort.DataBits = 8
                myPort.Parity = Parity.None
                myPort.StopBits = StopBits.One
                myPort.Handshake = Handshake.None

            Else
                Dim sMsg As String = "The BL2 device was not found.  Make sure it is plugged in and try again."

                If Not isInitMode Then
                    MsgBox(sMsg, MsgBoxStyle.Critical, Nothing)
                End If
            End If
        End If

        Return Not IsNothing(myPort)

    End Function

    ''' <summary>
    ''' Names the file "SN&lt;serial&gt;-20YY-MM-DD-HH-MM-NN.txt" in the DATA folder, taking the
    ''' first free suffix from 01. The suffix widens to three digits after 99. Past 999 it gives up
    ''' and returns empty names without writing.
    ''' </summary>
    Public Sub SaveLogFile(
        sLogSn As String,
        sLogTime As String,
        ByRef sLogFilePath As String,
        ByRef sLogFile As String
    )
        Dim nSuffix As Integer
        Dim sBase, sName As String

        nSuffix = 1
        sBase = "SN" & sLogSn & "-" & FormatTimeFileNameSafe(sLogTime)
        sName = sBase & "-" & Format(nSuffix, "00") & ".txt"

        ' Dir returns "" when no such file exists, which ends the search.
        While Dir(sAppPath & "\DATA\" & sName, FileAttribute.Normal) <> ""
            nSuffix += 1
            If nSuffix > 999 Then
                MsgBox("ERROR: SaveLogFile: Too many files named " & sBase, MsgBoxStyle.Critical, Nothing)

                sLogFilePath = ""
                sLogFile = ""

                Exit Sub
            End If

            sName = sBase & "-" & Format(nSuffix, "00") & ".txt"
        End While

        sLogFile = sName
        sLogFilePath = sAppPath & "\DATA\" & sName

        WriteLogFile(sLogFilePath)

    End Sub

    ''' <summary>
    ''' Writes one tab-separated line per record with one decimal place, replacing any existing
    ''' file. Tracker logs have time, temperature, three moisture values and RH; other logs have
    ''' time, temperature and RH.
    ''' </summary>
    Public Sub WriteLogFile(sLogFilePath As String)
        Dim sOut As String
        Dim nI As Integer

        sOut = ""
        If nSensorType = SENSOR_TRACKER Then
            sOut = ""
            For nI = 0 To nLogCount - 1
                sOut = sOut & sTimeLog(nI) & vbTab &
                    Format(dTempLog(nI), "0.0") & vbTab &
                    Format(dMc1Log(nI), "0.0") & vbTab &
                    Format(dMc2Log(nI), "0.0") & vbTab &
                    Format(dMc3Log(nI), "0.0") & vbTab &
                    Format(dRhLog(nI), "0.0") & vbCrLf
            Next
        Else
            sOut = ""
            For nI = 0 To nLogCount - 1
                sOut = sOut & sTimeLog(nI) & vbTab &
                    Format(dTempLog(nI), "0.0") & vbTab &
                    Format(dRhLog(nI), "0.0") & vbCrLf
            Next
        End If

        My.Computer.FileSystem.WriteAllText(sLogFilePath, sOut, False)

    End Sub

    ''' <summary>
    ''' Rewrites the YYMMDDhhmm stamp with hyphens only, so it contains no slash or colon and is
    ''' valid in a file name.
    ''' </summary>
    Private Function FormatTimeFileNameSafe(sData As String) As String
        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String
        Dim sHour As String
        Dim sMinute As String
        Dim sOut As String

        sYear = Mid(sData, 1, 2)
        sMonth = Mid(sData, 3, 2)
        sDay = Mid(sData, 5, 2)
        sHour = Mid(sData, 7, 2)
        sMinute = Mid(sData, 9, 2)

        sOut = "20" & sYear & "-" & sMonth & "-" & sDay & "-" & sHour & "-" & sMinute

        Return sOut

    End Function

    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        frmSettings.ShowDialog()
        frmSettings.Dispose()

    End Sub

    Private Sub btnFirmware_Click(sender As Object, e As EventArgs) Handles btnFirmware.Click
        frmFirmware.ShowDialog()
        frmFirmware.Dispose()

    End Sub

    Private Sub btnStorage_Click(sender As Object, e As EventArgs) Handles btnStorage.Click

        DisableControls()

        If PortOpen() Then
            StorageMode()
            PortClose()
        End If

        EnableControls()

    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click

        ' Opens the PDF with whatever application the system associates with that file type.
        System.Diagnostics.Process.Start(sAppPath & "\BL2.PDF")

    End Sub

    ''' <summary>
    ''' Loads the tab-delimited species list used by CorrectMc. The first line is skipped as a
    ''' header, and rows with fewer than four fields are ignored. Each kept row supplies the ID,
    ''' name, offset dA and factor dB.
    ''' </summary>
    Private Sub ReadSpeciesFile()
        Dim parser As TextFieldParser
        Dim delimiters() As String
        Dim currentRow() As String

        parser = My.Computer.FileSystem.OpenTextFieldParser(sAppPath & "\ABLIST.TXT")
        parser.TextFieldType = FieldType.Delimited
        parser.TrimWhiteSpace = True
        delimiters = {vbTab} : parser.Delimiters = delimiters

        nSpeciesCount = 0

        If Not parser.EndOfData Then
            currentRow = parser.ReadFields()
        End If

        While Not parser.EndOfData
            currentRow = parser.ReadFields()

            If currentRow.Length < 4 Then
                Continue While
            End If

            nSpeciesCount += 1

            Species(nSpeciesCount - 1).nId = CInt(currentRow(0))
            Species(nSpeciesCount - 1).sName = currentRow(1)
            Species(nSpeciesCount - 1).dA = DblFromUS(currentRow(2))
            Species(nSpeciesCount - 1).dB = DblFromUS(currentRow(3))

            ' Rows with ID -1 or -2 are read into the next slot and then released by decrementing
            ' the count, so the following row overwrites them. They never reach CorrectMc. ID -3
            ' is handled by CorrectMc's built-in table.
            If Species(nSpeciesCount - 1).nId = -1 Or
                Species(nSpeciesCount - 1).nId = -2 Then

                nSpeciesCount -= 1
            End If
        End While
        parser.Close()

    End Sub

    ''' <summary>
    ''' Runs one unattended initialisation of a plugged-in device and then re-arms itself for the
    ''' next unit.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' The timer is stopped while work runs, so the DoEvents waits and message boxes cannot
        ' trigger another Tick on top of this one.
        Timer1.Enabled = False

        Dim sReport As String = ""
        Dim bPassed As Boolean = False

        Dim dNow As Date = Date.MinValue
        bPassed = PortOpen()

        If bPassed Then
            dNow = Date.Now
            Do Until (Date.Now - dNow).TotalMilliseconds >= 1000
                Application.DoEvents()
            Loop

            bPassed = GetM() = 0
            sReport += txtStatus.Text & vbCrLf
        Else
            UpdateStatus("TestMode: No BL2 plugged in")
            ' No device yet, so the timer re-arms and polls again 100 ms later.
            Timer1.Enabled = True

            Exit Sub

        End If

        dNow = Date.Now
        Do Until (Date.Now - dNow).TotalMilliseconds >= 1000
            Application.DoEvents()
        Loop

        ' Each later step runs only if every earlier one passed, and each adds a PASSED or FAILED
        ' line to the report.
        If bPassed Then
            bPassed = ClrLog() = 0
            If bPassed Then
                sReport += "PASSED ClrLog" & vbCrLf
            Else
                sReport += "FAILED ClrLog" & vbCrLf
            End If
        End If

        If bPassed Then
            bPassed = SetSn() = 0
            If bPassed Then
                sReport += "PASSED SetSn " & txtSn.Text & vbCr
            Else
                sReport += "FAILED SetSn " & txtSn.Text & vbCr
            End If
        End If

        Dim sSn As String = ""
        If bPassed Then
            bPassed = GetSn(sSn) = 0
            If bPassed Then
                sReport += "PASSED GetSn " & Format(sSn, "") & vbCrLf
            Else
                sReport += "FAILED GetSn " & Format(sSn, "") & vbCrLf
            End If
        End If

        ' Loads fixed test settings into the form for StartNewLog to send. With nCelsius = 0,
        ' temperatures 212 and 32 become 100 and 0 °C. With Celsius display, 212 is clamped to
        ' 127.
        If bPassed Then
            txtLogDesc.Text = "SN" & Format(txtSn.Text, "") & " TEST"
            cboInterval.SelectedIndex = 0
            txtEmcHi.Text = "100"
            txtEmcLo.Text = "0"
            txtRhHi.Text = "100"
            txtRhLo.Text = "0"
            txtTempHi.Text = "212"
            txtTempLo.Text = "32"
            chkBeep.Checked = True
            chkHold.Checked = False

            bPassed = StartNewLog() = 0
            If bPassed Then
                sReport += "PASSED StartNewLog " & txtSn.Text & vbCrLf
            Else
                sReport += "FAILED StartNewLog " & txtSn.Text & vbCrLf
            End If
        End If

        PortClose()

        ' The name has no folder, so the report goes to the process working directory, not to
        ' DATA.
        Dim sReportFile As String = "SN" & txtSn.Text & "-INIT.TXT"
        sReport = Now & vbCrLf & sReport
        My.Computer.FileSystem.WriteAllText(sReportFile, sReport, False)

        MsgBox(sReport, MsgBoxStyle.Information, Nothing)
        If MsgBoxResult.Yes = MsgBox("Increment to next Serial Number?", MsgBoxStyle.YesNo, Nothing) Then
            Dim nSn As Integer
            ' A non-integer serial becomes -1, which the next SetSn rejects.
            If Integer.TryParse(txtSn.Text, nSn) Then
                nSn += 1
            Else
                nSn = -1
            End If
            sSn = Format(nSn, "")
            txtSn.Text = Format(sSn, "")
        End If

        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Downloads the log and records how long the read took, with record count, interval, cycle and
    ''' clock drift. The results go to a per-log report and to a cumulative tab-separated file.
    ''' </summary>
    Private Sub btnTimingTest_Click(sender As Object, e As EventArgs) Handles btnTimingTest.Click
        Dim dStart As Date = Now
        ' Starts at 1 so that a failed PortOpen also reaches the early exit below.
        Dim nCommErr As Integer = 1
        Dim nInterval As Integer = 0
        Dim nCycle As Integer = 0
        Dim dEnd As Date
        Dim sReport As String
        Dim nReadSecs As Integer
        Dim sRow As String
        Dim sHeader As String
        Dim sFile As String


        If PortOpen() Then
            Dim nReply As Integer

            nReply = 1
            ' Repeats the full read for as long as the user answers Yes after a communication
            ' error.
            Do While nReply
                nCommErr = GetDeviceSettings(1, nInterval, nCycle)
                nReply = 0

                If nCommErr > 0 Then
                    If MsgBoxResult.Yes = MsgBox("Comm Error. Retry?", MsgBoxStyle.YesNo, Nothing) Then
                        nReply = 1
                    End If
                End If
            Loop

            PortClose()
        End If

        If nCommErr > 0 Then Exit Sub

        dEnd = Now

        sReport = "Serial num" & vbTab & txtSn.Text & vbCr
        sReport += "Read start" & vbTab & dStart.ToString & vbCr
        sReport += "Read done" & vbTab & dEnd.ToString & vbCr
        nReadSecs = DateDiff("s", dStart, dEnd)
        sReport += "Read secs" & vbTab & nReadSecs.ToString & vbCrLf


        sRow = txtSn.Text & vbTab
        sRow += dStart.ToString & vbTab
        sRow += dEnd.ToString & vbTab
        sRow += nReadSecs.ToString & vbTab

        sHeader = "Serial num" & vbTab
        sHeader += "Read start" & vbTab
        sHeader += "Read done" & vbTab
        sHeader += "Read secs" & vbTab


        sReport += "Count" & vbTab & vbTab & nLogCount.ToString & vbCr
        sReport += "Interval" & vbTab & vbTab & nInterval.ToString & vbCr
        sReport += "Cycle" & vbTab & vbTab & nCycle.ToString & vbCr

        sRow += nLogCount.ToString & vbTab
        sRow += nInterval.ToString & vbTab
        sRow += nCycle.ToString & vbTab

        sHeader += "Count" & vbTab
        sHeader += "Interval" & vbTab
        sHeader += "Cycle" & vbTab

        If nLogCount > 0 Then
            ' Parses back the short date/time strings written by the parsers, so both steps depend
            ' on the same current culture.
            Dim dFirst As Date = DateTime.Parse(sTimeLog(0))
            Dim dLast As Date = DateTime.Parse(sTimeLog(nLogCount - 1))
            Dim nLogSecs As Integer
            Dim nDriftSecs As Integer

            sReport += "First" & vbTab & vbTab & dFirst.ToString & vbCr
            sReport += "Last" & vbTab & vbTab & dLast.ToString & vbCr

            sRow += dFirst.ToString & vbTab
            sRow += dLast.ToString & vbTab

            sHeader += "First" & vbTab
            sHeader += "Last" & vbTab

            ' Example: first and last records 3000 s apart give 3000 / 30 + 1 = 101 expected
            ' records at a 30-second spacing. Drift is the read start minus the last record's
            ' time.
            nLogSecs = DateDiff("s", dFirst, dLast)
            nDriftSecs = DateDiff("s", dLast, dStart)


            sReport += "Log secs" & vbTab & vbTab & nLogSecs.ToString & vbCrLf
            sReport += "LS/30+1" & vbTab & vbTab & (nLogSecs / 30 + 1).ToString & vbCrLf
            sReport += "Drift secs" & vbTab & vbTab & nDriftSecs.ToString & vbCrLf

            sRow += nLogSecs.ToString & vbTab
            sRow += (nLogSecs / 30 + 1).ToString & vbTab
            sRow += nDriftSecs.ToString & vbTab

            sHeader += "Log secs" & vbTab
            sHeader += "LS/30+1" & vbTab
            sHeader += "Drift secs" & vbTab

        End If

        ' An empty log saves no log file, so there is no name for the report beside it.
        If sLogFile <> "" Then
            ' Replaces the ".txt" ending with ".TIMING.txt". sLogFile holds only a name, so this
            ' file also lands in the working directory.
            sFile = Mid(sLogFile, 1, Len(sLogFile) - 4) & ".TIMING.txt"
            My.Computer.FileSystem.WriteAllText(sFile, sReport, False)
        End If

        sFile = "BL2-TIMING.CSV"
        ' The header is written only when the file is new, and each run then appends one row. The
        ' trailing tab of each is cut off before CRLF is added.
        If Not My.Computer.FileSystem.FileExists(sFile) Then
            sHeader = Mid(sHeader, 1, Len(sHeader) - 1) & vbCrLf
            My.Computer.FileSystem.WriteAllText(sFile, sHeader, False)
        End If

        sRow = Mid(sRow, 1, Len(sRow) - 1) & vbCrLf
        My.Computer.FileSystem.WriteAllText(sFile, sRow, True)

        MsgBox(sReport, MsgBoxStyle.Information, "Done. Unplug now.")

    End Sub

    ''' <summary>
    ''' Renders each byte as a space and two hex digits; count defaults to the whole buffer.
    ''' Example: &amp;H0A, &amp;HFF gives " 0A FF".
    ''' </summary>
    Public Function HexStr(buffer() As Byte, Optional count As Integer = -1) As String
        Dim sRet As String = ""
        Dim i As Integer

        If count < 0 Then count = buffer.Length
        For i = 0 To count - 1
            If buffer(i) > &HF Then
                sRet = sRet & " " & Hex(buffer(i))
            Else
                sRet = sRet & " 0" & Hex(buffer(i))
            End If
        Next

        Return sRet

    End Function

End Class
