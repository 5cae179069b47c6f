' Stand-in for Microsoft SQL Server: the TDS listener on 127.0.0.1 (SqlServer --port N --data folder).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(args As String())
        Dim intPort As Integer = 1433
        Dim strData As String = "."
        For intIndex As Integer = 0 To args.Length - 2
            If args(intIndex) = "--port" Then intPort = CInt(args(intIndex + 1))
            If args(intIndex) = "--data" Then strData = args(intIndex + 1)
        Next
        Dim objEngine As New SqlEngine(strData)
        ' Binds loopback only, unlike SQL Server, which by default listens on all addresses.
        Dim objListener As New TcpListener(IPAddress.Loopback, intPort)
        objListener.Start()
        Console.WriteLine("SqlServer listening on 127.0.0.1:" & intPort)
        Do
            Dim objClient As TcpClient = objListener.AcceptTcpClient()
            objClient.NoDelay = True
            Dim objThread As New Thread(AddressOf New TdsConnection(objClient, objEngine).Run)
            objThread.IsBackground = True
            objThread.Start()
        Loop
    End Sub
End Module
