Module Program
    ReadOnly Default_Modules() As String = {
        "00:1A:2B:3C:4D:01,3,69,Pump room,502,192.168.0.10,255.255.255.0,192.168.0.1",
        "00:1A:2B:3C:4D:02,5,113,Line 2,503,192.168.0.11,255.255.255.0,192.168.0.1",
        "00:1A:2B:3C:4D:03,2,50,Valves,502,192.168.0.12,255.255.255.0,192.168.0.1"}

    ''' <summary>
    ''' Each argument sets one module (see Simulator.New); with none, Default_Modules run.
    ''' </summary>
    Sub Main(args As String())
        Dim modules As New Simulator(If(args.Length > 0, args, Default_Modules))
        modules.Start()
        Console.WriteLine("Simulating " & modules.Records.Count & " modules on UDP port 12012; Ctrl+C stops.")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
