Imports System.Runtime.InteropServices
Imports Microsoft.Win32
''' <summary>
''' Declarations for the CP210x.dll bridge driver and the lookup of the logger's serial port name.
''' </summary>
Module mod_USB_CP210x
#Region "CP210x Types"
    '   Typedef defining Boolean type
    Public Structure BOOL
        ''' <summary>
        ''' Each of these wrappers holds a single Integer, so it passes to the driver as a 4-byte
        ''' value.
        ''' </summary>
        Dim Value As Integer
    End Structure

    '   Typedef defining DWORD type
    Public Structure DWORD
        Dim Value As Integer
    End Structure

    Public Structure CP210x_STATUS
        Dim Value As Integer
    End Structure

    Public Structure CPHANDLE
        Dim Value As Integer
    End Structure

    Public Structure CP210x_PRODUCT_STRING
        ''' <summary>
        ''' The string is marshalled as a fixed inline buffer of SizeConst characters, so longer
        ''' text is cut off.
        ''' </summary>
        <MarshalAsAttribute(UnmanagedType.ByValTStr, SizeConst:=CP210x_MAX_PRODUCT_STRLEN)> Dim Value As String
    End Structure

    Public Structure CP210x_DEVICE_STRING
        <MarshalAsAttribute(UnmanagedType.ByValTStr, SizeConst:=CP210x_MAX_DEVICE_STRLEN)> Dim Value As String
    End Structure

#End Region

#Region "CP210x API Constants"
    '   CP210x Specific Boolean values
    Public Const CP210x_TRUE As Integer = 1
    Public Const CP210x_FALSE As Integer = 0

    '   CP210x_GetProductString  and CP210x_GetDeviceSerialNumber Options Flags:
    Public Const CP210x_RETURN_SERIAL_NUMBER As Integer = 0
    Public Const CP210x_RETURN_DESCRIPTION As Integer = 1
    Public Const CP210x_RETURN_FULL_PATH As Integer = 2


    '   CP210x Status Values
    Public Const CP210x_SUCCESS As Integer = 0
    Public Const CP210x_DEVICE_NOT_FOUND As Integer = &HFF
    Public Const CP210x_INVALID_HANDLE As Integer = 1
    Public Const CP210x_INVALID_PARAMETER As Integer = 2
    Public Const CP210x_DEVICE_IO_FAILED As Integer = 3


    '   CP210x Other Constants
    Public Const CP210x_MAX_DEVICE_STRLEN As Integer = 256
    Public Const CP210x_MAX_PRODUCT_STRLEN As Integer = 126
    Public Const CP210x_MAX_SERIAL_STRLEN As Integer = 63

#End Region

#Region "CP210x API Functions"
    '   Overview of API Functions
    Public Declare Function GetNumDevices Lib "CP210x.dll" Alias "CP210x_GetNumDevices" (ByRef NumDevices As DWORD) As CP210x_STATUS
    Public Declare Function GetProductString Lib "CP210x.dll" Alias "CP210x_GetProductString" (ByVal dwDeviceNum As DWORD, <MarshalAsAttribute(UnmanagedType.Struct)> ByRef DeviceString As CP210x_DEVICE_STRING, ByVal Options As DWORD) As CP210x_STATUS
    Public Declare Function CPOpen Lib "CP210x.dll" Alias "CP210x_Open" (ByVal DeviceNum As DWORD, ByRef Hndl As CPHANDLE) As CP210x_STATUS
    Public Declare Function CPClose Lib "CP210x.dll" Alias "CP210x_Close" (ByVal Hndl As CPHANDLE) As CP210x_STATUS
    Public Declare Function GetDeviceSerialNumber Lib "CP210x.dll" Alias "CP210x_GetDeviceSerialNumber" (ByVal Hndl As CPHANDLE, ByRef SerialNumber As CP210x_DEVICE_STRING, ByRef Length As Byte, ByVal ConvertToASCII As BOOL) As CP210x_STATUS

#End Region

    ' angeschlossene ML2 zählen
    Public Function USB_ML2_Connected() As Boolean
        Dim PH As CP210x_DEVICE_STRING
        Dim DevNum, Option_Flags As DWORD
        Dim ML2_Count As Integer = 0
        Dim NumDevs As DWORD
        Dim Status As CP210x_STATUS
        USB_ML2_Connected = False

        ' Returns False when the driver call fails or no device is attached. A device counts only
        ' if its description contains "MiniLog2", matched case-sensitively.
        Status = GetNumDevices(NumDevs)
        If Status.Value <> CP210x_SUCCESS Then
            USB_ML2_Connected = False
            Exit Function
        End If

        ' If we reach this code, at least one device is connected
        If NumDevs.Value > 0 Then
            For DevNum.Value = 0 To NumDevs.Value - 1
                '   Here we just retrieve the description for the device
                '   Refer to Silicon Labs Programmer's Guide for information on how   to retrieve the
                '   Serial Number, Manufacturer String and VID/PID
                ' PH receives the product description and not the serial number.
                Option_Flags.Value = CP210x_RETURN_DESCRIPTION
                Status = GetProductString(DevNum, PH, Option_Flags)

                ' Überprüfung, ob ML2 angeschlossen ist
                If PH.Value.Contains("MiniLog2") Then
                    ML2_Count += 1
                End If
            Next
        End If

        If ML2_Count >= 1 Then USB_ML2_Connected = True

    End Function

    ''' <summary>
    ''' Returns the PortName of the first MiniLog2 device that opens. It returns "" when none is
    ''' connected, the driver call fails or no matching device opens.
    ''' </summary>
    Public Function USB_ML2_GetPort() As String
        Dim PH As CP210x_DEVICE_STRING
        Dim Length As Byte
        Dim HandleID As CPHANDLE
        Dim DevNum, Option_Flags As DWORD
        Dim ConvertToASCII As BOOL
        Dim USB_ML2_Port As String = ""
        Dim serialnumber As String
        ' Register abfragen in 
        ' HKEY_LOCAL_MACHINE\\System\\CurrentControlSet\\Enum\\USB\\VID_10C4&PID_83E3\\SN_ML220xxxxxxxxxx\Device Parameters\PortName eintragen

        Dim NumDevs As DWORD
        Dim Status As CP210x_STATUS
        Dim sKey, sSubKey As RegistryKey

        USB_ML2_GetPort = ""

        ' This enumerates all devices once just to test for a match, and the loop below enumerates
        ' them again.
        If Not USB_ML2_Connected() Then
            USB_ML2_GetPort = ""
            Exit Function
        End If

        Status = GetNumDevices(NumDevs)
        If Status.Value <> CP210x_SUCCESS Then
            USB_ML2_GetPort = ""
            Exit Function
        End If

        ' If we reach this code, at least one device is connected
        If NumDevs.Value > 0 Then
            For DevNum.Value = 0 To NumDevs.Value - 1
                '   Here we just retrieve the description for the device
                '   refer to Silicon Labs Programmer's Guide for information on how to  retrieve the
                '   Serial Number String, Manufacturer String and VID/PID
                Option_Flags.Value = CP210x_RETURN_DESCRIPTION
                Status = GetProductString(DevNum, PH, Option_Flags)

                ' Überprüfung, ob ML2 angeschlossen ist
                If PH.Value.Contains("MiniLog2") Then
                    ' A device that fails to open is skipped, and the search goes on with the next
                    ' one.
                    Status = CPOpen(DevNum, HandleID)

                    If Status.Value = CP210x_SUCCESS Then

                        ConvertToASCII.Value = True
                        ' Cleared so the description from the earlier call cannot remain if no
                        ' serial number is written.
                        PH.Value = ""
                        Status = GetDeviceSerialNumber(HandleID, PH, Length,
                        ConvertToASCII)
                        serialnumber = PH.Value

                        ' The key is opened read-only. The serial number, used as it is, names the
                        ' subkey under this vendor and product ID key.
                        sKey = Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Enum\USB\VID_10C4&PID_83E3", False)
                        If sKey IsNot Nothing Then
                            sSubKey = sKey.OpenSubKey(serialnumber & "\Device Parameters")

                            If sSubKey IsNot Nothing Then
                                ' If PortName is absent, GetValue gives Nothing and that is what
                                ' is returned. If either key is missing, the result stays "".
                                USB_ML2_Port = sSubKey.GetValue("PortName")
                                sSubKey.Close()

                            End If

                            sKey.Close()
                        End If

                        ' The device is closed only after the registry lookup. The first match
                        ' that opens ends the search, even when no port was found.
                        Status = CPClose(HandleID)

                        USB_ML2_GetPort = USB_ML2_Port
                        Exit Function
                    End If
                End If

            Next

        End If
    End Function
End Module
