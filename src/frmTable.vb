Imports Microsoft.VisualBasic.FileIO.FileSystem

Public Class frmTable

    ' form close event handler to save window size/position
    Private Sub frmTable_FormClosed(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Saved as plain integers so the load can read them back with CInt.
        WriteIniSetting("General", "TableLeft", Format(Left, ""))
        WriteIniSetting("General", "TableTop", Format(Top, ""))
        WriteIniSetting("General", "TableWidth", Format(Width, ""))
        WriteIniSetting("General", "TableHeight", Format(Height, ""))

    End Sub

    ' form load event handler
    Private Sub frmTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim tmpL As Integer
        Dim tmpT As Integer
        Dim tmpW As Integer
        Dim tmpH As Integer

        ' Missing keys default to 0, which the test below treats as a first launch.
        tmpL = CInt(GetIniSetting("General", "TableLeft", 0))
        tmpT = CInt(GetIniSetting("General", "TableTop", 0))
        tmpW = CInt(GetIniSetting("General", "TableWidth", 0))
        tmpH = CInt(GetIniSetting("General", "TableHeight", 0))

        ' A window closed past the left or top screen edge saves a negative position; it is reset
        ' to 0 here.
        If tmpL < 0 Then tmpL = 0
        If tmpT < 0 Then tmpT = 0

        ' if this is the first launch, position us right on the main form
        If tmpL <= 0 And tmpT <= 0 And tmpW <= 0 And tmpH <= 0 Then
            tmpL = frmBL2App.Left
            tmpT = frmBL2App.Top
        End If

        ' Sizes below the form minimum, including the 0 default, are raised to 499 x 395.
        If tmpW < MinimumSize.Width Then tmpW = MinimumSize.Width
        If tmpH < MinimumSize.Height Then tmpH = MinimumSize.Height

        Left = tmpL
        Top = tmpT
        Width = tmpW
        Height = tmpH

        ' LoadGrid does not read the file. It shows whatever the log arrays already hold.
        LoadGrid(frmBL2App.sLogFile)

    End Sub

    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        InfoBox()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        Dim openFileDialog1 As New System.Windows.Forms.OpenFileDialog()

        openFileDialog1.InitialDirectory = sAppPath & "\DATA"
        openFileDialog1.Filter = "Text files (*.txt)|*.txt"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.AddExtension = True
        openFileDialog1.RestoreDirectory = True
        openFileDialog1.CustomPlaces.Add(sAppPath & "\DATA")

        Dim dr As DialogResult = openFileDialog1.ShowDialog

        If (dr = System.Windows.Forms.DialogResult.OK) And (openFileDialog1.FileName <> "") Then
            frmBL2App.sLogFilePath = openFileDialog1.FileName
            ' SafeFileName is the name without its folder and is used for titles; the full path is
            ' kept separately for Delete.
            frmBL2App.sLogFile = openFileDialog1.SafeFileName
            ' This has to run before LoadGrid, which sizes columns and rows from the sensor type
            ' and record count set here.
            ReadLogFile(frmBL2App.sLogFilePath)
            LoadGrid(frmBL2App.sLogFile)
        End If

    End Sub

    ' read the contents of the log file into the log arrays
    Sub ReadLogFile(ByVal sFileSpec As String)

        Dim sParts() As String
        Dim dStart As Date

        dStart = Now

        Using tfp As FileIO.TextFieldParser = My.Computer.FileSystem.OpenTextFieldParser(sFileSpec)
            tfp.TextFieldType = FileIO.FieldType.Delimited
            tfp.TrimWhiteSpace = True

            nLogCount = 0
            ' &HFF matches neither 40 nor 80, so no MC columns or values are used until a record sets
            ' the type.
            nSensorType = SENSOR_NOREADING

            Dim nFromEuro As Integer

            ' Only the first 32 characters are checked. A tab anywhere in them selects tab delimiters
            ' for the whole file; otherwise commas are used.
            If InStr(tfp.PeekChars(32), vbTab) = 0 Then
                ' no tabs, may have commas as delimiters if US regional   
                nFromEuro = -1
                tfp.Delimiters = New String() {","}
            Else
                ' yep, tabs and or euro commas
                nFromEuro = 0
                tfp.Delimiters = New String() {vbTab}
            End If

            ' Like nFromEuro, this holds only -1 (true) or 0, so the bitwise And and Not tests below
            ' work as logical ones; any other nonzero value would not.
            Dim nFromBL2Log As Integer           ' BL2 version of log file has decimal point in data

            While Not tfp.EndOfData
                sParts = tfp.ReadFields()
                If sParts.Length = 0 Then
                    ' ignore it, must be empty line
                Else

                    ' The count is raised before storing, so each record lands at index nLogCount - 1.
                    ' Nothing here resizes the log arrays, so they must hold at least as many entries
                    ' as the file has records.
                    nLogCount = nLogCount + 1                   ' count of records in this log
                    ' Format and sensor type are decided from the first record only and then applied
                    ' to every later line. A first temperature field with no period sets nFromBL2Log
                    ' to -1.
                    If nLogCount = 1 Then
                        ' check if we are reading older BL2 version log file
                        If InStr(sParts(1), ".") = 0 Then
                            nFromBL2Log = -1
                        Else
                            nFromBL2Log = 0
                        End If
                        ' Fewer than 6 fields means type 40 (time, temperature, RH); 6 or more means
                        ' type 80 with three MC values. A type 40 line with comma decimals splits into
                        ' 5 fields, so it still stays below 6; a type 80 one splits into 11.
                        If sParts.Length < 6 Then
                            nSensorType = SENSOR_BLUEPEG    ' older BL2 version
                        Else
                            nSensorType = SENSOR_TRACKER    ' BL2R version
                        End If
                    End If
                    ' if we are reading older BL2 version log file 
                    If (nFromEuro And nFromBL2Log) Then
                        ' if it's from Euro CSV file with comma decimal marks, we have to deal with the extra comma decimal point
                        If nSensorType = SENSOR_BLUEPEG Then
                            ' Comma delimiters also split every comma decimal in two, so the pairs are
                            ' joined again. Example: "12:00,21,5,45,0" splits into 12:00 / 21 / 5 / 45
                            ' / 0 and becomes sParts(1) = "21,5" and sParts(2) = "45,0". This assumes
                            ' every value carries a decimal part.
                            sParts(1) = sParts(1) & "," & sParts(2)
                            sParts(2) = sParts(3) & "," & sParts(4)
                        ElseIf nSensorType = SENSOR_TRACKER Then
                            ' Type 80 has five values, so fields 1 to 10 are joined back into
                            ' positions 1 to 5. The joins must run lowest index first, because each
                            ' one overwrites a slot that only earlier joins have already read.
                            sParts(1) = sParts(1) & "," & sParts(2)
                            sParts(2) = sParts(3) & "," & sParts(4)
                            sParts(3) = sParts(5) & "," & sParts(6)
                            sParts(4) = sParts(7) & "," & sParts(8)
                            sParts(5) = sParts(9) & "," & sParts(10)
                        End If
                    End If
                    ' Three parse paths. With the machine decimal "." and a period-less file, values
                    ' go through DblFromEuro. With the machine decimal "," and a file using periods,
                    ' they go through DblFromUS. Every other mix uses CDbl, which parses with the
                    ' current culture's decimal separator.
                    If (sRegionalDecimal = ".") And nFromBL2Log Then
                        ' if it's just old BL2 log
                        ' careful of implied masks
                        sTimeLog(nLogCount - 1) = sParts(0)
                        dTempLog(nLogCount - 1) = DblFromEuro(sParts(1))
                        If nSensorType = SENSOR_TRACKER Then
                            ' MC arrays are written only for type 80. For type 40 they keep whatever
                            ' they held before, and the grid and InfoBox show them only when the type
                            ' is 80.
                            dMc1Log(nLogCount - 1) = DblFromEuro(sParts(2))
                            dMc2Log(nLogCount - 1) = DblFromEuro(sParts(3))
                            dMc3Log(nLogCount - 1) = DblFromEuro(sParts(4))
                            dRhLog(nLogCount - 1) = DblFromEuro(sParts(5))
                        Else
                            dRhLog(nLogCount - 1) = DblFromEuro(sParts(2))
                        End If
                    ElseIf (sRegionalDecimal = "," And Not nFromBL2Log) Then
                        ' should be data written by the BL2 version after 2.2
                        sTimeLog(nLogCount - 1) = sParts(0)
                        dTempLog(nLogCount - 1) = DblFromUS(sParts(1))
                        If nSensorType = SENSOR_TRACKER Then
                            dMc1Log(nLogCount - 1) = DblFromUS(sParts(2))
                            dMc2Log(nLogCount - 1) = DblFromUS(sParts(3))
                            dMc3Log(nLogCount - 1) = DblFromUS(sParts(4))
                            dRhLog(nLogCount - 1) = DblFromUS(sParts(5))
                        Else
                            dRhLog(nLogCount - 1) = DblFromUS(sParts(2))
                        End If
                    Else
                        ' should be data written by the BL2 version after 2.2
                        sTimeLog(nLogCount - 1) = sParts(0)
                        dTempLog(nLogCount - 1) = CDbl(sParts(1))
                        If nSensorType = SENSOR_TRACKER Then
                            dMc1Log(nLogCount - 1) = CDbl(sParts(2))
                            dMc2Log(nLogCount - 1) = CDbl(sParts(3))
                            dMc3Log(nLogCount - 1) = CDbl(sParts(4))
                            dRhLog(nLogCount - 1) = CDbl(sParts(5))
                        Else
                            dRhLog(nLogCount - 1) = CDbl(sParts(2))
                        End If

                    End If
                End If
            End While
        End Using

        Debug.Print("ReadLogFile = " & Format(Now.Subtract(dStart).TotalMilliseconds, "0") & "ms")

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    ' add the column, rows and data to the table
    Private Sub LoadGrid(ByVal sLogFileName As String)
        Dim dStart As Date
        Dim ct As Integer
        Dim ir As Integer
        Dim ah As Double
        Dim emc As Double
        Dim dew As Double

        dStart = Now

        Me.Text = "Log " & sLogFileName
        Grid1.ColumnHeadersVisible = True
        Grid1.RowHeadersVisible = False

        'add the 3 default columns
        ct = 3
        'If sensor type mc, we need 3 more
        If nSensorType = SENSOR_TRACKER Then ct = 6
        'add 1 for AH GPP column if wanted
        If nAhGpp <> 0 Then ct += 1
        'and 1 more for Emc if wanted
        If nEmc <> 0 Then ct += 1
        'and 1 more for Dew if wanted
        If nDew <> 0 Then ct += 1
        'total columns set
        Grid1.ColumnCount = ct

        'set the grid resize mode
        Grid1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        'magic number; leaves enough room to display date time string
        Grid1.Columns(0).FillWeight = 175
        ' disable resize
        Grid1.AllowUserToResizeColumns = False
        Grid1.AllowUserToAddRows = False
        Grid1.AllowUserToOrderColumns = False
        Grid1.AllowUserToResizeRows = False
        Grid1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        ' Set the value type.
        Grid1.Columns(0).ValueType = GetType(Date)
        For ir = 1 To ct - 1
            Grid1.Columns(ir).ValueType = GetType(Double)
        Next

        ' set name of first three columns to default names
        ' set the column names
        ir = 0
        ' Names here and cells below must follow the same order used to count columns: base, MC,
        ' AH, EMC, dewpoint. Example: type 80 with all three options gives 9 columns, with AH at
        ' 6, EMC at 7 and dewpoint at 8.
        Grid1.Columns(ir).Name = "Time"
        ir += 1
        If nCelsius = 0 Then
            Grid1.Columns(ir).Name = "Temp °F"
        Else
            Grid1.Columns(ir).Name = "Temp °C"
        End If
        ir += 1
        Grid1.Columns(ir).Name = "RH %"
        If nSensorType = SENSOR_TRACKER Then
            ' mc columns
            ir += 1
            Grid1.Columns(ir).Name = "MC1 %"
            ir += 1
            Grid1.Columns(ir).Name = "MC2 %"
            ir += 1
            Grid1.Columns(ir).Name = "MC3 %"
        End If
        ' optional columns
        ' add AH column 
        If nAhGpp <> 0 Then
            ir += 1
            Grid1.Columns(ir).Name = "AH GPP"
        End If
        ' and add Emc column if wanted
        If nEmc <> 0 Then
            ir += 1
            Grid1.Columns(ir).Name = "EMC %"
        End If
        ' and optional dew column
        If nDew <> 0 Then
            ir += 1
            If nCelsius = 0 Then
                Grid1.Columns(ir).Name = "Dewpoint °F"
            Else
                Grid1.Columns(ir).Name = "Dewpoint °C"
            End If
        End If

        ' finally add the data into the grid
        If nLogCount < 1 Then
            ' update columncount with pseudo-error message
            Grid1.RowCount = 1
            ' Setting ColumnCount to 1 after the names were set drops every other column, so the
            ' message fills the only cell.
            Grid1.ColumnCount = 1
            Grid1.Item(0, 0).Value = "The log is empty."
        Else
            ' set the number of rows to match the data in file
            Grid1.RowCount = nLogCount
            ' reset & recalc max/min values from the data, only iterate once through the data
            InitMinMax()
            ' add the data into the grid
            For ir = 0 To nLogCount - 1
                ' calc emc, ah, dew for this record
                ah = CalcAh(dTempLog(ir), dRhLog(ir))
                emc = CalcEmc(dTempLog(ir), dRhLog(ir))
                dew = Dewpoint(dTempLog(ir), dRhLog(ir))

                ' AH, EMC and dewpoint are computed once per record and shared by the high/low
                ' tracking and the grid cells. Record 0 is compared again with its own seed
                ' values, which changes nothing.
                CalcMinMax(ir, ah, emc, dew)      ' calc max / min

                ' load data into grid
                Grid1.Item(0, ir).Value = sTimeLog(ir)
                Grid1.Item(1, ir).Value = Format(dTempLog(ir), "0.0")
                Grid1.Item(2, ir).Value = Format(dRhLog(ir), "0.0")
                ' moisture content or not?
                ' set initial offset for next column
                ct = 2
                ' ct restarts at 2 (the RH column) for each row and is raised before each write,
                ' keeping the order used for the column names.
                If nSensorType = SENSOR_TRACKER Then
                    ct += 1
                    Grid1.Item(ct, ir).Value = Format(dMc1Log(ir), "0.0")
                    ct += 1
                    Grid1.Item(ct, ir).Value = Format(dMc2Log(ir), "0.0")
                    ct += 1
                    Grid1.Item(ct, ir).Value = Format(dMc3Log(ir), "0.0")
                End If
                ' optional columns
                ' AH column filled in if wanted
                If nAhGpp <> 0 Then
                    ct += 1
                    Grid1.Item(ct, ir).Value = Format(ah, "0.0")
                End If
                ' Emc column filled in if wanted
                If nEmc <> 0 Then
                    ct += 1
                    Grid1.Item(ct, ir).Value = Format(emc, "0.0")
                End If
                ' Dew column filled in if wanted
                If nDew <> 0 Then
                    ct += 1
                    Grid1.Item(ct, ir).Value = Format(dew, "0.0")
                End If
            Next
            Debug.Print("LoadGrid = " & Format(Now.Subtract(dStart).TotalMilliseconds, "0") & "ms")
        End If
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim myPath As String
        myPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim savFileDialog As New SaveFileDialog()
        savFileDialog.InitialDirectory = myPath
        savFileDialog.Filter = "Text files (*.CSV)|*.CSV"
        savFileDialog.FilterIndex = 1
        savFileDialog.AddExtension = True
        savFileDialog.RestoreDirectory = True
        savFileDialog.CustomPlaces.Add(sAppPath & "\DATA")

        Dim dr As DialogResult = savFileDialog.ShowDialog

        If (dr = System.Windows.Forms.DialogResult.OK) And (savFileDialog.FileName <> "") Then
            'export the log to .csv
            frmBL2App.WriteLogFile(savFileDialog.FileName)
        End If
    End Sub

    'delete the log file on the hard drive
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        If frmBL2App.sLogFilePath = "" Then
            MsgBox("Open a file first.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' DefaultButton2 makes No the default, so pressing Enter keeps the file.
        Dim iResponse As Integer = MsgBox("Do you want to delete " & frmBL2App.sLogFile & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Confirm")
        If iResponse = MsgBoxResult.Yes Then
            ' delete the file from the hard disk
            Kill(frmBL2App.sLogFilePath)

            ' revert the log
            frmBL2App.sLogFilePath = ""
            frmBL2App.sLogFile = ""
            ' With the path cleared, later Delete clicks ask for a file first. A count of 0 and
            ' type &HFF make LoadGrid show the empty message.
            nLogCount = 0
            nSensorType = SENSOR_NOREADING

            LoadGrid(frmBL2App.sLogFile)

        End If

    End Sub

    ' InfoBox displays a message with log high and log low
    Sub InfoBox()
        ' Highs and lows come from the last LoadGrid that had records, while the record count is
        ' read live from nLogCount.
        Dim msg As String = "Reading" & vbTab & vbTab & "High  /  Low" & vbCr & vbCr

        If nCelsius = 0 Then
            msg = msg & "Temp °F" & vbTab & vbTab & Format(maxTemp, "0.0")
            msg = msg & "  /  " & Format(minTemp, "0.0") & vbCr & vbCr
        Else
            msg = msg & "Temp °C" & vbTab & vbTab & Format(maxTemp, "0.0")
            msg = msg & "  /  " & Format(minTemp, "0.0") & vbCr & vbCr
        End If

        msg = msg & "RH %" & vbTab & vbTab & Format(maxRh, "0.0")
        msg = msg & "  /  " & Format(minRh, "0.0") & vbCr & vbCr

        If nSensorType = SENSOR_TRACKER Then
            msg = msg & "MC1 %" & vbTab & vbTab & Format(maxMc1, "0.0")
            msg = msg & "  /  " & Format(minMc1, "0.0") & vbCr & vbCr
            msg = msg & "MC2 %" & vbTab & vbTab & Format(maxMc2, "0.0")
            msg = msg & "  /  " & Format(minMc2, "0.0") & vbCr & vbCr
            msg = msg & "MC3 %" & vbTab & vbTab & Format(maxMc3, "0.0")
            msg = msg & "  /  " & Format(minMc3, "0.0") & vbCr & vbCr
        End If
        If nAhGpp <> 0 Then
            'absolute humidity
            msg = msg & "AH GPP" & vbTab & vbTab & Format(maxAh, "0.0")
            msg = msg & "  /  " & Format(minAh, "0.0") & vbCr & vbCr
        End If
        If nEmc <> 0 Then
            'Equilibrium Moisture Content in %
            msg = msg & "EMC %" & vbTab & vbTab & Format(maxEmc, "0.0")
            msg = msg & "  /  " & Format(minEmc, "0.0") & vbCr & vbCr
        End If
        If nDew <> 0 Then
            ' dewpoint
            If nCelsius = 0 Then
                ' The longer label takes one tab instead of two to line up with the other rows.
                msg = msg & "Dewpoint °F" & vbTab & Format(maxDew, "0.0")
                msg = msg & "  /  " & Format(minDew, "0.0") & vbCr & vbCr
            Else
                msg = msg & "Dewpoint °C" & vbTab & Format(maxDew, "0.0")
                msg = msg & "  /  " & Format(minDew, "0.0") & vbCr & vbCr
            End If
        End If
        msg = msg & "Record Count " & vbTab & Format(nLogCount, "") & vbCr
        MsgBox(msg, MsgBoxStyle.Information, "Log Info")
    End Sub

    ' set initial min / max values
    Sub InitMinMax()
        ' Seeding from the first record keeps every high and low inside the data; seeding from 0
        ' would pin the low at 0 for all-positive readings.
        If nLogCount > 0 Then
            maxTemp = dTempLog(0)               ' start from the first record
            maxRh = dRhLog(0)
            maxMc1 = dMc1Log(0)
            maxMc2 = dMc2Log(0)
            maxMc3 = dMc3Log(0)
            maxAh = CalcAh(dTempLog(0), dRhLog(0))
            maxEmc = CalcEmc(dTempLog(0), dRhLog(0))
            maxDew = Dewpoint(dTempLog(0), dRhLog(0))
        Else
            maxTemp = 0
            maxRh = 0
            maxMc1 = 0
            maxMc2 = 0
            maxMc3 = 0
            maxAh = 0
            maxEmc = 0
            maxDew = 0
        End If
        minTemp = maxTemp
        minRh = maxRh
        minMc1 = maxMc1
        minMc2 = maxMc2
        minMc3 = maxMc3
        minAh = maxAh
        minEmc = maxEmc
        minDew = maxDew
    End Sub

    'calculate the derived maximum or minimum from the current log record
    Sub CalcMinMax(ByVal n As Integer, ByVal dAh As Double, ByVal dEmc As Double, ByVal dDew As Double)
        If maxTemp < dTempLog(n) Then maxTemp = dTempLog(n)
        If minTemp > dTempLog(n) Then minTemp = dTempLog(n)
        ' MC extremes are tracked only for type 80, matching where the MC arrays are filled. AH,
        ' EMC and dewpoint are always tracked, but InfoBox shows them only when their option is
        ' on.
        If nSensorType = SENSOR_TRACKER Then
            If maxMc1 < dMc1Log(n) Then maxMc1 = dMc1Log(n)
            If minMc1 > dMc1Log(n) Then minMc1 = dMc1Log(n)
            If maxMc2 < dMc2Log(n) Then maxMc2 = dMc2Log(n)
            If minMc2 > dMc2Log(n) Then minMc2 = dMc2Log(n)
            If maxMc3 < dMc3Log(n) Then maxMc3 = dMc3Log(n)
            If minMc3 > dMc3Log(n) Then minMc3 = dMc3Log(n)
        End If
        If maxRh < dRhLog(n) Then maxRh = dRhLog(n)
        If minRh > dRhLog(n) Then minRh = dRhLog(n)
        ' optional AH GPP
        If maxAh < dAh Then maxAh = dAh
        If minAh > dAh Then minAh = dAh
        ' optional EMC
        If maxEmc < dEmc Then maxEmc = dEmc
        If minEmc > dEmc Then minEmc = dEmc
        ' optional dewpoint
        If maxDew < dDew Then maxDew = dDew
        If minDew > dDew Then minDew = dDew
    End Sub
End Class
