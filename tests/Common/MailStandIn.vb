' Test support: starts the mail server stand-in (stubs/MailServer) on free loopback SMTP and POP3 ports with a fresh
' data folder (one folder of .eml files a mailbox address), and stops it when the tests end.
Imports System.Diagnostics
Imports System.IO
Imports System.Linq

Public NotInheritable Class MailStandIn
    Implements IDisposable

    Public ReadOnly SmtpPort As Integer
    Public ReadOnly Pop3Port As Integer
    Public ReadOnly DataFolder As String
    Private objServer As Process

    Public Sub New()
        SmtpPort = StandIn.FreePort()
        Pop3Port = StandIn.FreePort()
        DataFolder = Path.Combine(Path.GetTempPath(), "mail-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(DataFolder)
        objServer = Process.Start(New ProcessStartInfo("dotnet", """" & Path.Combine(StandIn.RepoRoot(), "stubs/MailServer/bin/Debug/MailServer.dll") & """ --smtp " & SmtpPort & " --pop3 " & Pop3Port & " --data """ & DataFolder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        objServer.StandardOutput.ReadLine()  ' its first line says it listens
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Dispose()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Dispose()
    End Sub

    ''' <summary>The raw messages (.eml text) in one mailbox, oldest first.</summary>
    Public Function Messages(ByVal strAddress As String) As String()
        Dim strFolder As String = Path.Combine(DataFolder, strAddress.ToLowerInvariant())
        If Not Directory.Exists(strFolder) Then Return New String() {}
        Return Directory.GetFiles(strFolder, "*.eml").OrderBy(Function(s) s, StringComparer.Ordinal).Select(Function(s) File.ReadAllText(s)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If objServer IsNot Nothing AndAlso Not objServer.HasExited Then objServer.Kill()
            objServer = Nothing
            If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
        Catch
        End Try
    End Sub
End Class
