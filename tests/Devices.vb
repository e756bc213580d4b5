''' <summary>
''' The device list that each test writes for the device stand-in (stubs/setupapi.c).
''' </summary>
Friend Module Devices

    Friend Const Ports As String = "{4D36E978-E325-11CE-BFC1-08002BE10318}"
    Friend Const Modem As String = "{4D36E96D-E325-11CE-BFC1-08002BE10318}"
    Friend Const Multifunction As String = "{4D36E971-E325-11CE-BFC1-08002BE10318}"
    Friend Const MultiportSerial As String = "{50906CB8-BA12-11D1-BF5D-0000F805F530}"

    Private ReadOnly m_File As String = Path.GetTempFileName()

    ''' <summary>
    ''' One line: the maker and description are made from the port name.
    ''' </summary>
    Friend Function Device(setupClass As String, present As Boolean, portName As String, id As String) As String
        Return String.Join(vbTab, setupClass, If(present, "1", "0"), portName, "maker " & portName, "説明 " & portName, "friendly", id)
    End Function

    Friend Sub WriteDevices(ParamArray lines() As String)
        File.WriteAllLines(m_File, lines)
        Environment.SetEnvironmentVariable("SETUPAPI_DEVICES", m_File)
    End Sub

End Module
