Imports System
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Math

Module Module1

    Public Const NIX As String = ""

    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal sSection As String, ByVal sKey As String, ByVal sValue As String, ByVal sFileName As String) As Integer

    Public Function GetIniSetting(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
        ' Returns the ini setting of sKey from sSection, or sDefault if not found.
        Dim result As Integer, returnBuffer As String
        Dim sPath As String
        sPath = sAppPath & "\BL2.INI"
        returnBuffer = Space(256)
        ' GetPrivateProfileString returns the number of characters copied, without the terminating
        ' null, so Left drops the space padding. Longer values come back cut off.
        result = GetPrivateProfileString(sSection, sKey, sDefault, returnBuffer, Len(returnBuffer) - 1, sPath)
        GetIniSetting = Left(returnBuffer, result)
    End Function

    Public Sub WriteIniSetting(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        ' Write sKey=sValue into sSection of sAppPath & "\BL2.INI"
        Dim sFilePath As String
        sFilePath = sAppPath & "\BL2.INI"
        WritePrivateProfileString(sSection, sKey, sValue, sFilePath)
    End Sub

    ''' <summary>
    ''' CStr formats with the current culture, so its second character is that culture's decimal
    ''' separator. It is read once, when the module initialises.
    ''' </summary>
    Public sRegionalDecimal As String = Mid(CStr(1.2), 2, 1)  ' "." or ","

    Public Function DblFromUS(ByVal sNumber As String) As Double
        ' Any US number is converted '.' to the regional decimal separator and converted to DOUBLE 
        Dim n As Integer
        n = InStr(sNumber, ".")
        ' Only the first "." is replaced, then CDbl parses with the current culture; e.g. "3.5"
        ' becomes "3,5" on a comma locale. Text CDbl cannot parse raises an error.
        If n Then Mid$(sNumber, n, 1) = sRegionalDecimal
        DblFromUS = CDbl(sNumber)
    End Function

    Public Function DblFromEuro(ByVal sNumber As String) As Double
        ' Any comma-decimal-separator number is converted ',' to the regional decimal separator and converted to DOUBLE 
        Dim n As Integer
        n = InStr(sNumber, ",")
        If n Then Mid$(sNumber, n, 1) = sRegionalDecimal
        DblFromEuro = CDbl(sNumber)
    End Function

    Public myPort As System.IO.Ports.SerialPort = Nothing
    Public nCelsius As Integer = 0
    Public nAhGpp As Integer = 1
    Public nEmc As Integer = 1
    Public nDew As Integer = 1
    Public nFirmware As Integer = 0
    Public nTestMode As Integer = 0
    Public nBeepAndStorage As Integer
    Public nMem32k As Integer

    Public sAppPath As String

    Public nSensorType As Integer
    Public Const SENSOR_NOREADING As Integer = &HFF
    Public Const SENSOR_BLUEPEG As Integer = 40
    Public Const SENSOR_TRACKER As Integer = 80

    Public nLogCount As Integer

    ''' <summary>
    ''' An upper bound of 2 ^ 15 - 1 gives each log array 32768 entries, indices 0 to 32767.
    ''' </summary>
    Public sTimeLog(2 ^ 15 - 1) As String
    Public dRhLog(2 ^ 15 - 1) As Double
    Public dTempLog(2 ^ 15 - 1) As Double
    Public dMc1Log(2 ^ 15 - 1) As Double
    Public dMc2Log(2 ^ 15 - 1) As Double
    Public dMc3Log(2 ^ 15 - 1) As Double

    Public maxRh As Double
    Public maxTemp As Double
    Public maxAh As Double
    Public maxEmc As Double
    Public maxDew As Double
    Public maxMc1 As Double
    Public maxMc2 As Double
    Public maxMc3 As Double
    Public minRh As Double
    Public minTemp As Double
    Public minAh As Double
    Public minEmc As Double
    Public minDew As Double
    Public minMc1 As Double
    Public minMc2 As Double
    Public minMc3 As Double


    Public Structure SpeciesType
        Public nId As Integer
        Public sName As String
        Public dA As Double
        Public dB As Double
    End Structure
    Public Const MAX_SPECIES_COUNT As Integer = 99
    Public nSpeciesCount As Integer   ' valid entries in the array
    Public Species(MAX_SPECIES_COUNT - 1) As SpeciesType

    Public nMcSpId1 As Integer          ' Species element to be used for MC1
    Public nMcSpId2 As Integer          ' Species element to be used for MC2
    Public nMcSpId3 As Integer          ' Species element to be used for MC3

    Public Sub ReadIniSettings()
        ' Read and write back BL2.INI default settings

        nCelsius = GetIniSetting("General", "Celsius", "0")
        ' Writing each value back creates missing keys with their defaults. A non-numeric value
        ' fails the implicit conversion to Integer and raises an error.
        WriteIniSetting("General", "Celsius", Format(nCelsius))

        nMcSpId1 = GetIniSetting("General", "McSp1", "1")
        WriteIniSetting("General", "McSp1", Format(nMcSpId1))

        nMcSpId2 = GetIniSetting("General", "McSp2", "1")
        WriteIniSetting("General", "McSp2", Format(nMcSpId2))

        nMcSpId3 = GetIniSetting("General", "McSp3", "1")
        WriteIniSetting("General", "McSp3", Format(nMcSpId3))

        nAhGpp = GetIniSetting("General", "AhGpp", "1")
        WriteIniSetting("General", "AhGpp", Format(nAhGpp))

        nEmc = GetIniSetting("General", "Emc", "1")
        WriteIniSetting("General", "Emc", Format(nEmc))

        nDew = GetIniSetting("General", "Dewpoint", "1")
        WriteIniSetting("General", "Dewpoint", Format(nDew))

        ' Firmware and TestMode are read but not written back, so they appear in the file only
        ' when added there.
        nFirmware = GetIniSetting("General", "Firmware", "0")
        nTestMode = GetIniSetting("General", "TestMode", "0")

    End Sub

    Public Function CalcAh(ByVal Temp As Double, ByVal rh As Double) As Double
        Dim T As Double, pv_sat As Double
        ' Temp given in °C or °F, use °C.
        If nCelsius = 0 Then Temp = (Temp - 32) / 1.8
        ' Use Murray (1967) formula. T = (Temp + 273) Kelvin.
        T = Temp + 273
        pv_sat = Exp(20.386 - 5132 / T)
        ' pv_sat has to be in psi here, the unit of the 14.696 psi total pressure it is subtracted
        ' from below.
        pv_sat = 0.0193368 * pv_sat
        ' Calculate absolute humidity "gpp", i.e. grains water per pound dry air at 14.696 psi.
        CalcAh = 4372.270363951473 * pv_sat
        ' As pv_sat nears 14.696, the divisor nears zero and the result grows without bound. The
        ' rh factor below scales linearly, so 50 % gives half the saturated value.
        CalcAh = CalcAh / (14.696 - pv_sat)
        ' Convert to actual relative humidity.
        CalcAh = CalcAh * (rh / 100)

    End Function

    Public Function CalcEmc(ByVal T As Double, ByVal h As Double) As Double
        ' T = ambient temperature (°C or °F, the formula uses °F). h = relative humidity (%). 
        ' Hailwood & Horrobin (1946) model for EMC equalization.

        If nCelsius <> 0 Then T = T * 1.8 + 32

        Dim Q As Double, t2 As Double, Wm As Double, w1 As Double, k1 As Double, k2 As Double

        ' Convert to ratio.
        h = h / 100
        t2 = T * T
        Wm = 330 + 0.452 * T + 0.00415 * t2
        w1 = 0.791 + 0.000463 * T - 0.000000844 * t2
        k1 = 6.34 + 0.000775 * T - 0.0000935 * t2
        k2 = 1.09 + 0.0284 * T - 0.0000904 * t2

        ' EMC
        Q = w1 * h                      ' Intermediate result
        ' The result is moisture content in percent; e.g. 70 °F at 50 % gives about 9.2 %.
        CalcEmc = (1800 / Wm) * ((Q / (1 - Q)) + ((k1 * Q + 2 * k1 * k2 * Q * Q) / (1 + k1 * Q + k1 * k2 * Q * Q)))

    End Function

    '   Dewpoint
    '                                                                                       
    '   This function calculates the dewpoint temperature
    '                                                                 
    '   Inputs:
    '       T : known temperature (°C or °F)
    '       rh : known relative humidity (%)
    '                                                                 
    '   Output:
    '       Returned as Double: calculated dewpoint temp (°C or °F)

    Public Function Dewpoint(ByVal T As Double, ByVal rh As Double) As Double

        ' The Dewpoint formula depends upon temperature, Celsius.
        If nCelsius = 0 Then T = (T - 32) / 1.8
        ' Log10 of zero is negative infinity and of a negative number NaN, so readings below 1 %
        ' are treated as 1 %.
        If rh < 1 Then rh = 1

        Dim D As Double, x As Double

        x = Log10(rh)
        ' (x - 2) / 0.4343 equals ln(rh / 100), so this is the Magnus form with 17.62 and 243.12;
        ' e.g. 20 °C at 50 % gives about 9.3 °C.
        D = (x - 2) / 0.4343 + 17.62 * T / (243.12 + T)
        Dewpoint = 243.12 * D / (17.62 - D)

        ' Converting back returns the dew point in the same unit as the input.
        If nCelsius = 0 Then Dewpoint = Dewpoint * 1.8 + 32

    End Function

End Module
