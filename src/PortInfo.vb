' Enumerates serial, parallel and modem ports through the Windows SetupAPI and describes each one
' as a PortInfo record. GetAllPortsInfo calls GetPortsInfo for the devices present now. On
' request, it calls it again for the hardware profile and merges in only port names not already
' listed. GetPortsInfo walks each setup class and reads the PortName value from each device's
' hardware registry key. It reads the manufacturer, friendly name, description and instance ID
' through SetupAPI helpers and tags the port type from the class being walked. Equality uses the
' port name alone, and ordering puts COM and LPT names in numeric order.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports Microsoft.Win32

Public Class PortInfo
    Implements IComparable(Of PortInfo), IEquatable(Of PortInfo)


#Region "Port setup class GUIDs"

    ''' <summary>
    ''' Setup class GUIDs that GetAllPortsInfo queries; GetPortsInfo matches the class being
    ''' enumerated against them to choose the PortType.
    ''' </summary>
    Private Shared guidPorts As New Guid("4D36E978-E325-11CE-BFC1-08002BE10318")
    Private Shared guidModem As New Guid("4D36E96D-E325-11CE-BFC1-08002BE10318")
    Private Shared guidMultifunction As New Guid("4D36E971-E325-11CE-BFC1-08002BE10318")
    Private Shared guidMultiportSerial As New Guid("50906CB8-BA12-11D1-BF5D-0000F805F530")

