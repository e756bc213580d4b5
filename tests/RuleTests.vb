''' <summary>
''' The rules and error paths that the program's work in JobTests rests on.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Ports sort by number within COM and within LPT, COM before LPT, and other names after both;
    ''' a Nothing name sorts first and ties with an empty one.
    ''' </summary>
    <Fact>
    Public Sub CompareTo_OrdersComAndLptByNumberAndUnnamedFirst()
        WriteDevices(Device(Ports, True, "COM10", "1"), Device(Ports, True, "COM2", "2"),
                     Device(Ports, True, "LPT3", "3"), Device(Ports, True, "LPT1", "4"), Device(Ports, True, "X9", "5"))
        ' ToDictionary throws on a repeated port name, so each line has its own.
        Dim port = PortInfo.GetAllPortsInfo(False).ToDictionary(Function(p) p.PortName)

        Assert.True(port("COM2").CompareTo(port("COM10")) < 0)
        Assert.True(port("LPT3").CompareTo(port("LPT1")) > 0)
        Assert.True(port("COM2").CompareTo(port("LPT1")) < 0)
        Assert.True(port("X9").CompareTo(port("COM2")) > 0)

        port("X9").PortName = Nothing
        Assert.True(port("X9").CompareTo(port("COM2")) < 0)
        Assert.True(port("COM2").CompareTo(port("X9")) > 0)
        port("LPT3").PortName = ""
        Assert.Equal(0, port("X9").CompareTo(port("LPT3")))
    End Sub

    <Fact>
    Public Sub GetAllPortsInfo_IsEmptyWhenTheDeviceListCannotBeOpened()
        Environment.SetEnvironmentVariable("SETUPAPI_DEVICES", Path.Combine(Path.GetTempPath(), "no such device list"))

        Assert.Empty(PortInfo.GetAllPortsInfo(True))
    End Sub

    <Fact>
    Public Sub GetAllPortsInfo_SkipsADeviceWithNoRegistryKey()
        ' Only the modem comes back: the device without a registry key is dropped.
        WriteDevices(Device(Ports, True, "", "ROOT\NOKEY\0000"), Device(Modem, True, "COM4", "ROOT\MODEM\0000"))

        Assert.Equal({"ROOT\MODEM\0000"}, PortInfo.GetAllPortsInfo(False).Select(Function(p) p.DeviceInstanceId))
    End Sub

End Class
