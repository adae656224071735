' Stand-in for WMI's System.Management, which Mono cannot serve here. It answers only what
' Form1_Load asks of Win32_NetworkAdapterConfiguration, read from this machine's adapters.

Namespace System.Management
    Public Class ManagementObjectSearcher
        Public Sub New(query As String)
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            [Get] = New List(Of ManagementObject)
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                [Get].Add(New ManagementObject(nic))
            Next
        End Function
    End Class

    Public Class ManagementObject
        Dim Addresses As New List(Of String)

        Public Sub New(nic As NetworkInterface)
            ' IPv4 addresses first, as WMI lists them.
            For Each family As AddressFamily In {AddressFamily.InterNetwork, AddressFamily.InterNetworkV6}
                For Each unicast As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                    If unicast.Address.AddressFamily = family Then
                        Addresses.Add(unicast.Address.ToString())
                    End If
                Next
            Next
        End Sub

        ''' <summary>"IPEnabled", or else "IPAddress".</summary>
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                If propertyName = "IPEnabled" Then
                    Return Addresses.Count > 0
                End If
                Return Addresses.ToArray()
            End Get
        End Property
    End Class
End Namespace
