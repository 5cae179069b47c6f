' Test support: runs one of the suite's service programs under mono-service (in the foreground, --no-daemon) from a
' copy of its build folder, with Mono's registry (MONO_REGISTRY_PATH) in a folder of its own that holds the value DSN
' under the key the service's appSettings RegistryKeyName names. Dispose ends the service.
Imports System.Diagnostics
Imports System.IO
Imports System.Xml

Public NotInheritable Class ServiceRun
    Implements IDisposable

    ''' <summary>The copy of the build folder: the service's working folder; its .exe.config may be edited before Start.</summary>
    Public ReadOnly Folder As String
    Public ReadOnly RegistryFolder As String
    Private ReadOnly strExe As String
    Private ReadOnly strRun As String
    Private objProcess As Process
    Private ReadOnly objOutput As New Text.StringBuilder

    ''' <summary>strBinFolder: the build folder, relative to the checkout; strExeName: the program's file name.</summary>
    Public Sub New(ByVal strBinFolder As String, ByVal strExeName As String, ByVal strDSN As String)
        strRun = Path.Combine(Path.GetTempPath(), "service-" & Guid.NewGuid().ToString("N"))
        Folder = Path.Combine(strRun, "bin")
        RegistryFolder = Path.Combine(strRun, "registry")
        Directory.CreateDirectory(Folder)
        For Each strFile As String In Directory.GetFiles(Path.Combine(StandIn.RepoRoot(), strBinFolder))
            File.Copy(strFile, Path.Combine(Folder, Path.GetFileName(strFile)))
        Next
        strExe = Path.Combine(Folder, strExeName)
        Dim strKey As String = AppSetting("RegistryKeyName")
        If String.IsNullOrEmpty(strKey) Then strKey = "SOFTWARE\AlreRen\BelroLor"
        Dim strKeyFolder As String = Path.Combine(RegistryFolder, "LocalMachine", strKey.Replace("\", "/").ToLowerInvariant())
        Directory.CreateDirectory(strKeyFolder)
        Dim objValues As New XmlDocument
        objValues.LoadXml("<values><value name=""DSN"" type=""string""/></values>")
        objValues.DocumentElement.FirstChild.InnerText = strDSN
        objValues.Save(Path.Combine(strKeyFolder, "values.xml"))
    End Sub

    ''' <summary>Reads or (with a value) sets one appSettings entry of the copy's .exe.config.</summary>
    Public Function AppSetting(ByVal strKey As String, Optional ByVal strValue As String = Nothing) As String
        Dim objConfig As New XmlDocument
        objConfig.Load(strExe & ".config")
        Dim objEntry As XmlElement = objConfig.SelectSingleNode("/configuration/appSettings/add[@key='" & strKey & "']")
        If strValue Is Nothing Then Return If(objEntry Is Nothing, Nothing, objEntry.GetAttribute("value"))
        If objEntry Is Nothing Then
            objEntry = objConfig.CreateElement("add")
            objEntry.SetAttribute("key", strKey)
            objConfig.SelectSingleNode("/configuration/appSettings").AppendChild(objEntry)
        End If
        objEntry.SetAttribute("value", strValue)
        objConfig.Save(strExe & ".config")
        Return strValue
    End Function

    Public Sub Start()
        Dim objInfo As New ProcessStartInfo("mono-service", "--no-daemon -l:""" & Path.Combine(Folder, "service.lock") & """ -d:""" & Folder & """ """ & strExe & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Folder}
        objInfo.EnvironmentVariables("MONO_REGISTRY_PATH") = RegistryFolder
        objInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        objProcess = New Process With {.StartInfo = objInfo}
        AddHandler objProcess.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock objOutput : objOutput.AppendLine(e.Data) : End SyncLock
        AddHandler objProcess.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock objOutput : objOutput.AppendLine(e.Data) : End SyncLock
        objProcess.Start()
        objProcess.BeginOutputReadLine()
        objProcess.BeginErrorReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Dispose()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Dispose()
    End Sub

    ''' <summary>What the service printed so far.</summary>
    Public Function Output() As String
        SyncLock objOutput
            Return objOutput.ToString()
        End SyncLock
    End Function

    ''' <summary>Waits until the condition holds (checked every half second), or fails after the seconds given.</summary>
    Public Sub WaitFor(ByVal objCondition As Func(Of Boolean), ByVal intSeconds As Integer, ByVal strWhat As String)
        Dim datGiveUp As Date = Now.AddSeconds(intSeconds)
        Do Until objCondition()
            If Now > datGiveUp Then Throw New TimeoutException("waited " & intSeconds & " s for " & strWhat & "; service output:" & vbLf & Output())
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If objProcess IsNot Nothing AndAlso Not objProcess.HasExited Then
                Process.Start("kill", objProcess.Id.ToString()).WaitForExit()
                If Not objProcess.WaitForExit(10000) Then objProcess.Kill()
            End If
            objProcess = Nothing
            If Directory.Exists(strRun) Then Directory.Delete(strRun, True)
        Catch
        End Try
    End Sub
End Class
