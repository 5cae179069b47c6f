' Stands in for the Windows service manager, as the System Management Console (001) reaches it through
' System.ServiceProcess.ServiceController: it knows the three helpdesk services as scripts/service runs them under
' mono-service (BelroLorMailIn = mailin, BelroLorMailOut = mailout, BelroLorScheduler = scheduler). A service is
' Running while the process whose id its pid file ($ENTERPRISE_RUN/NAME.pid) holds lives, else Stopped; Start and
' Stop run scripts/service start|stop NAME and wait for it; WaitForStatus polls Status. scripts/smc names the checkout (ENTERPRISE_ROOT) and
' $ENTERPRISE_RUN (default /tmp/enterprise).
Imports System.Diagnostics
Imports System.IO

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped
        Running
    End Enum

    Public Class ServiceController

        Private ReadOnly strServiceName As String
        Private ReadOnly strScriptName As String

        Private Sub New(ByVal strName As String, ByVal strScript As String)
            strServiceName = strName
            strScriptName = strScript
        End Sub

        Public Shared Function GetServices() As ServiceController()
            Return New ServiceController() {New ServiceController("BelroLorMailIn", "mailin"),
                New ServiceController("BelroLorMailOut", "mailout"), New ServiceController("BelroLorScheduler", "scheduler")}
        End Function

        Public ReadOnly Property ServiceName() As String
            Get
                Return strServiceName
            End Get
        End Property

        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                Dim strRun As String = Environment.GetEnvironmentVariable("ENTERPRISE_RUN")
                Dim strPidFile As String = Path.Combine(If(String.IsNullOrEmpty(strRun), "/tmp/enterprise", strRun), strScriptName & ".pid")
                Dim strPid As String = ""

                If File.Exists(strPidFile) Then strPid = File.ReadAllText(strPidFile).Trim()
                If strPid <> "" AndAlso Directory.Exists("/proc/" & strPid) Then Return ServiceControllerStatus.Running
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        Public Sub Start()
            RunScript("start")
        End Sub

        Public Sub [Stop]()
            RunScript("stop")
        End Sub

        ' Waits until Status is the one asked for; past the timeout it throws.
        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
            Dim datEnd As Date = Date.Now.Add(timeout)
            While Status <> desiredStatus
                If Date.Now > datEnd Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                Threading.Thread.Sleep(250)
            End While
        End Sub

        ''' <summary>
        ''' Runs scripts/service with the action and this service's short name, its output going where the console's
        ''' goes (the service it starts keeps that output open, so it is not read here); a failure throws.
        ''' </summary>
        Private Sub RunScript(ByVal strAction As String)
            Dim oInfo As New ProcessStartInfo(Path.Combine(Environment.GetEnvironmentVariable("ENTERPRISE_ROOT"), "scripts", "service"), strAction & " " & strScriptName)
            oInfo.UseShellExecute = False

            Using objProcess As Process = Process.Start(oInfo)
                objProcess.WaitForExit()
                If objProcess.ExitCode <> 0 Then
                    Throw New InvalidOperationException("scripts/service " & strAction & " " & strScriptName & " ended with " & objProcess.ExitCode)
                End If
            End Using
        End Sub

    End Class

End Namespace
