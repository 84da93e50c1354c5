' Stand-in for plugging a BL2 into USB: opens a pseudo-terminal for a Logger, links COM<n> in the
' client's working directory to it, and registers the device's hardware ids and port name for the
' setupapi/advapi32 stand-ins (stubs/usbdevices.c) until it is unplugged.

Public Class UsbPlug

    Private Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Private Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer) As Integer
    Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function read Lib "libc" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function write Lib "libc" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function poll Lib "libc" (ByRef fds As PollFd, ByVal nfds As Integer, ByVal timeout As Integer) As Integer
    Private Declare Function tcgetattr Lib "libc" (ByVal fd As Integer, ByVal termios() As Byte) As Integer
    Private Declare Sub cfmakeraw Lib "libc" (ByVal termios() As Byte)
    Private Declare Function tcsetattr Lib "libc" (ByVal fd As Integer, ByVal actions As Integer, ByVal termios() As Byte) As Integer
    Private Declare Function symlink Lib "libc" (ByVal target As String, ByVal linkpath As String) As Integer

    Private Structure PollFd
        Dim Fd As Integer
        Dim Events As Short
        Dim Revents As Short
    End Structure

    Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, POLLIN As Short = 1

    Public ReadOnly Device As Logger
    Public ReadOnly ComNumber As Integer
    Public ReadOnly LinkPath As String
    Public ReadOnly RegistrationPath As String
    Public PtyName As String
    Private nMaster As Integer = -1, nSlave As Integer = -1
    Private fRunning As Boolean
    Private thread As Threading.Thread

    Public Sub New(dev As Logger, nCom As Integer, sDir As String)
        Device = dev
        ComNumber = nCom
        LinkPath = IO.Path.Combine(sDir, "COM" & nCom)
        Dim sRegistry As String = Environment.GetEnvironmentVariable("USB_DEVICE_DIR")
        If String.IsNullOrEmpty(sRegistry) Then sRegistry = "/tmp/usb-devices"
        RegistrationPath = IO.Path.Combine(sRegistry, "COM" & nCom)
    End Sub

    Public Sub PlugIn()
        nMaster = posix_openpt(O_RDWR Or O_NOCTTY)
        If nMaster < 0 OrElse grantpt(nMaster) <> 0 OrElse unlockpt(nMaster) <> 0 Then
            Throw New IO.IOException("No pseudo-terminal")
        End If
        PtyName = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptsname(nMaster))
        ' Holding the other side open keeps the pty up between the client's opens; raw mode
        ' passes every byte through unchanged.
        nSlave = open(PtyName, O_RDWR Or O_NOCTTY)
        Dim bTermios(255) As Byte
        tcgetattr(nSlave, bTermios)
        cfmakeraw(bTermios)
        tcsetattr(nSlave, 0, bTermios)

        IO.File.Delete(LinkPath)
        symlink(PtyName, LinkPath)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(RegistrationPath))
        IO.File.WriteAllText(RegistrationPath,
            "Pid=" & Process.GetCurrentProcess().Id & vbLf &
            "HardwareID=USB\VID_04D8&PID_FB7F&REV_0100&MI_00" & vbLf &
            "HardwareID=USB\VID_04D8&PID_FB7F&MI_00" & vbLf &
            "PortName=COM" & ComNumber & vbLf)

        fRunning = True
        thread = New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        thread.Start()
    End Sub

    Public Sub Unplug()
        fRunning = False
        If thread IsNot Nothing Then thread.Join()
        IO.File.Delete(RegistrationPath)
        IO.File.Delete(LinkPath)
        close(nSlave)
        close(nMaster)
    End Sub

    Private Sub Serve()
        Dim bBuf(4095) As Byte
        Dim pfd As PollFd
        Do While fRunning
            pfd.Fd = nMaster : pfd.Events = POLLIN : pfd.Revents = 0
            If poll(pfd, 1, 100) <= 0 Then Continue Do
            Dim n As Integer = read(nMaster, bBuf, New IntPtr(bBuf.Length)).ToInt32()
            If n <= 0 Then Threading.Thread.Sleep(50) : Continue Do
            Dim bReply() As Byte
            SyncLock Device
                bReply = Device.Feed(bBuf, n)
            End SyncLock
            Dim nSent As Integer = 0
            Do While nSent < bReply.Length
                Dim bPart() As Byte = bReply.Skip(nSent).ToArray()
                Dim m As Integer = write(nMaster, bPart, New IntPtr(bPart.Length)).ToInt32()
                If m <= 0 Then Exit Do
                nSent += m
            Loop
        Loop
    End Sub

End Class
