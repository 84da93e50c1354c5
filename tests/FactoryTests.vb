Public Class FactoryTests

    ''' <summary>An Intel HEX file: data in the low 64K, one record behind a nonzero extended
    ''' address (which the loaders skip), and its image as they read it.</summary>
    Private Shared Function WriteHex(image() As Byte) As String
        Dim sb As New Text.StringBuilder
        ' Writes one record: byte count, 16-bit address high byte first, type, data, then the
        ' two's complement of the byte sum so the whole record sums to zero mod 256; the end
        ' record (0, 1, {}) sums to 1, so its checksum is FF.
        Dim line = Sub(nAddr As Integer, nType As Integer, data() As Byte)
                       Dim b As New List(Of Byte) From {CByte(data.Length), CByte(nAddr \ 256), CByte(nAddr Mod 256), CByte(nType)}
                       b.AddRange(data)
                       b.Add(CByte((256 - b.Sum(Function(x) CInt(x)) Mod 256) Mod 256))
                       sb.Append(":" & String.Concat(b.Select(Function(x) x.ToString("X2"))) & vbCrLf)
                   End Sub
        ' Bytes no record covers stay FF in the image, including the 32 bytes between each 16-byte
        ' record and the next.
        For i As Integer = 0 To image.Length - 1
            image(i) = &HFF
        Next
        ' Records start every 48 bytes from 0 through 21984, so data ends at byte 21999; in the
        ' record at 48, byte 1 is (48 \ 16 * 7 + 13) Mod 256 = 34.
        For nAddr As Integer = 0 To 22000 Step 48
            Dim data(15) As Byte
            For i As Integer = 0 To 15
                data(i) = CByte((nAddr \ 16 * 7 + i * 13) Mod 256)
                image(nAddr + i) = data(i)
            Next
            line(nAddr, 0, data)
        Next
        ' The type 4 record moves the upper address to 1, putting the four bytes at 16 outside the
        ' low 64K, so the image leaves them out; the second type 4 returns to 0 before the end
        ' record.
        line(0, 4, {0, 1})
        line(16, 0, {1, 2, 3, 4})
        line(0, 4, {0, 0})
        line(0, 1, {})
        ' A fixed name in the current directory, so each call overwrites the previous file.
        Dim sPath As String = IO.Path.GetFullPath("firmware.hex")
        IO.File.WriteAllText(sPath, sb.ToString())
        Return sPath
    End Function

    ''' <summary>Opens the hex file in the firmware loader and answers its confirmation.</summary>
    Private Shared Function Program(dev As Logger, sHex As String, answer As DialogResult) As frmFirmware
        ' f is set on the UI thread and returned once Run has finished.
        Dim f As frmFirmware = Nothing
        WithLogger(dev, Sub() Run(Sub()
                                      f = Shown(Global.Zenlenor.BL2.My.MyProject.Forms.frmFirmware)
                                      ' The path must be in place before the click, as the
                                      ' button's file dialog takes it from FilePath; the nested
                                      ' Run clears Messages, so afterwards they hold only this
                                      ' click's boxes.
                                      FilePath = sHex
                                      Run(Sub() Click(f, "btnOpen"), answer)
                                  End Sub))
        Return f
    End Function

    <Fact>
    Public Sub FirmwareLoaderProgramsTheImage()
        Dim image(65535) As Byte
        Dim sHex As String = WriteHex(image)
        Dim dev = NewLogger("PBL3", 40)
        ' Answering No to the confirmation must send no block.
        Program(dev, sHex, DialogResult.No)
        Assert.Equal(0, dev.FirmwareBlocks)
        ' An extended segment address record, which the loader does not handle.
        IO.File.WriteAllText("segment.hex", ":020000021000EC" & vbCrLf & IO.File.ReadAllText(sHex))
        ' The test expects the loader to stop with the type 2 error before any block reaches the
        ' logger.
        Program(dev, IO.Path.GetFullPath("segment.hex"), DialogResult.Yes)
        Assert.Equal("ERROR: The HEX file contains an unhandled record type: 2", Messages.Last())
        Assert.Equal(0, dev.FirmwareBlocks)
        ' Answered Yes, the plain file is programmed, and exactly the confirmation and the success
        ' box are recorded.
        Dim f = Program(dev, sHex, DialogResult.Yes)
        Assert.Equal({"Program the BL2 device firmware - Are you sure?", "SUCCESS: The BL2 has been programmed successfully."}, Messages)
        Run(Sub() f.Dispose())
        ' 172 blocks of 128 bytes span 22016 bytes, the fewest that reach byte 21999; 171 would
        ' end at 21887.
        Assert.Equal(172, dev.FirmwareBlocks)
        ' Each 128-byte block fills 96 flash bytes from the base, keeping the first three of every
        ' four bytes; image byte 130 is block 1, group 0, byte 2, at base + 96 + 0 + 2 = base +
        ' 98. Every fourth byte goes unchecked.
        For a As Integer = 0 To 172 * 128 - 1
            If a Mod 4 < 3 Then Assert.Equal(image(a), dev.Flash(&H1580 * 3 + (a \ 128) * 96 + ((a Mod 128) \ 4) * 3 + a Mod 4))
        Next
    End Sub

    <Fact>
    Public Sub Form1BuildsTheRecordsTheFirmwareLoaderSends()
        ' The all-zero array only gives WriteHex somewhere to write; this test compares records,
        ' not the image.
        Dim sHex As String = WriteHex(New Byte(65535) {})
        Dim dev = NewLogger("PBL3", 40)
        Dim f As frmFirmware = Program(dev, sHex, DialogResult.Yes)
        Run(Sub()
                ' Reset so the 173 checked below counts only what Form1's run adds.
                f.iTest2 = 0
                Dim dev1 As New Form1()
                dev1.TestLoad(sHex)
                dev1.Test()
                dev1.Dispose()
            End Sub)
        ' 173 is the 172 data records, compared over their first 100 bytes, plus one closing
        ' record.
        Assert.Equal(173, f.iTest2)
        For r As Integer = 0 To 171
            For i As Integer = 0 To 99
                Assert.Equal(f.bTest(r, i), f.bTest2(r, i))
            Next
        Next
        ' The closing record must be '%' and then the characters at positions 1 and 2 of the last
        ' command the logger received.
        Dim sCheck As String = dev.Received.Last()
        Assert.Equal({Asc("%"), AscW(sCheck(1)), AscW(sCheck(2))}, {f.bTest2(172, 0), f.bTest2(172, 1), f.bTest2(172, 2)})
        Run(Sub() f.Dispose())
    End Sub

    <Fact>
    Public Sub InitTestChecksTheLoggerAndSetsItUp()
        ' The report is deleted first, so the text read below comes from this run alone.
        Dim dev = NewLogger("PBL2r3fix", 40, {21.5, 45})
        IO.File.Delete("SN41-INIT.TXT")
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      f.txtSn.Text = "41"
                                      Click(f, "btnInitTest")
                                      ' The tick is called directly rather than waiting for the
                                      ' timer; its boxes get OK, then Yes, and the Yes to the
                                      ' increment question, the second box, moves the field from
                                      ' 41 to 42.
                                      Run(Sub() CallPrivate(f, "Timer1_Tick", Nothing, EventArgs.Empty), DialogResult.OK, DialogResult.Yes)
                                      Click(f, "btnInitTest")
                                      Assert.Equal("42", f.txtSn.Text)
                                  End Sub))
        Dim sReport As String = IO.File.ReadAllText("SN41-INIT.TXT")
        ' The reading step reports record 21.5, 45 as T 22 and H 45.
        For Each sStep In {"PASSED GetM  S   40 T   22 H   45 EMC", "PASSED ClrLog", "PASSED SetSn 41", "PASSED GetSn 41", "PASSED StartNewLog 41"}
            Assert.Contains(sStep, sReport)
        Next
        Assert.Equal("Increment to next Serial Number?", Messages(1))
        ' Afterwards the logger holds serial 41, interval 1, the description SN41 TEST and no
        ' records.
        Assert.Equal({41, 1}, {dev.SerialNumber, dev.Interval})
        Assert.Equal("SN41 TEST", dev.Description)
        Assert.Empty(dev.Records)
    End Sub

    <Fact>
    Public Sub InitTestWantsASerialNumberAndWaitsForALogger()
        Run(Sub()
                Dim f = MainWindow()
                f.txtSn.Text = "9999"
                ' 9999 is refused with a message before any logger is looked for.
                Click(f, "btnInitTest")
                Assert.Equal({"Enter a serial number 1-9999 first!"}, Messages)
                f.txtSn.Text = "5"
                Click(f, "btnInitTest")
                ' With nothing plugged in, the tick only reports it in the status and leaves
                ' Timer1 running.
                CallPrivate(f, "Timer1_Tick", Nothing, EventArgs.Empty)
                Assert.Equal("TestMode: No BL2 plugged in", f.txtStatus.Text)
                Assert.True(f.Timer1.Enabled)
                ' The third click shows no box, so Messages still holds only the first.
                Click(f, "btnInitTest")
                Assert.Single(Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub TimingTestWritesItsReportAndOneCsvRowARead()
        Dim dev = NewLogger("PBL2r3", 40, {21.5, 45}, {22, 46})
        ' Deleted so the CSV below starts again from its header.
        IO.File.Delete("BL2-TIMING.CSV")
        Dim sTiming As String = Nothing
        WithLogger(dev, Sub() Run(Sub()
                                      Dim f = MainWindow()
                                      ' The test expects Count to match the two records and
                                      ' Interval the logger's 2 from NewLogger.
                                      Click(f, "btnTimingTest")
                                      Click(f, "btnTimingTest")
                                      ' The report's name is the log file's with .txt replaced by
                                      ' .TIMING.txt, so it exists only when a log was saved.
                                      sTiming = f.sLogFile.Replace(".txt", ".TIMING.txt")
                                  End Sub))
        Assert.Contains("Count" & vbTab & vbTab & "2" & vbCr & "Interval" & vbTab & vbTab & "2" & vbCr & "Cycle" & vbTab & vbTab & "34", IO.File.ReadAllText(sTiming))
        Dim sRows() As String = IO.File.ReadAllLines("BL2-TIMING.CSV")
        ' A header line plus one row for the read, its data row starting with serial 1234.
        Assert.Equal(3, sRows.Length)
        Assert.StartsWith("Serial num" & vbTab & "Read start" & vbTab, sRows(0))
        Assert.StartsWith("1234" & vbTab, sRows(2))
        Assert.Equal(2, Messages.Count)
        ' An empty log saves no log file, so there is no name for the report.
        WithLogger(NewLogger("PBL2r3", 40), Sub() Run(Sub() Click(MainWindow(), "btnTimingTest")))
        ' With no file for it, the report text is shown in the single message box, yet the CSV
        ' still gains a row, making 4 lines.
        Assert.StartsWith("Serial num" & vbTab & "1234" & vbCr, Messages.Single())
        Assert.Equal(4, IO.File.ReadAllLines("BL2-TIMING.CSV").Length)
    End Sub

End Class
