' Finds network modules by UDP broadcast, lists their replies in a grid, and sends new network
' settings back to a chosen module. Button1 binds a socket on the chosen local adapter address and
' broadcasts a scan. A background thread receives 90-byte replies into UDP_Bytes and raises
' Need_Process; Timer2 then decodes them on the UI thread with Copy_Data and adds or updates the
' grid row for that MAC. Clicking a row whose type does not start with P loads its settings for
' editing, puts its MAC into Send_Bytes and starts Timer1. Every outgoing datagram shares the one
' 90-byte Send_Bytes buffer, whose first byte selects the command.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Management


Public Class Form1
    Dim tUDP As System.Threading.Thread
    Dim UDP_Server As Socket
    Dim In_Thread As Boolean
    ''' <summary>
    ''' Destination of every send; Form1_Load sets it to the broadcast address from the application
    ''' settings and Send_Port.
    ''' </summary>
    Dim SendPoint As New IPEndPoint(IPAddress.Any, 0)
    ''' <summary>
    ''' Outgoing datagram, indexes 0 to 89: byte 0 is the command, 1 to 6 the MAC, 10 to 69 the
    ''' name, 76 and 77 the port high byte first, then IP, mask and gateway at 78, 82 and 86. It
    ''' keeps its contents between sends.
    ''' </summary>
    Dim Send_Bytes(89) As Byte
    ''' <summary>
    ''' Receive buffer, written by the receive thread and read by Copy_Data on the UI thread;
    ''' Need_Process hands it between them.
    ''' </summary>
    Dim UDP_Bytes(10000) As Byte
    Const Max_Device = 100

    Dim Total_Device = 0
    Dim Selected_Device As Integer
    Dim Current_Device As Integer
    Dim Device_Name As String
    ''' <summary>
    ''' MAC of the grid row last clicked, as colon-separated hex text. It stays empty until a row is
    ''' chosen, which keeps Timer1 from sending.
    ''' </summary>
    Dim Hidden_MAC As String
    Dim MAC_Str As String
    Dim IP_Str As String
    Dim Mask_Str As String
    Dim Gateway_Str As String
    Dim Port_Str As String
    Dim Type_Str As String
    Dim Version_Str As String
    ''' <summary>
    ''' Four address octets left here by Convert_IP2Byte for Button2 to copy out.
    ''' </summary>
    Dim Byte_4(3) As Byte

    ''' <summary>
    ''' Set by the receive thread when a 90-byte reply is waiting, and cleared by Timer2_Tick once
    ''' the reply is shown.
    ''' </summary>
    Dim Need_Process As Boolean = False


    ''' <summary>
    ''' Modules are sent to on this port; replies arrive on Receive_Port, which StartUDP binds.
    ''' </summary>
    Const Send_Port = 12012
    Const Receive_Port = 12011

    ''' <summary>
    ''' Binds a broadcast-capable UDP socket to the address chosen in ComboBox1 on Receive_Port,
    ''' then starts the receive thread. A parse or bind failure is shown to the user and leaves
    ''' UDP_Server as Nothing, which Button1_Click checks.
    ''' </summary>
    Private Sub StartUDP()
        Try
            Dim LocalIP As New IPEndPoint(IPAddress.Parse(ComboBox1.Text), Receive_Port)
            '创建UDP Socket  
            UDP_Server = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            '绑定本机  
            UDP_Server.Bind(LocalIP)
            '允许广播  
            UDP_Server.EnableBroadcast = True
        Catch ex As Exception
            MsgBox("※※※ERROR※※※ " & vbCrLf & ex.Message & vbCrLf)
            ' With no bound socket no thread starts; the next scan tries again.
            If UDP_Server IsNot Nothing Then
                UDP_Server.Close()
            End If
            UDP_Server = Nothing
            Exit Sub

        End Try
        '启动线程  
        tUDP = New Thread(AddressOf tUDP_Server)
        tUDP.Start()
    End Sub

    ''' <summary>
    ''' Runs on its own thread until In_Thread is cleared or ReceiveFrom throws, which happens when
    ''' FormClosing closes the socket. Replies of any other length are dropped by going straight to
    ''' the next receive.
    ''' </summary>
    Private Sub tUDP_Server()
        Dim RemotePoint As New System.Net.IPEndPoint(IPAddress.Any, 0)
        In_Thread = True
        Dim Received_Length As Integer

        Do While In_Thread
            Try
                Received_Length = UDP_Server.ReceiveFrom(UDP_Bytes, RemotePoint)

            Catch ex As System.Exception
                Exit Sub
                '启动线程后线程马上终止,前台关闭是收到错误.通过退出线程(即关闭server)来退出程序  
            End Try

                ' Only 90-byte datagrams are taken as module replies. UDP_Bytes is shared with the
                ' UI thread, so this thread waits, 1 ms at a time, until Timer2 has copied the reply and
                ' cleared Need_Process (or the window closes); otherwise the next ReceiveFrom could
                ' overwrite the buffer mid-read.
                If Received_Length = 90 Then
                    Need_Process = True
                    Do While Need_Process And In_Thread
                        Thread.Sleep(1)
                    Loop
                End If
        Loop
    End Sub

    ''' <summary>
    ''' Decodes the reply in UDP_Bytes into the text fields that Timer2_Tick writes to the grid. The
    ''' name is the UTF-8 text from byte 10 up to the first zero byte. If there is no zero in 10 to
    ''' 69, the loop ends with incr at 70, so all 60 bytes are used.
    ''' </summary>
    Private Sub Copy_Data(n As Integer)
        Dim incr As Integer
        For incr = 10 To 69
            If UDP_Bytes(incr) = 0 Then
                Exit For
            End If
        Next

        Device_Name = System.Text.Encoding.UTF8.GetString(UDP_Bytes, 10, incr - 10)

        MAC_Str = to_MAC_Str()
        IP_Str = to_IP_Str(78)
        Mask_Str = to_IP_Str(82)
        Gateway_Str = to_IP_Str(86)
        ' The port is big-endian: bytes 1 and 246 give 1 * 256 + 246 = 502. Str adds a leading
        ' space for the sign, which Trim removes.
        Port_Str = Trim(Str(UDP_Bytes(76) * 256 + UDP_Bytes(77)))
        Version_Str = Trim(Str(UDP_Bytes(7)))

        ' Byte 75 selects the type label, and any code not listed becomes E-X. The label's first
        ' letter later decides whether a port is shown and whether DataGridView1_CellClick allows
        ' editing.
        If UDP_Bytes(75) = 43 Then
            Type_Str = "P-CANopen"
        ElseIf UDP_Bytes(75) = 44 Then
            Type_Str = "P-Modbus/8"
        ElseIf UDP_Bytes(75) = 46 Then
            Type_Str = "P-Modbus/12"
        ElseIf UDP_Bytes(75) = 47 Then
            Type_Str = "P-Modbus/4"
        ElseIf UDP_Bytes(75) = 48 Then
            Type_Str = "P-UART"
        ElseIf UDP_Bytes(75) = 50 Then
            Type_Str = "P-IO"
        ElseIf UDP_Bytes(75) = 51 Then
            Type_Str = "P-Modbus"
        ElseIf UDP_Bytes(75) = 53 Then
            Type_Str = "P-Modbus/TCP"
        ElseIf UDP_Bytes(75) = 54 Then
            Type_Str = "P-UART-Asyn"
        ElseIf UDP_Bytes(75) = 55 Then
            Type_Str = "P-AI"
        ElseIf UDP_Bytes(75) = 56 Then
            Type_Str = "P-PWM"
        ElseIf UDP_Bytes(75) = 57 Then
            Type_Str = "P-CAN"
        ElseIf UDP_Bytes(75) = 58 Then
            Type_Str = "P-DI24"
        ElseIf UDP_Bytes(75) = 59 Then
            Type_Str = "P-DO24"
        ElseIf UDP_Bytes(75) = 60 Then
            Type_Str = "ProfiNET"
        ElseIf UDP_Bytes(75) = 61 Then
            Type_Str = "P-MIO+DIO"
        ElseIf UDP_Bytes(75) = 62 Then
            Type_Str = "P-DIO+AI+PWM"
        ElseIf UDP_Bytes(75) = 64 Then
            Type_Str = "E-UART"
        ElseIf UDP_Bytes(75) = 65 Then
            Type_Str = "E-UART-Asyn"
        ElseIf UDP_Bytes(75) = 66 Then
            Type_Str = "Ethernet/IP"
        ElseIf UDP_Bytes(75) = 67 Then
            Type_Str = "E-UART-8MX"
        ElseIf UDP_Bytes(75) = 68 Then
            Type_Str = "E-IO"
        ElseIf UDP_Bytes(75) = 69 Then
            Type_Str = "E-Modbus"
        ElseIf UDP_Bytes(75) = 70 Then
            Type_Str = "E-CANopen"
        ElseIf UDP_Bytes(75) = 112 Then
            Type_Str = "M-AI"
        ElseIf UDP_Bytes(75) = 113 Then
            Type_Str = "M-IO"
        ElseIf UDP_Bytes(75) = 114 Then
            Type_Str = "M-Modbus"
        ElseIf UDP_Bytes(75) = 115 Then
            Type_Str = "M-CANopen"
        ElseIf UDP_Bytes(75) = 116 Then
            Type_Str = "Modbus/TCP"
        ElseIf UDP_Bytes(75) = 120 Then
            Type_Str = "CC-Link IEF"
        ElseIf UDP_Bytes(75) = 121 Then
            Type_Str = "C-IO"
        ElseIf UDP_Bytes(75) = 123 Then
            Type_Str = "C-Modbus"
        ElseIf UDP_Bytes(75) = 124 Then
            Type_Str = "C-CANopen"
        Else
            Type_Str = "E-X"
        End If

        ' Only types whose label begins with M show a port. The dash also makes
        ' DataGridView1_CellClick disable the port box.
        If Mid(Type_Str, 1, 1) <> "M" Then
            Port_Str = "-"
        End If

    End Sub

    ''' <summary>
    ''' Formats reply bytes 1 to 6 as two-digit hex pairs joined by colons. Padding with 00 and then
    ''' taking the two right-hand characters turns byte 10 into 0A. Fill_MAC reads this same layout
    ''' back.
    ''' </summary>
    Function to_MAC_Str() As String
        Dim incr As Integer
        to_MAC_Str = ""
        For incr = 1 To 6
            to_MAC_Str = to_MAC_Str + Microsoft.VisualBasic.Right("00" + Hex(UDP_Bytes(incr)), 2)
            If incr < 6 Then
                to_MAC_Str = to_MAC_Str + ":"
            End If
        Next
    End Function

    ''' <summary>
    ''' Polled on the UI thread, so grid updates never run on the receive thread. It does nothing
    ''' until Need_Process is set.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If Not Need_Process Then
            Exit Sub
        End If
        Copy_Data(Current_Device)

        If Total_Device = 0 Then
            Current_Device = -1
        Else
            Current_Device = -1
            Dim Dev_incr As Integer
            ' Rows are matched by MAC, so a repeat reply updates its row instead of adding one.
            ' Users cannot add or delete rows, so row indexes stay in step with Total_Device.
            For Dev_incr = 0 To Total_Device - 1
                If MAC_Str = DataGridView1.Rows(Dev_incr).Cells(0).Value Then
                    Current_Device = Dev_incr
                    Exit For
                End If
            Next
        End If

        ' A new MAC gets a new row at the end, so its index equals the old Total_Device.
        If Current_Device = -1 Then
            DataGridView1.Rows.Add()
            Total_Device += 1
            Current_Device = Total_Device - 1
        End If

        DataGridView1.Rows(Current_Device).Cells(0).Value = MAC_Str
        DataGridView1.Rows(Current_Device).Cells(1).Value = IP_Str
        DataGridView1.Rows(Current_Device).Cells(2).Value = Mask_Str
        DataGridView1.Rows(Current_Device).Cells(3).Value = Gateway_Str
        DataGridView1.Rows(Current_Device).Cells(4).Value = Port_Str
        DataGridView1.Rows(Current_Device).Cells(5).Value = Type_Str
        DataGridView1.Rows(Current_Device).Cells(6).Value = Device_Name
        DataGridView1.Rows(Current_Device).Cells(7).Value = Version_Str


        ' Clearing the flag only after the row is written releases the receive thread, so
        ' UDP_Bytes is not overwritten while it is being read.
        Need_Process = False
    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' Joins the four reply bytes starting at Offset as dotted decimal; for example, 192, 168, 1
    ''' and 10 at 78 give 192.168.1.10.
    ''' </summary>
    Function to_IP_Str(ByVal Offset As Integer) As String
        to_IP_Str = ""
        Dim incr As Integer

        For incr = 0 To 3
            to_IP_Str = to_IP_Str & UDP_Bytes(incr + Offset)
            If incr < 3 Then
                to_IP_Str = to_IP_Str + "."
            End If
        Next
    End Function

    ''' <summary>
    ''' Parses the clicked row's MAC text into Send_Bytes 1 to 6. The colons put the hex pairs at
    ''' characters 1, 4, 7, 10, 13 and 16, and Val of &amp;H plus a pair gives its value, so AA
    ''' gives 170.
    ''' </summary>
    Sub Fill_MAC()
        Send_Bytes(1) = Val("&H" + Mid(Hidden_MAC, 1, 2))
        Send_Bytes(2) = Val("&H" + Mid(Hidden_MAC, 4, 2))
        Send_Bytes(3) = Val("&H" + Mid(Hidden_MAC, 7, 2))
        Send_Bytes(4) = Val("&H" + Mid(Hidden_MAC, 10, 2))
        Send_Bytes(5) = Val("&H" + Mid(Hidden_MAC, 13, 2))
        Send_Bytes(6) = Val("&H" + Mid(Hidden_MAC, 16, 2))
    End Sub

    Sub Convert_IP2Byte(IP_Text As String)
        Byte_4(0) = 0
        Byte_4(1) = 0
        Byte_4(2) = 0
        Byte_4(3) = 0
        Dim Dot_Pos As Integer
        Dim Last_Dot_Pos As Integer
        Dot_Pos = InStr(IP_Text, ".")
        If Dot_Pos = 0 Then
            Exit Sub
        End If
        Byte_4(0) = Val(Mid(IP_Text, 1, Dot_Pos - 1)) Mod 256
        Last_Dot_Pos = Dot_Pos
        Dot_Pos = InStr(Last_Dot_Pos + 1, IP_Text, ".")
        If Dot_Pos = 0 Then
            Exit Sub
        End If
        Byte_4(1) = Val(Mid(IP_Text, Last_Dot_Pos + 1, Dot_Pos - Last_Dot_Pos - 1)) Mod 256
        Last_Dot_Pos = Dot_Pos
        Dot_Pos = InStr(Last_Dot_Pos + 1, IP_Text, ".")
        If Dot_Pos = 0 Then
            Exit Sub
        End If
        Byte_4(2) = Val(Mid(IP_Text, Last_Dot_Pos + 1, Dot_Pos - Last_Dot_Pos - 1)) Mod 256
        Byte_4(3) = Val(Mid(IP_Text, Dot_Pos + 1, 3)) Mod 256
    End Sub

    ''' <summary>
    ''' Builds a write command from the text boxes and broadcasts it with command 1. It clears bytes
    ''' 10 to 75 so a shorter name leaves no old bytes behind, fills in the name, port and three
    ''' addresses, and writes the normalised addresses back into their boxes.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim incr As Integer
        For incr = 10 To 75
            Send_Bytes(incr) = 0
        Next

        ' An empty name is sent as one space, and the box shows that space too.
        If TextBox4.Text = "" Then
            Send_Bytes(10) = 32
            TextBox4.Text = " "
        Else
            Dim Name_Bytes() As Byte
            Name_Bytes = System.Text.Encoding.UTF8.GetBytes(TextBox4.Text)
            Dim Name_Length As Integer
            Name_Length = Name_Bytes.Length
            ' At most 60 bytes fit between indexes 10 and 69.
            If Name_Length > 60 Then
                Name_Length = 60
            End If
            For incr = 0 To Name_Length - 1
                Send_Bytes(incr + 10) = Name_Bytes(incr)
            Next

        End If
        Dim Port As Integer

        ' Val of the dash shown for non-M types is 0, so both port bytes become 0; a port of 502
        ' splits into 1 and 246.
        Port = Val(TextBox5.Text)
        Send_Bytes(76) = Port \ 256
        Send_Bytes(77) = Port Mod 256

        Convert_IP2Byte(TextBox1.Text)
        Send_Bytes(78) = Byte_4(0)
        Send_Bytes(79) = Byte_4(1)
        Send_Bytes(80) = Byte_4(2)
        Send_Bytes(81) = Byte_4(3)
        TextBox1.Text = Replace(Str(Byte_4(0)) + "." + Str(Byte_4(1)) + "." + Str(Byte_4(2)) + "." + Str(Byte_4(3)), " ", "")
        Convert_IP2Byte(TextBox2.Text)
        Send_Bytes(82) = Byte_4(0)
        Send_Bytes(83) = Byte_4(1)
        Send_Bytes(84) = Byte_4(2)
        Send_Bytes(85) = Byte_4(3)
        TextBox2.Text = Replace(Str(Byte_4(0)) + "." + Str(Byte_4(1)) + "." + Str(Byte_4(2)) + "." + Str(Byte_4(3)), " ", "")
        Convert_IP2Byte(TextBox3.Text)
        Send_Bytes(86) = Byte_4(0)
        Send_Bytes(87) = Byte_4(1)
        Send_Bytes(88) = Byte_4(2)
        Send_Bytes(89) = Byte_4(3)
        TextBox3.Text = Replace(Str(Byte_4(0)) + "." + Str(Byte_4(1)) + "." + Str(Byte_4(2)) + "." + Str(Byte_4(3)), " ", "")
        Send_Bytes(0) = 1
        UDP_Server.SendTo(Send_Bytes, SendPoint)
    End Sub

    ''' <summary>
    ''' Lists the first IP address of each IP-enabled adapter found through WMI, so the user can
    ''' pick which local address to bind.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")

        For Each adapter As ManagementObject In searcher.Get()
            If adapter("IPEnabled") Then
                ComboBox1.Items.Add(adapter("IPAddress")(0))
            End If
        Next
        ComboBox1.SelectedIndex = 0

        SendPoint.Address = System.Net.IPAddress.Parse(My.Settings.Broadcast_IP)
        SendPoint.Port = Send_Port
        Hidden_MAC = ""
    End Sub

    ''' <summary>
    ''' Disables ComboBox1 so the adapter cannot change once bound, starts the listener if it is not
    ''' running, and broadcasts command 0 as a scan.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ComboBox1.Enabled = False
        If Not In_Thread Then
            StartUDP()
        End If
        If UDP_Server Is Nothing Then
            ' Nothing is bound, so another adapter may be chosen.
            ComboBox1.Enabled = True
            Exit Sub
        End If
        Send_Bytes(0) = 0
        UDP_Server.SendTo(Send_Bytes, SendPoint)
    End Sub

    ''' <summary>
    ''' Clearing In_Thread lets the receive thread leave both of its loops, and closing the socket
    ''' makes a blocked ReceiveFrom throw so the thread exits.
    ''' </summary>
    Private Sub Form1_FormClose(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If In_Thread Then
            In_Thread = False
            UDP_Server.Close()
        End If
    End Sub

    ''' <summary>
    ''' Once a row has been chosen, resends command 2 on each tick with the chosen MAC in bytes 1 to
    ''' 6. The rest of Send_Bytes holds whatever the last send left there.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Hidden_MAC = "" Then
            Exit Sub
        End If
        Send_Bytes(0) = 2
        UDP_Server.SendTo(Send_Bytes, SendPoint)
    End Sub


    ''' <summary>
    ''' Rows whose type begins with P only disable Button2. Any other row loads its values into the
    ''' edit boxes, puts its MAC into Send_Bytes and starts Timer1.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If e.RowIndex > -1 Then
            If Mid(DataGridView1.Rows(e.RowIndex).Cells(5).Value, 1, 1) <> "P" Then
                Button2.Enabled = True
                Hidden_MAC = DataGridView1.Rows(e.RowIndex).Cells(0).Value
                TextBox1.Text = DataGridView1.Rows(e.RowIndex).Cells(1).Value
                TextBox2.Text = DataGridView1.Rows(e.RowIndex).Cells(2).Value
                TextBox3.Text = DataGridView1.Rows(e.RowIndex).Cells(3).Value
                TextBox5.Text = DataGridView1.Rows(e.RowIndex).Cells(4).Value
                TextBox4.Text = DataGridView1.Rows(e.RowIndex).Cells(6).Value
                If TextBox5.Text = "-" Then
                    TextBox5.Enabled = False
                Else
                    TextBox5.Enabled = True
                End If
                Fill_MAC()
                Timer1.Enabled = True
            Else
                Button2.Enabled = False
            End If
        End If
    End Sub
End Class
