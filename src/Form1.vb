' Loads a hex text file into a byte image, packs that image into checksummed records, and talks to
' a serial port. TestLoad fills Memory; Test then cuts Memory into 128-byte blocks, storing each
' as a 100-byte '*' record row in frmFirmware.bTest2, followed by a 3-byte '%' checksum record.
' The port name picked in ComboBox1 is used by OpenCOMport, and received bytes go into a shared
' 256-slot ring read through inqueue.
Imports System.Threading

Public Class Form1
    ''' <summary>
    ''' Filled by TestLoad and read by Test; any 16-bit record address plus its count fits.
    ''' </summary>
    Public Memory(131072) As Byte
    Dim Data(131072) As Byte
    Dim Inputbuffer(300) As Byte
    Dim Outputbuffer(128) As Byte
    Private WithEvents COMPort As New IO.Ports.SerialPort
    Dim Commportname As String
    Dim xsumlow As Byte
    Dim xsumhigh As Byte
    Dim xsumsuperhigh As Byte
    ''' <summary>
    ''' Indices wrap after 255, so slot 256 is unused; a write with 255 bytes unread makes QueueIn
    ''' equal QueueOut, so the queue then reads as empty.
    ''' </summary>
    Private Shared Queue(256) As Byte
    Private Shared QueueIn As Byte = 0
    Private Shared QueueOut As Byte = 0
    Private Shared LastPos As Byte = 0
    ''' <summary>
    ''' Receiver lowers this from 1 to 0 on a 'K' byte, using Interlocked because DataReceived runs
    ''' on a worker thread.
    ''' </summary>
    Private Shared Interlock As Integer = 0
    Public Shared ReadOnly Property readinterlock As Integer
        Get
            Return Interlock
        End Get
    End Property

    ''' <summary>
    ''' The reader moves its index before using the slot; the writer fills the next slot before
    ''' moving its index onto it. Read only after queuenotempty is true, because on an empty queue
    ''' the get moves QueueOut past QueueIn.
    ''' </summary>
    Public Shared Property inqueue As Byte
        Get
            If QueueOut = 255 Then
                QueueOut = 0
            Else
                QueueOut = QueueOut + 1

            End If
            Return Queue(QueueOut)
        End Get

        Set(ByVal value As Byte)
            Dim NextIn As Byte
            If QueueIn = 255 Then
                NextIn = 0
            Else
                NextIn = QueueIn + 1
            End If
            Queue(NextIn) = value
            QueueIn = NextIn
        End Set
    End Property
    ''' <summary>
    ''' Equal indices mean every written slot has been read.
    ''' </summary>
    Public Shared ReadOnly Property queuenotempty As Boolean
        Get
            If QueueIn = QueueOut Then
                Return 0
            Else
                Return 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' An open failure is only shown in a message box; the line settings below still run.
    ''' </summary>
    Private Sub OpenCOMport()
        If COMPort.IsOpen = True Then
            COMPort.Close()
            Application.DoEvents()
            Thread.Sleep(250)
        End If
        COMPort.PortName = Commportname
        COMPort.ReadBufferSize = 2

        COMPort.WriteTimeout = 5000
        Try
            COMPort.Open()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        If COMPort Is Nothing Then Exit Sub

        ' set up the COMport
        COMPort.BaudRate = 9600
        COMPort.DataBits = 8

        COMPort.Parity = IO.Ports.Parity.None
        COMPort.Handshake = IO.Ports.Handshake.None
        ' Pulses RTS and DTR high for 250 ms, then leaves both low.
        COMPort.RtsEnable = True
        COMPort.DtrEnable = True
        Thread.Sleep(250)
        COMPort.RtsEnable = False
        COMPort.DtrEnable = False

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox1.Items.Clear()
        For Each sp As String In My.Computer.Ports.SerialPortNames
            ComboBox1.Items.Add(sp)
        Next

    End Sub
    ''' <summary>
    ''' Builds records from Memory without sending them, appending each as the next bTest2 row and
    ''' advancing iTest2. The xsum fields span all blocks, so they are zeroed first.
    ''' </summary>
    Public Sub Test()
        Dim i As Integer
        Dim temp1 As Integer
        Dim addr As Integer
        Dim pos As Integer
        Dim tempbyte As Byte
        Dim location(2) As Byte
        Dim tempchar(2) As Char
        Dim encode As New System.Text.UTF8Encoding()
        xsumlow = 0
        xsumhigh = 0
        xsumsuperhigh = 0

        pos = 0
        temp1 = 0
        addr = 0
        Do
            tempbyte = 0
            Outputbuffer(0) = Asc("*")
            ' Bytes 1 and 2 hold 11008 plus addr / 2, high byte first: for addr 128, 11072 gives
            ' 43 and 64.
            Outputbuffer(1) = Int((addr / 2 + 11008) / 256)
            temp1 = 11008 + (addr / 2)
            pos = temp1 - Int(Outputbuffer(1) * 256.0)
            Outputbuffer(2) = pos
            i = 3
            ' 32 passes; each 4-byte group sends bytes 2, 1, 0 into Outputbuffer 3 to 98, and its
            ' byte 3 is neither sent nor checksummed. tempbyte XORs the sent bytes, and each xsum
            ' field XORs one byte position across the image.
            For temp1 = 0 To 127 Step 4
                tempbyte = tempbyte Xor Memory(addr + temp1 + 2)
                Outputbuffer(i) = Memory(addr + temp1 + 2)
                tempbyte = tempbyte Xor Memory(addr + temp1 + 1)
                Outputbuffer(i + 1) = Memory(addr + temp1 + 1)
                tempbyte = tempbyte Xor Memory(addr + temp1 + 0)
                Outputbuffer(i + 2) = Memory(addr + temp1 + 0)
                i = i + 3
                xsumlow = xsumlow Xor Memory(addr + temp1)
                xsumhigh = xsumhigh Xor Memory(addr + temp1 + 1)
                xsumsuperhigh = xsumsuperhigh Xor Memory(addr + temp1 + 2)
            Next
            Outputbuffer(99) = tempbyte
            For i = 0 To 99
                frmFirmware.bTest2(frmFirmware.iTest2, i) = Outputbuffer(i)
            Next
            frmFirmware.iTest2 += 1
            addr = addr + 128
        Loop Until addr >= 11008 * 2
        MsgBox(Str(xsumsuperhigh) & " " & Str(xsumhigh) & " " & Str(xsumlow))

        ' Folds the superhigh sum into the low byte and XORs both with fixed constants for the '%'
        ' record.
        xsumhigh = xsumhigh Xor 170
        xsumlow = xsumlow Xor xsumsuperhigh Xor 85
        Outputbuffer(0) = Asc("%")
        Outputbuffer(1) = xsumhigh
        Outputbuffer(2) = xsumlow
        MsgBox(Str(xsumhigh) & " " & Str(xsumlow))
        For i = 0 To 2
            frmFirmware.bTest2(frmFirmware.iTest2, i) = Outputbuffer(i)
        Next
        frmFirmware.iTest2 += 1
    End Sub

    Private Sub ClosePort()
        If COMPort.IsOpen = True Then
            COMPort.Close()
            Application.DoEvents()
            Thread.Sleep(250)
        End If


    End Sub

    ''' <summary>
    ''' Columns are read by position: count 2-3, address 4-7, type 9 (column 8 ignored), data from
    ''' 10.
    ''' </summary>
    Public Sub TestLoad(ByVal sFile As String)

        Dim openFileDialog1 As New OpenFileDialog()
        Dim SRecordAddress As UInteger = 0
        Dim TestingAddress As UInteger = 0
        Dim Count As Integer = 0
        Dim i0 As Integer = 0
        ' Purpose of test is to load the Hex File into Data
        ' Without using the COM port

        ' First set the Memory to FF

        For i0 = 0 To 22527 Step 1

            ' Only the first 22528 bytes are reset; higher bytes keep older contents.
            Memory(i0) = &HFF
        Next i0

        SRecordAddress = 0

        ' Open the Hex File and assign each piece to the Memory

        Using reader As IO.StreamReader = IO.File.OpenText(sFile)
            Dim line As String
            Do
                'read a line of text

                line = reader.ReadLine()

                'check if we've run past the end of the file

                If line Is Nothing Then

                    'exit with nothing to see here

                    Exit Do
                End If
                'IF s4 Then set the base
                If Mid(line, 9, 1) = "4" Then
                    ' Type 4 sets a doubled base from its four data digits, so 0001 gives 2; types
                    ' 1 and 2 are skipped.
                    SRecordAddress = (((stringtohex(Mid(line, 10, 1)) * 256 * 16) + (stringtohex(Mid(line, 11, 1)) * 256)) + stringtohex(Mid(line, 12, 1)) * 16 + stringtohex(Mid(line, 13, 1))) * 2
                ElseIf Mid(line, 9, 1) = "1" Then
                    GoTo missedone
                ElseIf Mid(line, 9, 1) = "2" Then
                    GoTo missedone
                ElseIf Mid(line, 9, 1) = "0" Then
                    ' Data is kept only while the base is 0, so after a nonzero type 4 record it
                    ' is dropped.
                    If SRecordAddress = 0 Then
                        TestingAddress = ((stringtohex(Mid(line, 4, 1)) * 256 * 16) + (stringtohex(Mid(line, 5, 1)) * 256)) + (stringtohex(Mid(line, 6, 1)) * 16) + stringtohex(Mid(line, 7, 1))
                        ' For :10010000..., count is 16 and the address 256, filling Memory 256 to
                        ' 271.
                        Count = stringtohex(Mid(line, 2, 1)) * 16 + stringtohex(Mid(line, 3, 1))
                        For i0 = 0 To Count - 1 Step 1

                            Memory(CLng(TestingAddress) + i0) = (stringtohex(Mid(line, 10 + (i0 * 2), 1)) * 16) + stringtohex(Mid(line, 11 + (i0 * 2), 1))
                        Next i0
                    End If
                End If
