' Test support: starts the SQL Server stand-in (stubs/SqlServer) on a free loopback port with a fresh data
' folder, creates the suite's databases with Database/create-databases, and stops it when the tests end.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public NotInheritable Class StandIn
    Private Shared objServer As Process
    Private Shared intPort As Integer
    Private Shared strDataFolder As String
    Private Shared ReadOnly objLock As New Object

    ''' <summary>The checkout's top folder (the one holding Enterprise.slnx).</summary>
    Public Shared Function RepoRoot() As String
        ' Walks up from the test assembly's folder one parent at a time until a folder holds
        ' Enterprise.slnx.
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(strFolder, "Enterprise.slnx"))
            ' TrimEnd is needed because GetDirectoryName("/a/b/") gives "/a/b", which would loop
            ' on the same folder, while GetDirectoryName("/a/b") gives "/a".
            strFolder = Path.GetDirectoryName(strFolder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return strFolder
    End Function

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system pick an unused loopback port. The listener is stopped straight
        ' away so the caller can hand the number to another process.
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim intFree As Integer = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
        Return intFree
    End Function

    ''' <summary>The loopback port of the running stand-in.</summary>
    Public Shared Function Port() As Integer
        ' Port and ConnectionString both call Start first, so whichever is used first starts the
        ' server and creates the databases; later calls only read intPort.
        Start()
        Return intPort
    End Function

    ''' <summary>A connection string to one of the databases (VelveRex, BelroLor, VFCT) on the running stand-in.</summary>
    Public Shared Function ConnectionString(ByVal strDatabase As String) As String
        Start()
        Return "Server=127.0.0.1," & intPort & ";Database=" & strDatabase & ";User Id=sa;Password=sa"
    End Function

    ''' <summary>Runs one statement (parameters @p0, @p1, ...) and gives back its first value.</summary>
    Public Shared Function RunSql(ByVal strConnection As String, ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        ' Each call opens and disposes its own connection. Value i is bound to @pi, so RunSql(c,
        ' "... = @p0", d) binds d to @p0. ExecuteScalar returns Nothing when there is no row and
        ' DBNull for a NULL value.
        Using objConnection As New SqlConnection(strConnection)
            objConnection.Open()
            Using objCommand As New SqlCommand(strSQL, objConnection)
                For intValue As Integer = 0 To objValues.Length - 1
                    objCommand.Parameters.AddWithValue("@p" & intValue, objValues(intValue))
                Next
                Return objCommand.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The rows of one query (parameters @p0, @p1, ...).</summary>
    Public Shared Function Rows(ByVal strConnection As String, ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRowCollection
        Dim objTable As New DataTable
        ' Fill opens and closes the connection itself. The rows belong to a table that nothing
        ' else holds.
        Using objAdapter As New SqlDataAdapter(strSQL, strConnection)
            For intValue As Integer = 0 To objValues.Length - 1
                objAdapter.SelectCommand.Parameters.AddWithValue("@p" & intValue, objValues(intValue))
            Next
            objAdapter.Fill(objTable)
        End Using
        Return objTable.Rows
    End Function

    Private Shared Sub Start()
        SyncLock objLock
            If objServer IsNot Nothing Then Return
            Dim strRoot As String = RepoRoot()
            intPort = FreePort()
            strDataFolder = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(strDataFolder)
            objServer = Process.Start(New ProcessStartInfo("dotnet", """" & Path.Combine(strRoot, "stubs/SqlServer/bin/Debug/SqlServer.dll") & """ --port " & intPort & " --data """ & strDataFolder & """") With {.UseShellExecute = False})
            ' Both events call Stop, so the process is killed and its data folder deleted when the
            ' tests end.
            AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf [Stop]
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf [Stop]
            ' Polls every 200 ms until a TCP connection succeeds, then closes it at once; a
            ' successful connect is all that is needed. After 30 s the last SocketException is
            ' rethrown.
            Dim datGiveUp As Date = Now.AddSeconds(30)
            Do
                Try
                    Using objClient As New TcpClient("127.0.0.1", intPort)
                    End Using
                    Exit Do
                Catch ex As SocketException
                    If Now > datGiveUp Then Throw
                    Threading.Thread.Sleep(200)
                End Try
            Loop
            ' create-databases receives the port. Its stdout and stderr are read fully before
            ' waiting, and any non-zero exit throws with both outputs.
            Dim objCreate As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(strRoot, "Database/create-databases") & """ " & intPort) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim strOutput As String = objCreate.StandardOutput.ReadToEnd() & objCreate.StandardError.ReadToEnd()
            objCreate.WaitForExit()
            If objCreate.ExitCode <> 0 Then Throw New InvalidOperationException("create-databases failed: " & strOutput)
        End SyncLock
    End Sub

    Private Shared Sub [Stop](ByVal sender As Object, ByVal e As EventArgs)
        SyncLock objLock
            If objServer Is Nothing Then Return
            Try
                If Not objServer.HasExited Then objServer.Kill()
                objServer.WaitForExit(5000)
                Directory.Delete(strDataFolder, True)
            Catch
            End Try
            objServer = Nothing
        End SyncLock
    End Sub
End Class