#End Region

    ''' <summary>
    ''' The Port Types
    ''' </summary>
    Public Enum PortTypes
        ''' <summary>
        ''' UnknownPort is given to devices from any class GUID other than the four above, which
        ''' only a direct caller of GetPortsInfo can pass.
        ''' </summary>
        UnknownPort = 0
        PhysicalPort
        ModemPort
        MultiportPort
        MultifunctionPort
        VirtualPort
    End Enum

    ' Dive in to Port related information
    Public Property PortName As String
    Public Property Mfg As String
    Public Property Description As String
    Public Property FriendlyName As String
    Public Property DeviceInstanceId As String
    Public Property PortType As PortTypes

    ''' <summary>
    ''' Set by GetAllPortsInfo: True for ports found with DIGCF_PRESENT, False for ports added only
    ''' from the profile pass.
    ''' </summary>
    Public Property Connected As Boolean
    Public Property NewDevice As Boolean

    ''' <summary>
    ''' Private, so instances come only from GetPortsInfo; Connected stays False until
    ''' GetAllPortsInfo sets it.
    ''' </summary>
    Private Sub New(PortName As String,
                    Mfg As String,
                    Description As String,
                    FriendlyName As String,
                    DeviceInstanceId As String,
                    PortType As PortTypes)
        Me.PortName = PortName
        Me.Mfg = Mfg
        Me.Description = Description
        Me.FriendlyName = FriendlyName
        Me.DeviceInstanceId = DeviceInstanceId
        Me.PortType = PortType
    End Sub

    ''' <summary>
    ''' Flags is passed unchanged to SetupDiGetClassDevs for every GUID, so it decides whether
    ''' present or profile devices are listed. If a class list cannot be opened, the ports gathered
    ''' so far are returned and later GUIDs are not tried.
    ''' </summary>
    Public Overloads Shared Function GetPortsInfo(guids() As Guid, Flags As UInt32) As List(Of PortInfo)
        Dim portlist As New List(Of PortInfo)
        Dim bFinished As Boolean
        Dim devInfo As New SetupAPI.SP_DEVINFO_DATA
        Dim devClassGuid As Guid
        Dim hInfo As UInteger
        Dim i As UInteger
        Dim fCom As Boolean
        Dim regHandle As ULong
        Dim reg As RegistryKey
        Dim sMfg, sFriendlyName, sDescription, sDeviceInstanceId, strPortName As String

        ' We may need to do this for a number of different Window Device Setup Class GUIDs
        For Each devClassGuid In guids

            hInfo = SetupAPI.SetupDiGetClassDevs(devClassGuid, Nothing, 0, Flags)
            If hInfo = &HFFFFFFFFUI Then Return portlist

            bFinished = False
            i = 0
            Do Until bFinished

                ' set the size of the structure
                devInfo.cbSize = CUInt(Marshal.SizeOf(devInfo))

                ' Get a device
                bFinished = SetupAPI.SetupDiEnumDeviceInfo(hInfo, i, devInfo) = 0
                If Not bFinished Then

                    fCom = False

                    ' Determine if COMx or LPTx
                    regHandle = SetupAPI.SetupDiOpenDevRegKey(hInfo, devInfo, SetupAPI.SP_DICS.DICS_FLAG_GLOBAL, _
                         0, SetupAPI.DIREG.DIREG_DEV, SetupAPI.REGSAM.KEY_QUERY_VALUE)
                    ' Devices whose hardware key cannot be opened are skipped entirely, so each
                    ' listed port came from a key that opened.
                    If Not regHandle = &HFFFFFFFFUI Then
                        ' The SafeRegistryHandle is created as owner of the native key, so
                        ' reg.Close releases it.
                        reg = RegistryKey.FromHandle(New SafeRegistryHandle(New IntPtr(CLng(regHandle)), True))
                        ' CStr of a missing value gives Nothing, which CompareTo then treats like
                        ' an empty name.
                        strPortName = CStr(reg.GetValue("PortName"))
                        reg.Close()

                        sMfg = SetupAPI.SetupDiGetDeviceRegistryPropertyString(hInfo, devInfo, SetupAPI.SPDRP.SPDRP_MFG)
                        sFriendlyName = SetupAPI.SetupDiGetDeviceRegistryPropertyString(hInfo, devInfo, _
                             SetupAPI.SPDRP.SPDRP_FRIENDLYNAME)
                        sDescription = SetupAPI.SetupDiGetDeviceRegistryPropertyString(hInfo, devInfo, _
                             SetupAPI.SPDRP.SPDRP_DEVICEDESC)
                        sDeviceInstanceId = SetupAPI.SetupDiGetDeviceInstanceIdString(hInfo, devInfo)

                        ' The class being enumerated, not anything read from the device, decides
                        ' the port type.
                        Select Case devClassGuid
                            Case PortInfo.guidModem
                                portlist.Add(New PortInfo(strPortName, sMfg, sDescription, sFriendlyName, _
                                             sDeviceInstanceId, PortTypes.ModemPort))

                            Case PortInfo.guidPorts
                                portlist.Add(New PortInfo(strPortName, sMfg, sDescription, sFriendlyName, _
                                             sDeviceInstanceId, PortTypes.PhysicalPort))

                            Case PortInfo.guidMultifunction
                                portlist.Add(New PortInfo(strPortName, sMfg, sDescription, sFriendlyName, _
                                             sDeviceInstanceId, PortTypes.MultifunctionPort))

                            Case PortInfo.guidMultiportSerial
                                portlist.Add(New PortInfo(strPortName, sMfg, sDescription, sFriendlyName, _
                                             sDeviceInstanceId, PortTypes.MultiportPort))

                            Case Else
                                portlist.Add(New PortInfo(strPortName, sMfg, sDescription, sFriendlyName, _
                                             sDeviceInstanceId, PortTypes.UnknownPort))

                        End Select
                    End If
                End If

                ' The index advances even for skipped devices, so the next call asks for the next
                ' member.
                i += 1UI
            Loop

            ' Frees this class's device information list before the next GUID is opened.
            SetupAPI.SetupDiDestroyDeviceInfoList(hInfo)

        Next devClassGuid

        Return portlist

    End Function

    ''' <summary>
    ''' With fListAll False only present ports are returned; with True, profile ports whose names
    ''' are not yet listed are added and marked not connected.
    ''' </summary>
    Public Overloads Shared Function GetAllPortsInfo(fListAll As Boolean) As List(Of PortInfo)
        Dim portlist As New List(Of PortInfo)
        Dim portlistintern As List(Of PortInfo)
        Dim port As PortInfo

        ' Connected only objects
        Dim guids(3) As Guid
        guids(0) = guidPorts
        guids(1) = guidModem
        guids(2) = guidMultifunction
        guids(3) = guidMultiportSerial

        ' First pass: devices present now, each marked Connected.
        portlistintern = PortInfo.GetPortsInfo(guids, SetupAPI.SP_DIGCF.DIGCF_PRESENT)
        For Each port In portlistintern
            port.Connected = True
            portlist.Add(port)
        Next

        ' List only objects
        If fListAll Then

            guids(0) = guidPorts
            guids(1) = guidModem
            guids(2) = guidMultifunction
            guids(3) = guidMultiportSerial

            portlistintern = PortInfo.GetPortsInfo(guids, SetupAPI.SP_DIGCF.DIGCF_PROFILE)
            For Each port In portlistintern
                port.Connected = False
                ' Contains uses the name-only Equals, so a profile COM3 is dropped when a present
                ' COM3 is already listed, keeping the connected entry.
                If Not portlist.Contains(port) Then
                    portlist.Add(port)
                End If
            Next
        End If

        ' Uses CompareTo. List.Sort is not stable, so entries that compare equal, such as two ports
        ' of the same name, may end up in any order.
        portlist.Sort()

        Return portlist
    End Function

    ''' <summary>
    ''' IComparable.CompareTo implementation.
    ''' </summary>
    Public Function CompareTo(pi2 As PortInfo) As Integer Implements IComparable(Of PortInfo).CompareTo
        Dim pi1 = Me
        ' In VB a Nothing string equals "", so unnamed ports fall to the later branches: they sort
        ' before any named port, and two unnamed ports compare equal.
        If pi1.PortName <> "" AndAlso pi2.PortName <> "" Then
            ' When both names share the COM or LPT prefix, the text after the three letters is
            ' converted to an integer. COM10 against COM3 gives 10 - 3 = 7, so COM3 sorts first,
            ' whereas ordinal order would put COM10 first. COM3 against LPT1 goes to the ordinal
            ' comparison, where C before L gives a negative result.
            If pi1.PortName.StartsWith("COM") AndAlso pi2.PortName.StartsWith("COM") OrElse _
               pi1.PortName.StartsWith("LPT") AndAlso pi2.PortName.StartsWith("LPT") Then

                ' compare the numbers
                Dim n1 = CInt(pi1.PortName.Substring(3))
                Dim n2 = CInt(pi2.PortName.Substring(3))
                Return n1 - n2
            End If
            ' Names with different prefixes, or other names, sort by ordinal string comparison.
            Return String.CompareOrdinal(pi1.PortName, pi2.PortName)
        ElseIf pi1.PortName <> "" Then
            Return 1
        ElseIf pi2.PortName <> "" Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' IEquatable.Equals implementation.
    ''' </summary>
    Public Function Equals(other As PortInfo) As Boolean Implements IEquatable(Of PortInfo).Equals
        ' Only PortName is compared, so two devices with the same port name count as equal
        ' whatever their type or instance ID.
        Return Me.PortName = other.PortName
    End Function
End Class
