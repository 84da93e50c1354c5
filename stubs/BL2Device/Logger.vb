' Stand-in for the BL2 logger itself: its state (status memory, serial number, clock, description,
' interval, alarm limits, log records, firmware image) and its answers to every command that
' src/ sends over the serial port (see ../shared/DEVICE.md). UsbPlug puts it on a pseudo-terminal.

Public Class Logger

    Public Revision As String = "PBL2r3fix"
    Public SerialNumber As Integer = 1
    Public LogStart As Date = Date.Now
    Public Description As String = ""
    Public Interval As Integer = 1            ' in cycles of 30 s (beep and storage) or 34 s
    Public RhHi As Short = 90 * 256           ' limits as 8.8 fixed point, °C for temperatures
    Public RhLo As Short = 10 * 256
    Public TempHi As Short = 50 * 256
    Public TempLo As Short = -10 * 256
    ''' <summary>Status memory; block 0 sends address a as data byte a + 1.</summary>
    Public Mem(255) As Byte
    ''' <summary>Each record is {temperature °C, RH %, MC1, MC2, MC3}.</summary>
    Public Records As New List(Of Double())
    ''' <summary>The current sensor reading, which M reports.</summary>
    Public Reading() As Double = {0, 0, 0, 0, 0}
    ''' <summary>Program memory, 3 bytes (low byte first) an instruction, 2 addresses apart.</summary>
    Public Flash((&H10000 \ 2) * 3 - 1) As Byte
    Public FirmwareBlocks As Integer
    Public Received As New List(Of String)

    Public Const RH_LATCH As Integer = &H39, TEMP_LATCH As Integer = &H3A, HOLD As Integer = &H3B
    Public Const STORAGE As Integer = &H3C, BEEP As Integer = &H3D, EMC_HI As Integer = &H45
    Public Const EMC_LO As Integer = &H47, EMC_LATCH As Integer = &H63, SMALL_MEMORY As Integer = &H7B
    Public Const SENSOR As Integer = &H7E, BATTERY As Integer = &H7F

    Private bIn As New List(Of Byte)
    Private bChk0, bChk1, bChk2 As Byte

    Public Sub New()
        For i As Integer = 0 To 255
            Mem(i) = &HFF
        Next
        For i As Integer = 0 To Flash.Length - 1
            Flash(i) = &HFF
        Next
        Mem(BEEP) = 0
        Mem(SENSOR) = 40
        Mem(BATTERY) = Asc("5")
        Mem(EMC_HI) = 25 : Mem(EMC_HI + 1) = 0
        Mem(EMC_LO) = 5 : Mem(EMC_LO + 1) = 0
    End Sub

    Public ReadOnly Property Is32k As Boolean
        Get
            Return Revision.StartsWith("PBL3")
        End Get
    End Property

    ''' <summary>Entries of 4 bytes a record: 1 for sensor 40, 2 for sensor 80.</summary>
    Private ReadOnly Property EntriesPerRecord As Integer
        Get
            Return If(Mem(SENSOR) = 80, 2, 1)
        End Get
    End Property

    ''' <summary>The block that the device never sends, and the last one.</summary>
    Private Sub BlockRange(ByRef nSkip As Integer, ByRef nLast As Integer)
        If Is32k Then
            nSkip = 256 : nLast = 509
        Else
            nSkip = 128 : nLast = If(Mem(SMALL_MEMORY) <> 0, 127, 255)
        End If
    End Sub

    Public ReadOnly Property Capacity As Integer
        Get
            Dim nSkip, nLast As Integer
            BlockRange(nSkip, nLast)
            If nLast >= nSkip Then nLast -= 1
            Return nLast * 64 \ EntriesPerRecord
        End Get
    End Property

    ''' <summary>Logs a reading while there is room, tripping the latch of any limit it passes.</summary>
    Public Sub LogRecord(dRecord() As Double)
        If Records.Count >= Capacity Then Return
        ReDim Preserve dRecord(4)
        Records.Add(dRecord)
        Reading = dRecord
        If dRecord(1) > RhHi / 256 Or dRecord(1) < RhLo / 256 Then Mem(RH_LATCH) = 0
        If dRecord(0) > TempHi / 256 Or dRecord(0) < TempLo / 256 Then Mem(TEMP_LATCH) = 0
        If Mem(SENSOR) = 80 Then
            For i As Integer = 2 To 4
                If dRecord(i) > Fp(Mem, EMC_HI) Or dRecord(i) < Fp(Mem, EMC_LO) Then Mem(EMC_LATCH) = 0
            Next
        End If
    End Sub

    Private Shared Function Fp(b() As Byte, i As Integer) As Double
        Return CShort(b(i) * 256 + b(i + 1) - If(b(i) > 127, 65536, 0)) / 256
    End Function

    Private Shared Function Hi(n As Integer) As Byte
        Return CByte((n >> 8) And &HFF)
    End Function

    Private Shared Function Lo(n As Integer) As Byte
        Return CByte(n And &HFF)
    End Function

    ''' <summary>The 258 data bytes of a block: a count of 4-byte entries, then the entries.</summary>
    Public Function BlockData(nBlock As Integer) As Byte()
        Dim d(257) As Byte
        If nBlock = 0 Then
            d(0) = 64
            Array.Copy(Mem, 0, d, 1, 256)
            Return d
        End If
        Dim nSkip, nLast As Integer
        BlockRange(nSkip, nLast)
        If nBlock = nSkip Or nBlock > nLast Then Return d
        Dim nPerBlock As Integer = 64 \ EntriesPerRecord
        Dim nFirst As Integer = (nBlock - 1 - If(nBlock > nSkip, 1, 0)) * nPerBlock
        Dim nCount As Integer = Math.Max(0, Math.Min(nPerBlock, Records.Count - nFirst))
        d(0) = CByte(nCount * EntriesPerRecord)
        For k As Integer = 0 To nCount - 1
            Dim r() As Double = Records(nFirst + k)
            If Mem(SENSOR) = 80 Then
                ' MC1-3 and RH: a whole byte, then the fraction in the high nibble of the next; the
                ' low nibbles of the 2nd, 4th and 6th bytes hold the temperature, 1/16 °C steps.
                Dim t As Integer = CInt(Math.Round(r(0) * 16)) * 16
                Dim nTemp() As Integer = {(t >> 12) And &HF, (t >> 8) And &HF, (t >> 4) And &HF, 0}
                Dim nValue() As Integer = {2, 3, 4, 1}
                For j As Integer = 0 To 3
                    Dim m As Integer = CInt(Math.Round(r(nValue(j)) * 16))
                    d(1 + k * 8 + j * 2) = Lo(m >> 4)
                    d(2 + k * 8 + j * 2) = CByte(((m And &HF) << 4) Or nTemp(j))
                Next
            Else
                Dim t As Integer = CInt(Math.Round(r(0) * 256)), h As Integer = CInt(Math.Round(r(1) * 256))
                d(1 + k * 4) = Hi(t) : d(2 + k * 4) = Lo(t)
                d(3 + k * 4) = Hi(h) : d(4 + k * 4) = Lo(h)
            End If
        Next
        Return d
    End Function

    Private Shared Function Ascii(s As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(s)
    End Function

    Private Shared Function Join(ParamArray parts() As Object) As Byte()
        Dim b As New List(Of Byte)
        For Each p As Object In parts
            If TypeOf p Is String Then b.AddRange(Ascii(p)) Else b.AddRange(CType(p, Byte()))
        Next
        Return b.ToArray()
    End Function

    ''' <summary>Commands of fixed length that end in binary bytes, with that length.</summary>
    Private Shared ReadOnly BinaryCommands As New Dictionary(Of String, Integer) From {
        {"GETLOG2 ", 10}, {"GETLOG ", 8}, {"SETINT ", 10}, {"SETRHHI ", 11}, {"SETRHLO ", 11},
        {"SETTEMPHI ", 13}, {"SETTEMPLO ", 13}, {"SETMEM ", 13}, {"*", 100}, {"%", 3}}

    ''' <summary>Takes bytes from the port and returns the answers to the commands they complete.</summary>
    Public Function Feed(bData() As Byte, nCount As Integer) As Byte()
        Dim bOut As New List(Of Byte)
        For i As Integer = 0 To nCount - 1
            bIn.Add(bData(i))
        Next
        Do
            Dim s As String = System.Text.Encoding.GetEncoding(28591).GetString(bIn.ToArray())
            Dim nLen As Integer = 0
            For Each kv In BinaryCommands
                If s.StartsWith(kv.Key, StringComparison.Ordinal) Then nLen = kv.Value : Exit For
            Next
            If nLen = 0 Then nLen = s.IndexOf(ChrW(13)) + 1
            If nLen = 0 Or nLen > s.Length Then Exit Do
            Dim bCmd() As Byte = bIn.GetRange(0, nLen).ToArray()
            bIn.RemoveRange(0, nLen)
            Received.Add(s.Substring(0, nLen))
            bOut.AddRange(Answer(s.Substring(0, nLen), bCmd))
        Loop
        Return bOut.ToArray()
    End Function

    ''' <summary>Set commands are echoed with their final CR replaced by CR LF CR LF.</summary>
    Private Function Answer(sFull As String, b() As Byte) As Byte()
        Dim sCmd As String = If(sFull.EndsWith(vbCr, StringComparison.Ordinal), Left(sFull, sFull.Length - 1), sFull)
        Dim bEcho() As Byte = Join(b.Take(b.Length - 1).ToArray(), vbCrLf & vbCrLf)
        Select Case True
            Case sCmd = "P"
                Return Ascii(Left(Revision, 22).PadRight(22) & vbCrLf)
            Case sCmd = "GETSN"
                Return Ascii("GETSN " & CStr(SerialNumber).PadLeft(4) & vbCrLf)
            Case sCmd = "GETTIME"
                Return Ascii("GETTIME " & LogStart.ToString("yyMMddHHmm") & vbCrLf)
            Case sCmd = "GETDESC"
                Return Ascii("GETDESC " & Left(Description, 32).PadRight(32) & vbCrLf)
            Case sCmd = "GETINT"
                Return Join("GETINT ", {Hi(Interval), Lo(Interval)}, vbCrLf)
            Case sCmd = "GETTEMPHI", sCmd = "GETTEMPLO", sCmd = "GETRHHI", sCmd = "GETRHLO"
                Dim n As Short = If(sCmd = "GETTEMPHI", TempHi, If(sCmd = "GETTEMPLO", TempLo, If(sCmd = "GETRHHI", RhHi, RhLo)))
                Return Join(sCmd & " ", {Hi(n), Lo(n)}, vbCrLf)
            Case sCmd.StartsWith("GETLOG2 ")
                Return Join("GETLOG2 ", {b(8)}, " !@#$", BlockData(b(8) * 256 + b(9)), "%^&*" & vbCrLf)
            Case sCmd.StartsWith("GETLOG ")
                Return Join("GETLOG  !@#$", BlockData(b(7)), "%^&*" & vbCrLf)
            Case sCmd = "M"
                Return Ascii(Measurement() & vbCrLf & vbCrLf)
            Case sCmd = "CLRLOG"
                Records.Clear()
            Case sCmd.StartsWith("SETSN ")
                SerialNumber = CInt(Mid(sCmd, 7))
            Case sCmd.StartsWith("SETTIME ")
                LogStart = Date.ParseExact(Mid(sCmd, 9, 10), "yyMMddHHmm", Nothing)
            Case sCmd.StartsWith("SETDESC ")
                Description = Mid(sCmd, 9, 32).TrimEnd()
            Case sCmd = "SETLEDLA", sCmd = "SETLEDME"
                Mem(HOLD) = If(sCmd = "SETLEDLA", 0, &HFF)
            Case sCmd.StartsWith("SETINT ")
                Interval = b(7) * 256 + b(8)
            Case sCmd.StartsWith("SETRH"), sCmd.StartsWith("SETTEMP")
                Dim n As Short = CShort(Fp(b, b.Length - 3) * 256)
                Select Case Left(sFull, b.Length - 3)
                    Case "SETRHHI " : RhHi = n
                    Case "SETRHLO " : RhLo = n
                    Case "SETTEMPHI " : TempHi = n
                    Case "SETTEMPLO " : TempLo = n
                End Select
            Case sCmd.StartsWith("SETMEM ")
                Mem(b(9)) = b(11)
            Case sCmd.StartsWith("*")
                Return ProgramBlock(b)
            Case sCmd.StartsWith("%")
                Dim fOk As Boolean = b(1) = (bChk1 Xor &HAA) And b(2) = (bChk0 Xor bChk2 Xor &H55)
                bChk0 = 0 : bChk1 = 0 : bChk2 = 0
                Return Ascii(If(fOk, "%xsum ok wait    " & vbCrLf & vbFormFeed & "BL", "%xsum no match" & vbCrLf))
            Case Else
                Return {}
        End Select
        Return bEcho
    End Function

    ''' <summary>A firmware block: address, 32 instructions sent high byte first, their XOR.</summary>
    Private Function ProgramBlock(b() As Byte) As Byte()
        Dim bXor As Byte = 0
        For i As Integer = 3 To 98
            bXor = bXor Xor b(i)
        Next
        If bXor <> b(99) Then Return Ascii("*E" & vbCrLf)
        Dim nOffset As Integer = ((b(1) * 256 + b(2)) \ 2) * 3
        For i As Integer = 0 To 31
            For j As Integer = 0 To 2
                Flash(nOffset + i * 3 + j) = b(3 + i * 3 + 2 - j)
            Next
            bChk2 = bChk2 Xor b(3 + i * 3)
            bChk1 = bChk1 Xor b(4 + i * 3)
            bChk0 = bChk0 Xor b(5 + i * 3)
        Next
        FirmwareBlocks += 1
        Return Ascii("*K" & vbCrLf)
    End Function

    ''' <summary>M: one line of 4-character fields, " S ", " T ", " H " and " EMC " 7 apart.</summary>
    Private Function Measurement() As String
        Dim f = Function(d As Double) Format(d, "0").PadLeft(4)
        Return "M N " & f(SerialNumber) & " B " & Chr(Mem(BATTERY)) & " S " & f(Mem(SENSOR)) &
            " T " & f(Reading(0)) & " H " & f(Reading(1)) & " EMC " & f(Reading(2)) &
            " MC2 " & f(Reading(3)) & " MC3 " & f(Reading(4)) & " INT " & f(Interval)
    End Function

End Class
