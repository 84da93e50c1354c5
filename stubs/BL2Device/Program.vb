' Stand-in for a BL2 logger plugged into USB (see Logger and UsbPlug). Usage:
'   BL2Device.exe <records file> [--rev PBL3|PBL2r3fix|PBL2r3|<text>] [--sensor 40|80|255]
'                 [--sn <n>] [--battery 5|3|2|L] [--memory small|large] [--com <n>] [--dir <folder>]
' The records file holds one logged reading a line: temperature °C and RH %, then MC1-3 for
' sensor 80, separated by spaces, tabs or commas; blank lines and lines starting with # are skipped.
Module Program

    Function Main(args() As String) As Integer
        Dim dev As New Logger()
        Dim nCom As Integer = 7
        Dim sDir As String = Environment.CurrentDirectory
        Dim sRecords As String = Nothing
        Dim i As Integer = 0
        Do While i < args.Length
            Dim sValue As String = If(i + 1 < args.Length, args(i + 1), "")
            Select Case args(i)
                Case "--rev" : dev.Revision = sValue
                Case "--sensor" : dev.Mem(Logger.SENSOR) = CByte(sValue)
                Case "--sn" : dev.SerialNumber = CInt(sValue)
                Case "--battery" : dev.Mem(Logger.BATTERY) = CByte(Asc(sValue))
                Case "--memory" : dev.Mem(Logger.SMALL_MEMORY) = If(sValue = "large", 0, &HFF)
                Case "--com" : nCom = CInt(sValue)
                Case "--dir" : sDir = sValue
                Case Else
                    sRecords = args(i) : i -= 1
            End Select
            i += 2
        Loop

        Dim records As New List(Of Double())
        If sRecords IsNot Nothing Then
            For Each sLine As String In IO.File.ReadAllLines(sRecords)
                Dim sParts() As String = sLine.Split({" "c, vbTab(0), ","c}, StringSplitOptions.RemoveEmptyEntries)
                If sParts.Length = 0 OrElse sParts(0).StartsWith("#") Then Continue For
                Dim r(4) As Double
                For k As Integer = 0 To Math.Min(4, sParts.Length - 1)
                    r(k) = Double.Parse(sParts(k), Globalization.CultureInfo.InvariantCulture)
                Next
                records.Add(r)
            Next
        End If
        ' The log started so that its last record is the latest one.
        Dim nCycle As Integer = If(dev.Revision.StartsWith("PBL2r3fix") Or dev.Is32k, 30, 34)
        Dim dNow As Date = Date.Now
        dev.LogStart = New Date(dNow.Year, dNow.Month, dNow.Day, dNow.Hour, dNow.Minute, 0).AddSeconds(-Math.Max(0, records.Count - 1) * dev.Interval * nCycle)
        For Each r As Double() In records
            dev.LogRecord(r)
        Next

        Dim plug As New UsbPlug(dev, nCom, sDir)
        plug.PlugIn()
        Console.WriteLine("BL2 " & dev.Revision & " SN " & dev.SerialNumber & " plugged in as " & plug.LinkPath &
            " (" & plug.PtyName & ") with " & dev.Records.Count & " records. Enter or Ctrl+C unplugs it.")
        Dim unplugged As New Threading.ManualResetEvent(False)
        AddHandler Console.CancelKeyPress, Sub(s, e)
                                               e.Cancel = True
                                               unplugged.Set()
                                           End Sub
        Dim reader As New Threading.Thread(Sub()
                                               ' Without a console (no input) it stays plugged in.
                                               If Console.ReadLine() IsNot Nothing Then unplugged.Set()
                                           End Sub) With {.IsBackground = True}
        reader.Start()
        unplugged.WaitOne()
        plug.Unplug()
        Console.WriteLine("Unplugged. The log holds " & dev.Records.Count & " records.")
        Return 0
    End Function

End Module
