' Test support: serves a copy of a site folder through scripts/site (nginx + fastcgi-mono-server4) on a free
' loopback port. The copy links the folder's folders and copies its files (Mono serves a linked file as long as the
' link itself), web.config with the SQL Server stand-in's address 127.0.0.1,14330 pointed at the tests' own stand-in
' (StandIn) and any other text pairs given.
Imports System.Diagnostics
Imports System.IO

Public NotInheritable Class WebSite
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly Folder As String
    Private ReadOnly strRunFolder As String

    ''' <summary>strSiteFolder: relative to the checkout; strReplace: pairs of text to find and its replacement in web.config.</summary>
    Public Sub New(ByVal strSiteFolder As String, ByVal ParamArray strReplace() As String)
        Dim strRoot As String = StandIn.RepoRoot()
        Dim strSource As String = Path.Combine(strRoot, strSiteFolder)
        strRunFolder = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
        Folder = Path.Combine(strRunFolder, "site")
        Directory.CreateDirectory(Folder)
        For Each strEntry As String In Directory.GetFileSystemEntries(strSource)
            Dim strTarget As String = Path.Combine(Folder, Path.GetFileName(strEntry))
            If Path.GetFileName(strEntry).ToLowerInvariant() = "web.config" Then
                Dim strConfig As String = File.ReadAllText(strEntry).Replace("127.0.0.1,14330", "127.0.0.1," & StandIn.Port())
                For intPair As Integer = 0 To strReplace.Length - 2 Step 2
                    strConfig = strConfig.Replace(strReplace(intPair), strReplace(intPair + 1))
                Next
                File.WriteAllText(strTarget, strConfig)
            ElseIf Directory.Exists(strEntry) Then
                Run("ln", "-s """ & strEntry & """ """ & strTarget & """")
            Else
                File.Copy(strEntry, strTarget)
            End If
        Next
        Dim intPort As Integer = StandIn.FreePort()
        Run(Path.Combine(strRoot, "scripts/site"), "start test """ & Folder & """ " & intPort)
        Url = "http://127.0.0.1:" & intPort & "/"
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Dispose()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Dispose()
    End Sub

    Private Sub Run(ByVal strCommand As String, ByVal strArguments As String)
        Dim objInfo As New ProcessStartInfo(strCommand, strArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        objInfo.EnvironmentVariables("ENTERPRISE_RUN") = strRunFolder
        Dim objProcess As Process = Process.Start(objInfo)
        Dim strOutput As String = objProcess.StandardOutput.ReadToEnd() & objProcess.StandardError.ReadToEnd()
        objProcess.WaitForExit()
        If objProcess.ExitCode <> 0 Then Throw New InvalidOperationException(strCommand & " failed: " & strOutput)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Directory.Exists(strRunFolder) Then Return
        Try
            Run(Path.Combine(StandIn.RepoRoot(), "scripts/site"), "stop test")
            Directory.Delete(strRunFolder, True)
        Catch
        End Try
    End Sub
End Class
