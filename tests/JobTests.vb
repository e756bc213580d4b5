<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test for each thing the program does (see the README), through MainForm as the program starts it.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' The form the current test started, kept so that Dispose can close it; xUnit makes a new
    ''' instance for each test, so no form carries over.
    ''' </summary>
    Private m_Form As MainForm

    ''' <summary>
    ''' Shows the main window, whose Load fills the list.
    ''' </summary>
    Private Function Start(ParamArray lines() As String) As MainForm
        ' The list must be written before the form is made, since Show raises Load, which reads
        ' the devices named by SETUPAPI_DEVICES.
        WriteDevices(lines)
        m_Form = New MainForm()
        m_Form.Show()
        Return m_Form
    End Function

    Private Function Column(form As MainForm, index As Integer) As String()
        ' Rows come in list order; by the Device lines, index 0 is the port name, 1 the maker, 2
        ' the description and 3 the device instance ID.
        Return (From lvi As ListViewItem In form.lvwPorts.Items Select lvi.SubItems(index).Text).ToArray()
    End Function

    ''' <summary>
    ''' Answers the next message box from a timer, since MsgBox waits for it.
    ''' </summary>
    Private Sub Answer(result As DialogResult)
        ' Call this before the step that shows the box: that step does not return until the box
        ' closes, and this timer ticks inside the box's message loop.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Any open form other than MainForm is taken for the box; until
                                   ' one opens, each tick finds none and the timer keeps running.
                                   Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) Not TypeOf f Is MainForm)
                                   If box IsNot Nothing Then
                                       ' Disposing here makes each call answer one box only;
                                       ' setting DialogResult closes the modal box with that
                                       ' answer.
                                       timer.Dispose()
                                       box.DialogResult = result
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Form IsNot Nothing AndAlso Not m_Form.IsDisposed Then
            ' Closing asks first (see Close_AsksFirst), so Yes is queued; a form the test already
            ' closed is left alone.
            Answer(DialogResult.Yes)
            m_Form.Close()
        End If
    End Sub

    <Fact>
    Public Sub Start_OpensTheWindowWithItsResourcesAndFillsTheList()
        Dim form = Start(Device(Ports, True, "COM1", "ACPI\PNP0501\1"))

        Assert.Equal("シリアルポート一覧.NET", form.Text)
        Assert.NotNull(form.Icon)
        Assert.Equal(5, form.imlLargeIcons.Images.Count)
        Assert.Equal(New Size(32, 32), form.imlLargeIcons.ImageSize)
        Assert.Equal(5, form.imlSmallIcons.Images.Count)
        Assert.Equal(New Size(16, 16), form.imlSmallIcons.ImageSize)
        Assert.Equal({"COM1"}, Column(form, 0))
    End Sub

    <Fact>
    Public Sub List_ShowsPresentPortsWithTheirColumnsAndIconsInNumberOrder()
        ' Absent COM7 is left out; the rest sort by number, so COM10 comes last, not before COM2
        ' as text would put it. Icons follow the setup class (1 Ports, 2 Modem, 3 Multifunction, 4
        ' MultiportSerial), and every row is cyan since the first fill finds all new.
        Dim form = Start(Device(Ports, True, "COM10", "USB\VID_0001\10"),
                         Device(MultiportSerial, True, "COM6", "ROOT\MULTIPORTSERIAL\0000"),
                         Device(Multifunction, True, "COM5", "USB\VID_0002\5"),
                         Device(Modem, True, "COM4", "ROOT\MODEM\0000"),
                         Device(Ports, False, "COM7", "USB\VID_0003\7"),
                         Device(Ports, True, "COM2", "ACPI\PNP0501\2"))

        Assert.Equal({"COM2", "COM4", "COM5", "COM6", "COM10"}, Column(form, 0))
        Assert.Equal({"maker COM2", "maker COM4", "maker COM5", "maker COM6", "maker COM10"}, Column(form, 1))
        Assert.Equal({"説明 COM2", "説明 COM4", "説明 COM5", "説明 COM6", "説明 COM10"}, Column(form, 2))
        Assert.Equal({"ACPI\PNP0501\2", "ROOT\MODEM\0000", "USB\VID_0002\5", "ROOT\MULTIPORTSERIAL\0000", "USB\VID_0001\10"}, Column(form, 3))
        Dim items = form.lvwPorts.Items.Cast(Of ListViewItem)()
        Assert.Equal({1, 2, 3, 4, 1}, items.Select(Function(lvi) lvi.ImageIndex))
        Assert.All(items, Sub(lvi) Assert.Equal(Color.Black, lvi.ForeColor))
        Assert.All(items, Sub(lvi) Assert.Equal(Color.LightCyan, lvi.BackColor))
    End Sub

    <Fact>
    Public Sub ShowHidden_AddsPortsNotConnectedInGrey()
        Dim form = Start(Device(Ports, True, "COM3", "ACPI\PNP0501\3"),
                         Device(Ports, False, "COM3", "USB\VID_0003\3"),
                         Device(Modem, False, "COM7", "USB\VID_0003\7"))

        ' Checking the box refills the list at once: COM3 shows once, keeping the present device's
        ' ID, and absent COM7 is added in grey.
        form.chkShowHiddenDevice.Checked = True

        Assert.Equal({"COM3", "COM7"}, Column(form, 0))
        Assert.Equal("ACPI\PNP0501\3", form.lvwPorts.Items(0).SubItems(3).Text)
        Assert.Equal(Color.Black, form.lvwPorts.Items(0).ForeColor)
        Assert.Equal(Color.Gray, form.lvwPorts.Items(1).ForeColor)
    End Sub

    <Fact>
    Public Sub Refresh_MarksOnlyPortsNewSinceTheLastRefreshCyan()
        Dim form = Start(Device(Ports, True, "COM3", "ACPI\PNP0501\3"))
        ' Rewritten after Load, so the refresh finds COM1 new (cyan) and COM3 already listed
        ' (light grey).
        WriteDevices(Device(Ports, True, "COM3", "ACPI\PNP0501\3"), Device(Ports, True, "COM1", "ACPI\PNP0501\1"))

        form.cmdRefresh.PerformClick()
        Assert.Equal({"COM1", "COM3"}, Column(form, 0))
        Assert.Equal({Color.LightCyan, Color.LightGray}, form.lvwPorts.Items.Cast(Of ListViewItem).Select(Function(lvi) lvi.BackColor))

        ' F5 on the list
        WriteDevices(Device(Ports, True, "COM3", "ACPI\PNP0501\3"))
        form.lvwPorts.Focus()
        ' &H100 is WM_KEYDOWN; PreProcessMessage returns True when the list handles F5. This
        ' refresh finds nothing new, and COM3 is now expected white.
        Assert.True(form.lvwPorts.PreProcessMessage(Message.Create(form.lvwPorts.Handle, &H100, New IntPtr(Keys.F5), IntPtr.Zero)))
        Assert.Equal({"COM3"}, Column(form, 0))
        Assert.Equal(Color.White, form.lvwPorts.Items(0).BackColor)
    End Sub

    <Fact>
    Public Sub PropertySheet_GetsTheSelectedDeviceID()
        Dim log = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("DEVMGR_LOG", log)
        Dim form = Start(Device(Ports, True, "COM1", "ACPI\PNP0501\1"), Device(Modem, True, "COM4", "ROOT\MODEM\0000"))

        ' With no row selected the button is off and the menu item does nothing, so the log stays
        ' empty.
        Assert.False(form.cmdShowProperty.Enabled)
        form.mnuShowPropertySheet.PerformClick()
        Assert.Equal("", File.ReadAllText(log))

        ' The second row is COM4 in number order; selecting it enables the button, which passes
        ' that row's ID.
        form.lvwPorts.Items(1).Selected = True
        Assert.True(form.cmdShowProperty.Enabled)
        form.cmdShowProperty.PerformClick()
        Assert.Equal({"DeviceProperties_RunDLL /DeviceID ""ROOT\MODEM\0000""" & vbTab & "説明 COM4"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Public Sub Views_SwitchTheList()
        Dim form = Start(Device(Ports, True, "COM1", "ACPI\PNP0501\1"))

        form.mnuSHowLargeIcon.PerformClick()
        Assert.Equal(View.LargeIcon, form.lvwPorts.View)
        form.mnuShowSmallIcon.PerformClick()
        Assert.Equal(View.SmallIcon, form.lvwPorts.View)
        form.mnuShowList.PerformClick()
        Assert.Equal(View.List, form.lvwPorts.View)
        form.mnuShowDetails.PerformClick()
        Assert.Equal(View.Details, form.lvwPorts.View)
    End Sub

    <Fact>
    Public Sub Close_AsksFirst()
        Dim form = Start(Device(Ports, True, "COM1", "ACPI\PNP0501\1"))

        ' Each answer is queued before its click, since the click waits on the box; No keeps the
        ' form open and Yes closes it.
        Answer(DialogResult.No)
        form.cmdClose.PerformClick()
        Assert.False(form.IsDisposed)

        Answer(DialogResult.Yes)
        form.cmdClose.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

End Class
