' Stand-in for SQL Server's sqlcmd.exe: only "-L", which asks the browser service (SSRP, UDP 1434)
' on this machine for its instances and prints "Servers:" and one HOST\INSTANCE line each.
Imports System.Net
Imports System.Net.Sockets

Module SqlCmd
    Function Main(ByVal Args() As String) As Integer
        If Args.Length = 0 OrElse Args(0).ToUpper <> "-L" Then
            Console.Error.WriteLine("This sqlcmd stand-in only lists servers: sqlcmd -L")
            Return 1
        End If
        Console.WriteLine()
        Console.WriteLine("Servers:")
        Using Udp As New UdpClient()
            Udp.Client.ReceiveTimeout = 2000
            Dim Browser As New IPEndPoint(IPAddress.Loopback, 1434)
            Udp.Send(New Byte() {3}, 1, Browser)
            Try
                Dim Reply() As Byte = Udp.Receive(Browser)
                ' 0x05, the length, then ";"-separated pairs, one instance ending in ";;".
                For Each Server As String In Encoding.ASCII.GetString(Reply, 3, Reply.Length - 3).Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
                    Dim Pairs() As String = Server.Split(";"c)
                    Console.WriteLine("    " & Pairs(Array.IndexOf(Pairs, "ServerName") + 1) & "\" & Pairs(Array.IndexOf(Pairs, "InstanceName") + 1))
                Next
            Catch ex As SocketException
            End Try
        End Using
        Return 0
    End Function
End Module
