Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Stand-in for Microsoft.Win32.RegistryKey, whose FromHandle Mono does not implement on Linux. It
''' holds only what PortInfo calls, and reads the value behind a key handle from SetupDiOpenDevRegKey
''' through the device stand-in, stubs/setupapi.c. Like the real class, Close disposes the handle,
''' which Mono's SafeRegistryHandle releases with advapi32's RegCloseKey (the stand-in too) only when
''' it owns the handle. Compiled in only when not building on Windows.
''' </summary>
Friend Class RegistryKey

    Private m_Handle As SafeRegistryHandle

    <DllImport("setupapi.dll", EntryPoint:="RegQueryValueExW", ExactSpelling:=True, CharSet:=CharSet.Unicode)> _
    Private Shared Function RegQueryValueEx( _
        ByVal hKey As IntPtr, _
        ByVal lpValueName As String, _
        ByVal lpReserved As IntPtr, _
        ByRef lpType As UInteger, _
        ByVal lpData() As Byte, _
        ByRef lpcbData As UInteger) As Integer
    End Function

    Public Shared Function FromHandle(ByVal handle As SafeRegistryHandle) As RegistryKey
        Return New RegistryKey With {.m_Handle = handle}
    End Function

    ''' <summary>
    ''' A string value, or Nothing when the key has no value of that name.
    ''' </summary>
    Public Function GetValue(ByVal name As String) As Object
        Dim bData(2047) As Byte
        Dim iSize As UInteger = CUInt(bData.Length)
        Dim iType As UInteger
        If RegQueryValueEx(m_Handle.DangerousGetHandle(), name, IntPtr.Zero, iType, bData, iSize) <> 0 Then Return Nothing
        Return System.Text.Encoding.Unicode.GetString(bData, 0, CInt(iSize) - 2)
    End Function

    Public Sub Close()
        m_Handle.Dispose()
    End Sub

End Class
