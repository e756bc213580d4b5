Imports System.Runtime.InteropServices

Namespace Global.MultiPortSerial.API

    ''' <summary> Device manager functions.
    ''' </summary>
    Public Class Win32API

        ''' <summary>
        ''' Shows the property sheet of the device named by /DeviceID "&lt;device instance ID&gt;" in
        ''' lpCmdLine.
        ''' </summary>
        <DllImport("devmgr.dll", EntryPoint:="DeviceProperties_RunDLLW", ExactSpelling:= True, SetLastError:=True, CharSet:=CharSet.Unicode)> _
        Public Shared Sub DeviceProperties_RunDLL( _
            ByVal hwndStub As IntPtr, _
            ByVal hAppInstance As IntPtr, _
            ByVal lpCmdLine As String, _
            ByVal nCmdShow As Integer)
        End Sub

    End Class

End Namespace