missedone:

            Loop Until line Is Nothing

        End Using

        For i0 = 0 To 16 Step 1
        Next i0

    End Sub

    ''' <summary>
    ''' Maps one hex digit, either case, to 0 to 15; any other text gives 0 instead of an error.
    ''' </summary>
    Private Function stringtohex(ByVal text As String) As Integer
        If text = "0" Then
            Return 0
        ElseIf text = "1" Then
            Return 1
        ElseIf text = "2" Then
            Return 2
        ElseIf text = "3" Then
            Return 3
        ElseIf text = "4" Then
            Return 4
        ElseIf text = "5" Then
            Return 5
        ElseIf text = "6" Then
            Return 6
        ElseIf text = "7" Then
            Return 7
        ElseIf text = "8" Then
            Return 8
        ElseIf text = "9" Then
            Return 9
        ElseIf text = "A" Or text = "a" Then
            Return 10
        ElseIf text = "B" Or text = "b" Then
            Return 11
        ElseIf text = "C" Or text = "c" Then
            Return 12
        ElseIf text = "D" Or text = "d" Then
            Return 13
        ElseIf text = "E" Or text = "e" Then
            Return 14
        ElseIf text = "F" Or text = "f" Then
            Return 15
        Else
            Return 0
        End If
    End Function
    Private Sub Button11_Click(sender As Object, e As EventArgs)
    End Sub


    ''' <summary>
    ''' Queues every byte, one read at a time, including the 'K' that clears the interlock.
    ''' </summary>
    Private Sub Receiver(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs) Handles COMPort.DataReceived
        Dim InputBufferInfo(2) As Byte

        If COMPort.IsOpen Then
            While COMPort.BytesToRead > 0
                COMPort.Read(InputBufferInfo, 0, 1)
                inqueue = InputBufferInfo(0)
                If readinterlock = 1 Then If InputBufferInfo(0) = Asc("K") Then Interlocked.Decrement(Interlock)

            End While

        End If

        Return
    End Sub


    ''' <summary>
    ''' Sends nothing if the port is closed; a failed or timed-out write only shows a message.
    ''' </summary>
    Public Sub XmitStuff(ByVal number As Integer)
        If COMPort.IsOpen Then
            Try
                COMPort.Write(Outputbuffer, 0, number)
            Catch ex As Exception
                MsgBox(ex.Message & "Problem Xmitting Information")
                Exit Sub
            End Try
        End If
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' The port takes this name on the next OpenCOMport call.
        Commportname = ComboBox1.Text
    End Sub
End Class
