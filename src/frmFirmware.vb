Imports System.IO

Public Class frmFirmware

    ''' <summary>
    ''' One row per block message, 100 bytes each, indexed by iTest; rows run 0 to 172 for the 172
    ''' blocks sent.
    ''' </summary>
    Public bTest(172, 99) As Byte
    Private iTest As Integer = 0

    Public bTest2(172, 99) As Byte
    Public iTest2 As Integer = 0

    Private Function LoadHexFile(ByVal sFileSpec As String, ByRef bMemory() As Byte, ByRef nMemCount As Integer) As Integer
        Try
            'Just program an entire 64K range, initialized to FF
            ReDim bMemory(65535)

            Dim nIndex As Integer
            For nIndex = 0 To bMemory.Length - 1
                bMemory(nIndex) = &HFF
            Next

            'Initializes the memory range count variable
            nMemCount = 0

            'Extended base address of the following data records
            Dim nBaseAddr As Integer = 0

            'Open the caller specified hex file
            Using sr As StreamReader = File.OpenText(sFileSpec)
                Dim s As String 'To stuff each hex file record into

                'Get lines until EOF
                Do While sr.Peek() > -1
                    'Get the next line
                    s = sr.ReadLine()

                    Dim sRectyp As String
                    ' Only the second digit of the two-digit record type field is read, so types
                    ' 00, 01 and 04 are told apart by one character.
                    sRectyp = Mid(s, 9, 1) 'Record type

                    Dim nAddr As Integer

                    nAddr = 0

                    If sRectyp = "4" Then
                        'Extended Address Record
                        '  Only data records in the low 64K (base address 0) are loaded.
                        nBaseAddr = CInt("&h" & Mid(s, 10, 1)) * 256 * 16
                        nBaseAddr = nBaseAddr + CInt("&h" & Mid(s, 11, 1)) * 256
                        nBaseAddr = nBaseAddr + CInt("&h" & Mid(s, 12, 1)) * 16
                        nBaseAddr = nBaseAddr + CInt("&h" & Mid(s, 13, 1))
                        ' The base is doubled, e.g. data "0001" gives 2. Any nonzero base makes
                        ' later data records be skipped until a record sets it back to 0.
                        nBaseAddr = nBaseAddr * 2
                    ElseIf sRectyp = "0" Then
                        'Data Record
                        If nBaseAddr = 0 Then
                            ' The address is the four hex digits after the length, e.g.
                            ' ":10010000..." gives address 256 and length 16.
                            nAddr = CInt("&h" & Mid(s, 4, 1)) * 256 * 16
                            nAddr = nAddr + CInt("&h" & Mid(s, 5, 1)) * 256
                            nAddr = nAddr + CInt("&h" & Mid(s, 6, 1)) * 16
                            nAddr = nAddr + CInt("&h" & Mid(s, 7, 1))
                            Dim nRecLen As Integer
                            nRecLen = CInt("&h" & Mid(s, 2, 1)) * 16
                            nRecLen = nRecLen + CInt("&h" & Mid(s, 3, 1))

                            'Stuff the bMemory array with the record
                            Dim nIndex2 As Integer
                            For nIndex2 = 0 To (nRecLen - 1)
                                ' Data starts at column 10, two digits per byte. A record running
                                ' past FFFF throws, and the Catch reports it and returns 1.
                                bMemory(nAddr + nIndex2) = CInt("&h" & Mid(s, 10 + (nIndex2 * 2), 1)) * 16
                                bMemory(nAddr + nIndex2) += CInt("&h" & Mid(s, 11 + (nIndex2 * 2), 1))
                            Next

                            'Increment the memory range count
                            nMemCount += nRecLen
                        End If
                    ElseIf sRectyp = "1" Then
                        'EOF record
                        Exit Do
                    Else
                        MsgBox("ERROR: The HEX file contains an unhandled record type: " & sRectyp, MsgBoxStyle.Critical)
                        Return 1
                    End If
                Loop
            End Using

            'Return success
            Return 0
        Catch ex As Exception
            MsgBox("ERROR: LoadHexFile: " & ex.Message, MsgBoxStyle.Critical)
            Return 1
        End Try
    End Function

    'Programs the memory image into the BL2, one block of 96 data bytes at a time,
    '  then sends the final checksums to start the firmware.
    Private Function ProgramFirmware(ByRef bMemory() As Byte, ByRef nMemCount As Integer) As Integer
        Try
            Dim bMsg(99), bReply() As Byte
            Dim bByte0 As Byte
            Dim bByte1 As Byte
            Dim bByte2 As Byte
            Dim nGroupIndex As Integer

            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 172
            ProgressBar1.Value = 0
            ProgressBar1.Step = 1 'set the amount by which the value property increases when you call performstep.

            'Running checksums of byte 0, byte 1 and byte 2 of every word
            Dim bChk0 As Byte = 0
            Dim bChk1 As Byte = 0
            Dim bChk2 As Byte = 0

            iTest = 0
            ' 172 blocks read image bytes 0 to 22015, matching ProgressBar1.Maximum of 172.
            For nGroup = 0 To 171

                Dim bChkb3 As Byte = 0 'block checksum variable
                Dim nBufIndex3 As Integer = 0

                bMsg(0) = Asc("*") 'binary write command

                ' The device address steps by 64 while the image offset steps by 128 per block.
                ' Block 1 gives &H2B40, sent as 43 and 64; block 171 gives &H55C0.
                bMsg(1) = ((&H2B00 + nGroup * 64) \ 256) 'block address high byte
                bMsg(2) = ((&H2B00 + nGroup * 64) Mod 256) 'block address low byte
                nBufIndex3 = 3
                Debug.Print(Format(&H2B00 + nGroup * 64, "") & ", " & Format(bMsg(1), "") & ", " & Format(bMsg(2), ""))

                ' Each 4-byte group sends bytes 2, 1, 0 in that order and drops byte 3, so 32
                ' groups give 96 data bytes in bMsg(3) to bMsg(98).
                For nGroupIndex = 0 To 127 Step 4
                    bByte2 = bMemory(nGroup * 128 + nGroupIndex + 2)
                    bChkb3 = bChkb3 Xor bByte2 'bChkb3 is the block checksum byte
                    bMsg(nBufIndex3) = bByte2
                    nBufIndex3 = nBufIndex3 + 1

                    bByte1 = bMemory(nGroup * 128 + nGroupIndex + 1)
                    bChkb3 = bChkb3 Xor bByte1
                    bMsg(nBufIndex3) = bByte1
                    nBufIndex3 = nBufIndex3 + 1

                    bByte0 = bMemory(nGroup * 128 + nGroupIndex + 0)
                    bChkb3 = bChkb3 Xor bByte0
                    bMsg(nBufIndex3) = bByte0
                    nBufIndex3 = nBufIndex3 + 1

                    ' These run across all blocks and are not reset per block, unlike bChkb3.
                    bChk0 = bChk0 Xor bByte0
                    bChk1 = bChk1 Xor bByte1
                    bChk2 = bChk2 Xor bByte2
                Next

                ' nBufIndex3 is 99 here, the last slot of the 100-byte message.
                bMsg(nBufIndex3) = bChkb3 'add the CHKsum at the end of EVERY block

                'Expected confirmation of each block
                Dim bReplyEOL() As Byte = System.Text.Encoding.ASCII.GetBytes("*K" & vbCrLf)

                'Write the block to the BL2
                If frmBL2App.SetMsgBinary(bMsg, bReplyEOL) <> 0 Then
                    Dim sMsg As String = "ERROR: Programming failed at block " & Format(nGroup, "") & "."
                    sMsg += vbCr & vbCr & "Remove the BL2 from the USB port to reset it and try again."
                    MsgBox(sMsg, MsgBoxStyle.Critical)
                    Return 1
                End If
                For nGroupIndex = 0 To 99
                    bTest(iTest, nGroupIndex) = bMsg(nGroupIndex) 'debug
                    Debug.Print("BLOCK = " & Format(iTest, "") & ", BYTE = " & Format(nGroupIndex, ""))
                Next

                iTest += 1
                ProgressBar1.PerformStep()
            Next

            'START THE BL2 firmware when done
            ReDim bMsg(2)

            bChk1 = bChk1 Xor &HAA
            ' The final 3-byte message carries the masked running checksums; bChk2 is folded into
            ' bChk0 rather than sent on its own.
            bChk0 = bChk0 Xor bChk2 Xor &H55
            bMsg(0) = Asc("%") 'dec 37, hex 25
            bMsg(1) = bChk1
            bMsg(2) = bChk0

            Dim sReplyOK As String, sReplyBAD As String
            sReplyOK = "%xsum ok wait    " & vbCrLf & vbFormFeed & "BL"
            sReplyBAD = "%xsum no match"
            frmBL2App.SendBinaryCmd(bMsg)
            ' Waits for as many bytes as the 22-character success reply. The failure text is
            ' matched only on its first 14 characters.
            bReply = frmBL2App.WaitForBinaryReply(Len(sReplyOK), 2000)
            Dim sReplyText As String = System.Text.Encoding.ASCII.GetString(bReply, 0, bReply.Length)
            If Strings.Left(sReplyText, Len(sReplyOK)) = sReplyOK Then
                'Programming succeeded
                Dim sMsg As String = "SUCCESS: The BL2 has been programmed successfully."
                MsgBox(sMsg, MsgBoxStyle.Information)
                Return 0
            ElseIf Strings.Left(sReplyText, Len(sReplyBAD)) = sReplyBAD Then
                'Programming failed
                Dim sMsg As String = "ERROR: Programming failed, bad final checksum."
                sMsg += vbCr & vbCr & "Remove the BL2 from the USB port to reset it and try again."
                MsgBox(sMsg, MsgBoxStyle.Critical)
                Return 1
            Else
                'Programming failed
                Dim sMsg As String = "ERROR: Programming failed, unknown result."
                sMsg += vbCr & vbCr & "Remove the BL2 from the USB port to reset it and try again."
                MsgBox(sMsg, MsgBoxStyle.Critical)
                Return 1
            End If
        Catch ex As Exception
            MsgBox("ERROR: ProgramFirmware: " & ex.Message, MsgBoxStyle.Critical)
            Return 1
        End Try
    End Function

    Private Sub frmFirmware_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sHelp As String

        sHelp = "Use this function to program new firmware into a BL2 device."
        sHelp += vbCr & vbCr & "Click Open to select a firmware file and begin programming."

        lblHelp.Text = sHelp
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        'Shows a dialog to prompt the operator to select a file to open.
        Dim fd As New OpenFileDialog()
        fd.InitialDirectory = sAppPath
        fd.Filter = "Intel HEX files (*.hex)|*.hex"
        fd.FilterIndex = 1
        fd.AddExtension = True
        fd.RestoreDirectory = True
        fd.CustomPlaces.Add(sAppPath)
        Dim fdResult As DialogResult = fd.ShowDialog()

        'Leave the function if the user did not click OK or if there is no specified file
        If fdResult <> DialogResult.OK Or fd.FileName = "" Then
            Exit Sub
        End If

        'Confirm programming request
        Dim ri As Integer = MsgBox("Program the BL2 device firmware - Are you sure?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Confirm")
        ' DefaultButton2 makes No the default.
        If ri <> MsgBoxResult.Yes Then Exit Sub

        'Load the specified firmware hex file
        Dim bMemory() As Byte = {}, nMemCount As Integer
        If LoadHexFile(fd.FileName, bMemory, nMemCount) <> 0 Then Exit Sub

        'Program the firmware
        If frmBL2App.PortOpen Then
            ProgramFirmware(bMemory, nMemCount)
            frmBL2App.PortClose()
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        'User clicked cancel
        Me.Close()
    End Sub

    Private Function IsByteArrayEqualTest(ByVal a() As Byte, ByVal b() As Byte, ByVal nStart As Integer, ByVal nStop As Integer) As Boolean
        'compare
        'return false if they are the different
        'return true if they are the same

        'if arry 1 is longer than arry 2 then return false
        If a.Length > b.Length Then Return False

        Dim nVar As Integer = 0
        ' Compares the inclusive range nStart to nStop. The length check only rejects a being
        ' longer than b.
        For nVar = nStart To nStop
            If a(nVar) = b(nVar) Then
                'do nothing
            Else
                Return False
            End If
        Next
        Return True
    End Function
End Class
