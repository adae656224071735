' Stand-in for the Ethernet I/O modules, which are devices and are not rebuilt here. It simulates
' a few modules on UDP port 12012 (all addresses): a request with byte 0 = 0 makes every module
' reply, 2 makes the module whose MAC is in bytes 1-6 reply, and 1 makes that module take the
' name, port, IP, mask and gateway of the request. Each module is kept as its 90-byte reply
' record (layout in Form1.Copy_Data), sent to the requester's address and port.
Public Class Simulator
    Public ReadOnly Records As New List(Of Byte())
    Dim Server As UdpClient

    ''' <summary>
    ''' One spec a module: "MAC,version,type code,name,port,IP,mask,gateway".
    ''' </summary>
    Public Sub New(specs As String())
        For Each spec As String In specs
            Dim parts() As String = spec.Split(","c)
            Dim record(89) As Byte
            Dim mac() As String = parts(0).Split(":"c)
            For incr = 0 To 5
                record(incr + 1) = Convert.ToByte(mac(incr), 16)
            Next
            record(7) = CByte(parts(1))
            record(75) = CByte(parts(2))
            Dim name() As Byte = Encoding.UTF8.GetBytes(parts(3))
            Array.Copy(name, 0, record, 10, Math.Min(name.Length, 60))
            record(76) = CInt(parts(4)) \ 256
            record(77) = CInt(parts(4)) Mod 256
            For incr = 0 To 2
                IPAddress.Parse(parts(incr + 5)).GetAddressBytes().CopyTo(record, 78 + incr * 4)
            Next
            Records.Add(record)
        Next
    End Sub

    Public Sub Start()
        Server = New UdpClient(New IPEndPoint(IPAddress.Any, 12012))
        Dim listener As New Thread(AddressOf Listen)
        listener.IsBackground = True
        listener.Start()
    End Sub

    Public Sub Close()
        Server.Close()
    End Sub

    Private Sub Listen()
        Dim remote As New IPEndPoint(IPAddress.Any, 0)
        Do
            Dim request() As Byte
            Try
                request = Server.Receive(remote)
            Catch ex As Exception
                ' Close ends the blocking Receive, and with it this thread.
                Exit Sub
            End Try
            If request.Length <> 90 Then
                Continue Do
            End If
            For Each record As Byte() In Records
                Dim same_MAC As Boolean = True
                For incr = 1 To 6
                    same_MAC = same_MAC And request(incr) = record(incr)
                Next
                If request(0) = 0 OrElse (request(0) = 2 AndAlso same_MAC) Then
                    Server.Send(record, 90, remote)
                ElseIf request(0) = 1 AndAlso same_MAC Then
                    Array.Copy(request, 10, record, 10, 60)
                    Array.Copy(request, 76, record, 76, 14)
                End If
            Next
        Loop
    End Sub
End Class
