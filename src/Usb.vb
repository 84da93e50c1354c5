' Finds the COM port number of one USB device. It lists the present USB devices through the setup
' API, reads each device's hardware ID, and, for the matching interface, opens its device registry
' key and reads the "PortName" value. GetUsbDevicePort drives the whole path; the structures and
' Declare statements only describe the native calls. The device list handle is destroyed after the
' loop. The registry key handle is kept in hDeviceRegistryKey and is closed after the query or in
' the error handler. Each failure is reported in a message box and leaves the result at 0.
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic            ' for MsgBox()

Module Usb
    ' Finds the COM port of the USB serial bridge via the Windows setup API.

    Public Const ERROR_INSUFFICIENT_BUFFER As Integer = 122

    ''' <summary>
    ''' Fields follow the native structure's order. cbSize must hold the marshalled size before each
    ''' SetupDiEnumDeviceInfo call, or the call rejects the structure.
    ''' </summary>
    Public Structure SP_DEVINFO_DATA
        Dim cbSize As Integer
        Dim ClassGuid As System.Guid
        Dim DevInst As Integer
        Dim Reserved As Integer
    End Structure

    ''' <summary>
    ''' Flags are combined with Or. Here only DIGCF_PRESENT and DIGCF_ALLCLASSES are used, which
    ''' gives every present device under the "USB" enumerator regardless of setup class.
    ''' </summary>
    Private Enum DIGCF
        DIGCF_DEFAULT = &H1              ' only valid with DIGCF_DEVICEINTERFACE
        DIGCF_PRESENT = &H2
        DIGCF_ALLCLASSES = &H4
        DIGCF_PROFILE = &H8
        DIGCF_DEVICEINTERFACE = &H10
    End Enum

    ''' <summary>
    ''' ClassGuid is passed as 0, so no class filter applies. A return of -1 means the list could
    ''' not be created.
    ''' </summary>
    Public Declare Function SetupDiGetClassDevs Lib "setupapi.dll" Alias "SetupDiGetClassDevsA" _
       (ByVal ClassGuid As Integer, ByVal Enumerator As String, ByVal hwndParent As Integer, ByVal Flags As Integer) _
     As Integer

    Public Declare Function SetupDiDestroyDeviceInfoList Lib "setupapi.dll" _
     (ByVal h As Integer) _
     As Integer

    Public Declare Function SetupDiEnumDeviceInfo Lib "setupapi.dll" _
     (ByVal hDeviceInfoSet As Integer, ByVal MemberIndex As Integer, _
     ByRef pDeviceInfoData As SP_DEVINFO_DATA) As Integer

    ''' <summary>
    ''' The ANSI alias is used, so the String buffer's length in characters matches the byte size
    ''' the API expects. The function is called twice: first with no buffer to learn RequiredSize,
    ''' then with a buffer of that size.
    ''' </summary>
    Public Declare Function SetupDiGetDeviceRegistryProperty Lib "setupapi.dll" Alias "SetupDiGetDeviceRegistryPropertyA" _
     (ByVal hDeviceInfoSet As Integer, ByRef pDeviceInfoData As SP_DEVINFO_DATA, ByVal nProperty As Integer, _
     ByRef pProperyRegDataType As Integer, ByVal PropertyBuffer As String, ByVal PropertyBufferSize As Integer, _
     ByRef RequiredSize As Integer) As Integer

    Public Declare Function SetupDiOpenDevRegKey Lib "setupapi.dll" _
     (ByVal hDeviceInfoSet As Integer, ByRef pDeviceInfoData As SP_DEVINFO_DATA, ByVal Scope As Integer, _
     ByVal HwProfile As Integer, ByVal KeyType As Integer, ByVal samDesired As Integer) As Integer
    ''' <summary>
    ''' Held at module level so the error handler can close the key if a runtime error occurs while
    ''' it is open.
    ''' </summary>
    Public hDeviceRegistryKey As Integer

    Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" _
     (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, _
     ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer

    Public Declare Function RegCloseKey Lib "advapi32.dll" _
      (ByVal hKey As Integer) As Integer

    Public Structure DeviceProperties  ' collection string data of a device
        Dim FriendlyName As String
        Dim DeviceDescription As String
        Dim DeviceType As String
        Dim DeviceManufacturer As String
        Dim DeviceClass As String
        Dim DeviceLocation As String
        Dim DevicePath As String
        Dim DevicePhysicalObjectName As String
        Dim COMPort As String
    End Structure

    Public Function GetUsbDevicePort() As Integer
        ' Returns 0 in case of error, or the COM port number of the USB device with VID 04D8 and PID FB7F.
        Dim DeviceInfoData As SP_DEVINFO_DATA

        ' Runtime errors go to ERR_HANDLER, for example CInt failing on a non-numeric suffix such
        ' as "COMx".
        On Error GoTo ERR_HANDLER
        Debug.Print(vbCrLf & "Searching for USB BL2...")
        Dim hDeviceInfo As Integer
        Dim nSuccess As Integer
        Dim nIndex As Integer
        Dim nGetNext As Integer
        Dim nRegDataType As Integer
        Dim deviceDescription As String
        Dim nRequiredSize As Integer
        Dim nType As Integer
        Dim nComNumber As Integer
        Dim sPortName As String
        Dim nPortNameLength As Integer
        Dim nErrorCode As Integer

        GetUsbDevicePort = 0
        Const SPDRP_HARDWAREID As Integer = 1
        Const DICS_FLAG_GLOBAL As Integer = 1
        Const DIREG_DEV As Integer = 1
        Const KEY_READ As Integer = &H20019

        ' Get all present USB devices.
        hDeviceInfo = SetupDiGetClassDevs(0, "USB", 0, DIGCF.DIGCF_ALLCLASSES Or DIGCF.DIGCF_PRESENT)
        ' -1 is the invalid handle value; nothing else needs cleaning up at this point.
        If hDeviceInfo = -1 Then
            MsgBox("ERROR: GetUsbDevicePort: SetupDiGetClassDevs failed!", vbCritical)
            Exit Function
        End If

        ' Enumerate devices in the device information list.
        nGetNext = 1
        nIndex = 0
        ' The loop ends once enumeration returns 0 past the last index, or once a port number has
        ' been stored in the result. That means the first matching device wins.
        Do While nGetNext <> 0 And GetUsbDevicePort = 0
            ' init variable length information structure
            nRequiredSize = 0
            nRegDataType = 0
            DeviceInfoData.cbSize = Marshal.SizeOf(DeviceInfoData)
            nGetNext = SetupDiEnumDeviceInfo(hDeviceInfo, nIndex, DeviceInfoData)
            If Not nGetNext = 0 Then
                ' Query the required buffer size first.
                nSuccess = SetupDiGetDeviceRegistryProperty(hDeviceInfo, DeviceInfoData, SPDRP_HARDWAREID, nRegDataType, 0, 0, nRequiredSize)
                ' With a zero-size buffer, the call is expected to fail with
                ' ERROR_INSUFFICIENT_BUFFER and to set nRequiredSize. Any other code means the
                ' property is unreadable: that device is reported and skipped, and enumeration
                ' goes on.
                nErrorCode = Err.LastDllError
                If Not nErrorCode = ERROR_INSUFFICIENT_BUFFER Then
                    MsgBox("ERROR: GetUsbDevicePort: SetupDiGetDeviceRegistryProperty (for length) failed!", vbCritical)

                Else  ' OK
                    ' One character more than the reported size, as a margin for the terminating
                    ' null.
                    deviceDescription = Space(nRequiredSize + 1)
                    nSuccess = SetupDiGetDeviceRegistryProperty(hDeviceInfo, DeviceInfoData, SPDRP_HARDWAREID, nRegDataType, deviceDescription, Len(deviceDescription), nRequiredSize)

                    If nSuccess = 0 Then
                        MsgBox("ERROR: GetUsbDevicePort: SetupDiGetDeviceRegistryProperty failed!", vbCritical)

                    Else  ' OK
                        Debug.Print(deviceDescription)
                        Debug.Print("")

                        ' The hardware ID buffer may hold several null-separated IDs. InStr
                        ' searches across them, so a buffer containing
                        ' "USB\VID_04D8&PID_FB7F&MI_00" matches. MI_00 picks interface 0 of a
                        ' composite device.
                        If InStr(UCase$(deviceDescription), "VID_04D8&PID_FB7F&MI_00") > 0 Then  ' VID = 0x04D8, PID = 0xFB7F, MI_00
                            ' Device found.

                            hDeviceRegistryKey = SetupDiOpenDevRegKey(hDeviceInfo, DeviceInfoData, DICS_FLAG_GLOBAL, 0, DIREG_DEV, KEY_READ)

                            If hDeviceRegistryKey = -1 Then
                                MsgBox("ERROR: GetUsbDevicePort: SetupDiOpenDevRegKey failed!", vbCritical)

                            Else  ' OK
                                ' Obtain the COM port number from the registry property "PortName".
                                nType = 0
                                sPortName = Space(512)
                                nPortNameLength = Len(sPortName)
                                ' nPortNameLength goes in as the buffer size (512) and comes back
                                ' as the byte count written, including the terminating null.
                                nErrorCode = RegQueryValueEx(hDeviceRegistryKey, "PortName", 0, nType, sPortName, nPortNameLength)

                                If nErrorCode Then
                                    MsgBox("ERROR: GetUsbDevicePort: RegQueryValueEx failed! Result = " & Format$(nErrorCode), vbCritical)

                                Else  ' OK
                                    Debug.Print(Format$(nType) & ", " & sPortName & ", " & Format$(nPortNameLength))
                                    ' Example: the value "COM5" comes back with length 5, so Left
                                    ' keeps "COM5" plus a null character, and the loop below
                                    ' strips the null.
                                    sPortName = Left$(sPortName, nPortNameLength)
                                    ' Cut off the trailing '\0'.
                                    Do While Len(sPortName) > 0
                                        If Right$(sPortName, 1) = Chr(0) Then
                                            sPortName = Left$(sPortName, Len(sPortName) - 1)
                                        Else
                                            Exit Do
                                        End If
                                    Loop

                                    ' At least four characters are needed: "COM" plus one digit.
                                    ' Example: "COM12" gives Mid from position 4 = "12", so the
                                    ' port is 12.
                                    If Len(sPortName) >= 4 Then  ' minimum length required
                                        If UCase$(Left(sPortName, 3)) = "COM" Then  ' OK
                                            nComNumber = CInt(Mid(sPortName, 4))
                                            Debug.Print("COM = " & Format$(nComNumber))
                                            GetUsbDevicePort = nComNumber

                                        Else  ' Input not satisfying the contract (in terms of Design-by-Contract).
                                            Debug.Print("Malformed COM string")
                                            MsgBox("ERROR: GetUsbDevicePort: Bad port name!", vbCritical)
                                        End If

                                    Else  ' Impossibly short COM port name
                                        MsgBox("ERROR: GetUsbDevicePort: Short port name!", vbCritical)
                                    End If
                                End If

                                ' The key is closed once per match whether or not the query
                                ' succeeded. Because the loop stops on success, at most one key is
                                ' open at a time.
                                RegCloseKey(hDeviceRegistryKey)
                            End If
                        End If
                    End If
                End If
            End If
            ' The index advances even after a match, but the loop condition then ends the loop.
            nIndex = nIndex + 1
        Loop  ' next device
        ' The device list is freed on the normal path only after enumeration has finished.
        nSuccess = SetupDiDestroyDeviceInfoList(hDeviceInfo)
        If nSuccess = 0 Then
            MsgBox("ERROR: GetUsbDevicePort: SetupDiDestroyDeviceInfoList failed!", vbCritical)
        End If

        Exit Function

' The handler forces the result back to 0 even if a port had already been found. It then tries to
' release whichever handles do not hold the invalid value -1.
ERR_HANDLER:
        GetUsbDevicePort = 0
        MsgBox("ERROR: GetUsbDevicePort: " & Err.Description)
        If Not hDeviceRegistryKey = -1 Then RegCloseKey(hDeviceRegistryKey)
        If Not hDeviceInfo = -1 Then nSuccess = SetupDiDestroyDeviceInfoList(hDeviceInfo)

    End Function

End Module
