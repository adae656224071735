' The tests share UDP ports 12011 and 12012, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job through Form1 as the program shows it, against the modules stand-in, with Broadcast_IP
''' at the loopback broadcast.
''' </summary>
Public Class JobTests
    Implements IDisposable

    Const E_Module = "00:1A:2B:3C:4D:01,3,69,Pump room,502,192.168.0.10,255.255.255.0,192.168.0.1"
    Const M_Module = "0A:1A:2B:3C:4D:FE,5,113,Line 2,503,10.0.0.11,255.255.0.0,10.0.0.1"
    Const P_Module = "00:1A:2B:3C:4D:03,2,50,Valves,502,192.168.0.12,255.255.255.0,192.168.0.1"

    Dim Form As WindowsApplication1.Form1
    Dim Modules As Modules.Simulator

    Sub New()
        ' Set before the form is built, so every scan in a test broadcasts to the loopback
        ' broadcast address, where the simulator listens on all addresses of port 12012.
        WindowsApplication1.My.MySettings.Default("Broadcast_IP") = "127.255.255.255"
        Form = New WindowsApplication1.Form1()
    End Sub

    ''' <summary>
    ''' The form closes first. Modules is Nothing in tests that never call Scan. Closing the
    ''' simulator ends its Listen thread and frees port 12012 for the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        If Modules IsNot Nothing Then
            Modules.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns the cell values of a row in column order: MAC, IP, mask, gateway, port, type, name,
    ''' version. An empty cell gives Nothing, and VB's = and &lt;&gt; treat that as equal to "".
    ''' </summary>
    Function Row(index As Integer) As String()
        Return Form.DataGridView1.Rows(index).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray()
    End Function

    ''' <summary>
    ''' Polls every 10 ms while pumping the message loop, so the form's timers and UI updates run on
    ''' this thread. After 5 s it stops and asserts once more, so a timeout fails the test.
    ''' </summary>
    Shared Sub Pump_Until(condition As Func(Of Boolean))
        Dim limit = DateTime.Now.AddSeconds(5)
        Do Until condition() OrElse DateTime.Now > limit
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Assert.True(condition())
    End Sub

    ''' <summary>Starts the modules, shows the form on 127.0.0.1, clicks 扫描 and waits for every row.</summary>
    Sub Scan(ParamArray specs() As String)
        ' The simulator must already be bound before the click broadcasts. The wait ends when the
        ' row count matches the specs and the last row's MAC cell is filled. With three specs, for
        ' example, it waits for three rows and a MAC in row 2.
        Modules = New Modules.Simulator(specs)
        Modules.Start()
        Form.Show()
        Form.ComboBox1.SelectedItem = "127.0.0.1"
        Form.Button1.PerformClick()
        Pump_Until(Function() Form.DataGridView1.Rows.Count = specs.Length AndAlso Row(specs.Length - 1)(0) <> "")
    End Sub

    ''' <summary>Holds the receive port on 127.0.0.1 so that no other socket can bind it.</summary>
    Shared Function Hold_Receive_Port() As Socket
        Dim socket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        ' Mono shares ports by default; an exclusive bind fails while another socket holds the port.
        socket.ExclusiveAddressUse = True
        socket.Bind(New IPEndPoint(IPAddress.Loopback, 12011))
        Return socket
    End Function

    ''' <summary>Runs click and closes each message box it shows; tells whether one showed.</summary>
    Function Message_Shown(click As Action) As Boolean
        ' The Windows Forms timer ticks on this thread every 100 ms. It keeps ticking while click
        ' blocks in a modal loop. Any open form other than Form counts as a shown box and is
        ' closed. End Using disposes the timer, which ends the ticks.
        Dim shown = False
        Using closer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(f) f IsNot Form).ToList()
                                            shown = True
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            click()
        End Using
        Return shown
    End Function

    ''' <summary>
    ''' Calls the protected OnCellClick through reflection. This raises CellClick for column 0 of
    ''' the row without needing screen coordinates.
    ''' </summary>
    Sub Click_Row(index As Integer)
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(Form.DataGridView1, {New DataGridViewCellEventArgs(0, index)})
    End Sub

    <Fact>
    Sub Start_lists_this_machines_adapters()
        Form.Show()
        Assert.Equal("模块IP设置", Form.Text)
        Assert.Contains("127.0.0.1", Form.ComboBox1.Items.Cast(Of String))
        Assert.Equal(0, Form.ComboBox1.SelectedIndex)
    End Sub

    <Fact>
    Sub Scan_lists_each_module_once()
        ' While the receive port is held the bind fails: the error shows, nothing is sent and the
        ' adapter may be chosen again; a later scan binds.
        Form.Show()
        Form.ComboBox1.SelectedItem = "127.0.0.1"
        Using held = Hold_Receive_Port()
            ' Disposing the held socket at End Using frees port 12011 before the scan that
            ' follows.
            Assert.True(Message_Shown(AddressOf Form.Button1.PerformClick))
        End Using
        Assert.True(Form.ComboBox1.Enabled)
        Scan(E_Module, M_Module, P_Module)
        Assert.False(Form.ComboBox1.Enabled)
        Assert.Equal({"0A:1A:2B:3C:4D:FE", "10.0.0.11", "255.255.0.0", "10.0.0.1", "503", "M-IO", "Line 2", "5"}, Row(1))

        ' Byte 7 is the version of the M module, which is shown in row 1. The second scan must
        ' update that row in place, and the later count of 3 shows that no duplicate row was
        ' added.
        Modules.Records(1)(7) = 6
        Dim cpu = Process.GetCurrentProcess().TotalProcessorTime
        Form.Button1.PerformClick()
        ' While a reply waits for Timer2, the receive thread must not spin a core.
        Thread.Sleep(500)
        ' Over the 500 ms sleep, the process may use at most 250 ms of CPU time.
        Assert.InRange(Process.GetCurrentProcess().TotalProcessorTime - cpu, TimeSpan.Zero, TimeSpan.FromMilliseconds(250))
        Pump_Until(Function() Row(1)(7) = "6")
        Assert.Equal(3, Form.DataGridView1.Rows.Count)
    End Sub

    <Fact>
    Sub Replies_decode_type_codes_and_show_the_port_only_for_M_types()
        Scan("00:00:00:00:00:01,1,43,a,1,1.1.1.1,1.1.1.1,1.1.1.1", "00:00:00:00:00:02,1,124,b,2,1.1.1.1,1.1.1.1,1.1.1.1",
             "00:00:00:00:00:03,1,60,c,3,1.1.1.1,1.1.1.1,1.1.1.1", "00:00:00:00:00:04,1,99,d,4,1.1.1.1,1.1.1.1,1.1.1.1",
             "00:00:00:00:00:05,1,115,e,65535,1.1.1.1,1.1.1.1,1.1.1.1")
        ' Worked codes: 43 gives P-CANopen, 124 gives C-CANopen, 60 gives ProfiNET, 99 gives E-X
        ' and 115 gives M-CANopen. Only the M type shows its port. The simulator stores 65535 as
        ' bytes 255 and 255.
        Dim types = Enumerable.Range(0, 5).Select(Function(i) Row(i)(5) & " " & Row(i)(4))
        Assert.Equal({"P-CANopen -", "C-CANopen -", "ProfiNET -", "E-X -", "M-CANopen 65535"}, types)
    End Sub

    <Fact>
    Sub Selecting_a_row_fills_the_fields_and_allows_writing_only_non_P_types()
        Scan(E_Module, M_Module, P_Module)
        ' Row 0 holds type 69, so the port shows "-" and its box stays disabled. Row 1 holds type
        ' 113, which enables the port box. Row 2 holds type 50, which disables writing.
        Click_Row(0)
        Assert.Equal({"192.168.0.10", "255.255.255.0", "192.168.0.1", "-", "Pump room"},
                     {Form.TextBox1.Text, Form.TextBox2.Text, Form.TextBox3.Text, Form.TextBox5.Text, Form.TextBox4.Text})
        Assert.True(Form.Button2.Enabled)
        Assert.False(Form.TextBox5.Enabled)
        Click_Row(1)
        Assert.True(Form.TextBox5.Enabled)
        Click_Row(2)
        Assert.False(Form.Button2.Enabled)
    End Sub

    <Fact>
    Sub Polling_shows_a_change_of_the_selected_module()
        Scan(E_Module, M_Module)
        Click_Row(1)
        Modules.Records(1)(81) = 99
        Pump_Until(Function() Row(1)(1) = "10.0.0.99")
    End Sub

    <Fact>
    Sub Writing_sets_the_module_to_the_addresses_as_sent()
        Scan(E_Module, M_Module)
        Click_Row(1)
        Form.TextBox1.Text = "192.168.1"
        Form.TextBox2.Text = "255.255.300.0"
        Form.TextBox3.Text = "192.168.0.254"
        Form.TextBox5.Text = "600"
        Form.TextBox4.Text = ""
        Form.Button2.PerformClick()
        Assert.Equal({"192.168.0.0", "255.255.44.0", "192.168.0.254", " "}, {Form.TextBox1.Text, Form.TextBox2.Text, Form.TextBox3.Text, Form.TextBox4.Text})
        Pump_Until(Function() Row(1)(1) = "192.168.0.0")
        Assert.Equal({"0A:1A:2B:3C:4D:FE", "192.168.0.0", "255.255.44.0", "192.168.0.254", "600", "M-IO", " ", "5"}, Row(1))
    End Sub

    <Fact>
    Sub Names_over_60_bytes_are_cut_and_60_bytes_with_no_NUL_read_whole()
        Scan(E_Module)
        Click_Row(0)
        ' The name is 100 characters, but only the first 60 bytes are stored. That leaves 59 A's
        ' and one B with no NUL, which must read back whole.
        Form.TextBox4.Text = New String("A"c, 59) & "B" & New String("C"c, 40)
        Form.Button2.PerformClick()
        Pump_Until(Function() Row(0)(6) = New String("A"c, 59) & "B")
    End Sub

    <Fact>
    Sub Closing_ends_the_receive_thread_and_frees_the_port()
        Scan(E_Module, M_Module)
        Form.Button1.PerformClick()
        ' Not pumping leaves a reply waiting for Timer2 while the window closes.
        Thread.Sleep(300)
        ' The receive thread tUDP must end within 2 s, and the exclusive bind then proves that
        ' port 12011 was freed.
        Form.Close()
        Dim receiver = CType(GetType(WindowsApplication1.Form1).GetField("tUDP", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), Thread)
        Assert.True(receiver.Join(2000))
        Hold_Receive_Port().Close()
    End Sub
End Class
