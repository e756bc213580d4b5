' Declares the setupapi.dll functions, flag enums and device structure used to enumerate devices,
' and exposes them through shared wrappers. Device information sets and registry keys are carried
' as UInteger handles. A caller gets a set from SetupDiGetClassDevs, walks it by index with
' SetupDiEnumDeviceInfo, and reads each device's key and properties. It then frees the set with
' SetupDiDestroyDeviceInfoList. The two string helpers hand a fixed byte buffer to the
' wide-character entry points and decode it as UTF-16 up to the first NUL, so callers receive
' plain strings.
Imports System.Runtime.InteropServices

''' <summary> COM port flags/constants, callbacks and function declarations.
''' </summary>
Friend Class SetupAPI
    ''' <summary>
    ''' Byte length passed to the native calls. Arrays declared with this bound have 2049 elements,
    ''' so the API can fill at most the first 2048 and the last byte is left zero.
    ''' </summary>
    Private Const __MAX_BUFF_SIZE As Integer = 2048

    ''' <summary>
    ''' Filters for SetupDiGetClassDevs, combinable bitwise: DIGCF_PRESENT Or DIGCF_PROFILE gives
    ''' &amp;HA. PortInfo passes PRESENT or PROFILE alone.
    ''' </summary>
    Public Enum SP_DIGCF As UInteger
        DIGCF_UNSELECT = &H0
        DIGCF_DEFAULT = &H1 '// Return only the device that is associated with the system default device interface, if one is set
        DIGCF_PRESENT = &H2 '// Return only devices that are currently present in a system
        DIGCF_ALLCLASSES = &H4 '// Return a list of installed devices for all device setup classes or all device interface classes
        DIGCF_PROFILE = &H8 '// Return only devices that are a part of the current hardware profile
        DIGCF_DEVICEINTERFACE = &H10 '// Return devices that support device interfaces for the specified device interface classes
    End Enum

    ''' <summary>
    ''' Scope for SetupDiOpenDevRegKey; PortInfo passes DICS_FLAG_GLOBAL, so the key opened is not
    ''' tied to one hardware profile.
    ''' </summary>
    Public Enum SP_DICS As UInteger
        DICS_FLAG_GLOBAL = &H1 '// make changes in global configuration
        DICS_FLAG_CONFIGSPECIFIC = &H2 '// make changes to current hw profile only
    End Enum

    ''' <summary>
    ''' Chooses which key SetupDiOpenDevRegKey opens; PortInfo reads PortName from the DIREG_DEV
    ''' hardware key.
    ''' </summary>
    Public Enum DIREG As UInteger
        DIREG_DEV = &H1 '// Device-specifc (hardware) key in the registry
        DIREG_DRV = &H2 '// Driver (software) key in the registry. 
        DIREG_BOTH = &H4 '// Both; can be specified only for a remove operation. 
    End Enum

    ''' <summary>
    ''' Access rights for the opened key. KEY_ALL_ACCESS &amp;H2003F is READ_CONTROL &amp;H20000
    ''' plus &amp;H3F, which is the six key rights below added together. PortInfo asks only for
    ''' KEY_QUERY_VALUE, enough to read a value.
    ''' </summary>
    Public Enum REGSAM As UInteger
        READ_CONTROL = &H20000
        KEY_QUERY_VALUE = &H1
        KEY_SET_VALUE = &H2
        KEY_CREATE_SUB_KEY = &H4
        KEY_ENUMERATE_SUB_KEYS = &H8
        KEY_NOTIFY = &H10
        KEY_CREATE_LINK = &H20
        KEY_ALL_ACCESS = &H2003F
    End Enum

    ''' <summary>
    ''' Property codes sent as the numeric _Property argument, so each must keep its value. The
    ''' string helper is used with the text properties SPDRP_DEVICEDESC (0), SPDRP_MFG (11) and
    ''' SPDRP_FRIENDLYNAME (12).
    ''' </summary>
    Public Enum SPDRP As UInteger
        SPDRP_DEVICEDESC = 0
        SPDRP_HARDWAREID = 1
        SPDRP_COMPATIBLEIDS = 2
        SPDRP_UNUSED0 = 3
        SPDRP_SERVICE = 4
        SPDRP_UNUSED1 = 5
        SPDRP_UNUSED2 = 6
        SPDRP_CLASS = 7
        SPDRP_CLASSGUID = 8
        SPDRP_DRIVER = 9
        SPDRP_CONFIGFLAGS = 10
        SPDRP_MFG = 11
        SPDRP_FRIENDLYNAME = 12
        SPDRP_LOCATION_INFORMATION = 13
        SPDRP_PHYSICAL_DEVICE_OBJECT_NAME = 14
        SPDRP_CAPABILITIES = 15
        SPDRP_UI_NUMBER = 16
        SPDRP_UPPERFILTERS = 17
        SPDRP_LOWERFILTERS = 18
        SPDRP_BUSTYPEGUID = 19
        SPDRP_LEGACYBUSTYPE = 20
        SPDRP_BUSNUMBER = 21
        SPDRP_ENUMERATOR_NAME = 22
        SPDRP_SECURITY = 23
        SPDRP_SECURITY_SDS = 24
        SPDRP_DEVTYPE = 25
        SPDRP_EXCLUSIVE = 26
        SPDRP_CHARACTERISTICS = 27
        SPDRP_ADDRESS = 28
        SPDRP_UI_NUMBER_DESC_FORMAT = &H1E
        SPDRP_MAXIMUM_PROPERTY = &H1F
    End Enum

    ''' <summary>
    ''' Field order and types must match the native layout because the structure is passed by
    ''' reference. Reserved is pointer-sized, so the total size differs between 32- and 64-bit
    ''' processes, which is why callers set cbSize from Marshal.SizeOf.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Structure SP_DEVINFO_DATA
        Public cbSize As UInteger
        Public ClassGuid As Guid
        Public DevInst As UInteger
        Public Reserved As UIntPtr
    End Structure

    ''' <summary>
    ''' ExactSpelling with the W name binds the wide-character export directly; ClassGuid ByRef
    ''' passes a pointer to the GUID.
    ''' </summary>
    <DllImport("setupapi.dll", EntryPoint:="SetupDiGetClassDevsW", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function _SetupDiGetClassDevs( _
        ByRef ClassGuid As System.Guid, _
        ByVal Enumerator As String, _
        ByVal hwndParent As UInteger, _
        ByVal Flags As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' Returns nonzero and fills DeviceInfoData when MemberIndex names a device; zero ends
    ''' enumeration.
    ''' </summary>
    <DllImport("setupapi.dll", EntryPoint:="SetupDiEnumDeviceInfo", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function _SetupDiEnumDeviceInfo( _
        ByVal DeviceInfoSet As UInteger, _
        ByVal MemberIndex As UInteger, _
        ByRef DeviceInfoData As SP_DEVINFO_DATA) As UInteger
    End Function

    ''' <summary>
    ''' Returns the opened key handle; PortInfo treats &amp;HFFFFFFFF as failure.
    ''' </summary>
    <DllImport("setupapi.dll", EntryPoint:="SetupDiOpenDevRegKey", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function _SetupDiOpenDevRegKey( _
        ByVal DeviceInfoSet As UInteger, _
        ByRef DeviceInfoData As SP_DEVINFO_DATA, _
        ByVal Scope As SP_DICS, _
        ByVal HwProfile As UInteger, _
        ByVal KeyType As DIREG, _
        ByVal samDesired As REGSAM) As UInteger
    End Function

    <DllImport("setupapi.dll", EntryPoint:="SetupDiDestroyDeviceInfoList", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function _SetupDiDestroyDeviceInfoList( _
        ByVal DeviceInfoSet As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' The byte array is passed as a pointer and the native side writes the property into it in
    ''' place; RequiredSize reports the length needed.
    ''' </summary>
    <DllImport("setupapi.dll", EntryPoint:="SetupDiGetDeviceRegistryPropertyW", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function _SetupDiGetDeviceRegistryProperty( _
        ByVal DeviceInfoSet As UInteger, _
        ByRef DeviceInfoData As SP_DEVINFO_DATA, _
        ByVal _Property As UInteger, _
        ByRef PropertyRegDataType As UInteger, _
        ByVal PropertyBuffer() As Byte, _
        ByVal PropertyBufferSize As UInteger, _
        ByRef RequiredSize As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' Writes the device instance ID as wide characters into the caller's byte buffer.
    ''' </summary>
    <DllImport("setupapi.dll", EntryPoint:="SetupDiGetDeviceInstanceIdW", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function _SetupDiGetDeviceInstanceId( _
        ByVal DeviceInfoSet As UInteger, _
        ByRef DeviceInfoData As SP_DEVINFO_DATA, _
        ByVal DeviceInstanceIdBuffer() As Byte, _
        ByVal DeviceInstanceIdBufferSize As UInteger, _
        ByRef RequiredSize As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' Enumerator is passed as it is. Nothing passes NULL, which applies no enumerator filter.
    ''' </summary>
    Public Shared Function SetupDiGetClassDevs( _
        ByVal ClassGuid As System.Guid, _
        ByVal Enumerator As String, _
        ByVal hwndParent As UInteger, _
        ByVal Flags As SP_DIGCF) As UInteger

        ' The by-value Guid copy is what gets passed by reference, so the caller's Guid cannot be
        ' changed by the native call.
        Return _SetupDiGetClassDevs(ClassGuid, Enumerator, hwndParent, Flags)
    End Function

    Public Shared Function SetupDiEnumDeviceInfo( _
            ByVal DeviceInfoSet As UInteger, _
            ByVal MemberIndex As UInteger, _
            ByRef DeviceInfoData As SP_DEVINFO_DATA) As UInteger

        Return _SetupDiEnumDeviceInfo(DeviceInfoSet, MemberIndex, DeviceInfoData)
    End Function

    Public Shared Function SetupDiOpenDevRegKey( _
            ByVal DeviceInfoSet As UInteger, _
            ByRef DeviceInfoData As SP_DEVINFO_DATA, _
            ByVal Scope As SP_DICS, _
            ByVal HwProfile As UInteger, _
            ByVal KeyType As DIREG, _
            ByVal samDesired As REGSAM) As UInteger

        Return _SetupDiOpenDevRegKey(DeviceInfoSet, DeviceInfoData, Scope, HwProfile, KeyType, samDesired)
    End Function

    Public Shared Function SetupDiDestroyDeviceInfoList( _
            ByVal DeviceInfoSet As UInteger) As UInteger

        Return _SetupDiDestroyDeviceInfoList(DeviceInfoSet)
    End Function

    ''' <summary>
    ''' The result is read only from the buffer. When the call writes nothing, the buffer stays
    ''' zeroed, its first character is NUL, and an empty string is returned.
    ''' </summary>
    Public Shared Function SetupDiGetDeviceRegistryPropertyString( _
            ByVal DeviceInfoSet As UInteger, _
            ByRef DeviceInfoData As SP_DEVINFO_DATA, _
            ByVal _Property As SPDRP) As String

        Dim bPropertyBuffer(__MAX_BUFF_SIZE) As Byte
        Dim iPropertyBufferSize As Integer = __MAX_BUFF_SIZE
        Dim iRequiredSize As Integer = 0
        Dim iPropertyRegDataType As UInteger = 0

        _SetupDiGetDeviceRegistryProperty(DeviceInfoSet, DeviceInfoData, _Property, iPropertyRegDataType, _
                                          bPropertyBuffer, iPropertyBufferSize, iRequiredSize)

        Return StripString(bPropertyBuffer)
    End Function

    Public Shared Function SetupDiGetDeviceInstanceIdString( _
            ByVal DeviceInfoSet As UInteger, _
            ByRef DeviceInfoData As SP_DEVINFO_DATA) As String

        Dim bInstanceIdBuffer(__MAX_BUFF_SIZE) As Byte
        Dim iInstanceIdBufferSize As Integer = __MAX_BUFF_SIZE
        Dim iRequiredSize As Integer = 0

        ' As with the property helper, the string comes only from what lands in the buffer.
        _SetupDiGetDeviceInstanceId(DeviceInfoSet, DeviceInfoData, bInstanceIdBuffer, _
                                    iInstanceIdBufferSize, iRequiredSize)

        Return StripString(bInstanceIdBuffer)
    End Function

    Private Shared Function StripString(ByVal bBuffer() As Byte) As String
        ' Decodes the bytes as UTF-16 little-endian and keeps the text before the first NUL; for
        ' example, bytes 43 00 4F 00 4D 00 00 00 give "COM".
        Dim sResult As String = System.Text.Encoding.Unicode.GetString(bBuffer)
        sResult = sResult.Substring(0, sResult.IndexOf(ChrW(0)))
        Return sResult
    End Function

End Class

''' <summary>
''' Show-window command codes; SW_SHOWMAXIMIZED and SW_MAXIMIZE share the value 3.
''' </summary>
Public Class User32

    Public Enum SHOW_WINDOW As Integer
        SW_HIDE = 0
        SW_SHOWNORMAL = 1
        SW_SHOWMINIMIZED = 2
        SW_SHOWMAXIMIZED = 3
        SW_MAXIMIZE = 3
        SW_SHOWNOACTIVATE = 4
        SW_SHOW = 5
        SW_MINIMIZE = 6
        SW_SHOWMINNOACTIVE = 7
        SW_SHOWNA = 8
        SW_RESTORE = 9
        SW_SHOWDEFAULT = 10
        SW_FORCEMINIMIZE = 11
    End Enum

End Class
