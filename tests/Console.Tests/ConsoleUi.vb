' Test support: runs the console (001) on an Xvfb display of its own, on one thread with a message loop, as
' the program joins it: the form is the application's default instance (My.Forms.Console). Run() executes a
' step on that thread while a timer answers the message boxes and file dialogs it opens.
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports belroLor_SMC

Public Class ConsoleUi
    Implements IDisposable

    Private objXvfb As Process
    Private objThread As Thread
    Private WithEvents objTimer As System.Windows.Forms.Timer
    Public Form As belroLor_SMC.Console
    Public ReadOnly BasePath As String = Path.Combine(Path.GetTempPath(), "smc-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly RegistryFolder As String = Path.Combine(BasePath, "registry")
    ''' <summary>The texts of the message boxes answered, oldest first.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The button that answers a message box (one that lacks it gets its first button).</summary>
    Public Answer As DialogResult = DialogResult.Yes
    Private objFileDialog As FileDialog
    Private strFileName As String

    Public Sub New()
        ' A display number picked at random, so that test runs side by side don't pick the same one.
        Dim objRandom As New Random()
        Dim intDisplay As Integer
        Do
            intDisplay = 300 + objRandom.Next(3000)
        Loop While File.Exists("/tmp/.X11-unix/X" & intDisplay) OrElse File.Exists("/tmp/.X" & intDisplay & "-lock")
        objXvfb = Process.Start(New ProcessStartInfo("Xvfb", ":" & intDisplay & " -screen 0 1280x1024x24") With {.UseShellExecute = False, .RedirectStandardError = True})
        Dim datGiveUp As Date = Now.AddSeconds(20)
        Do Until File.Exists("/tmp/.X11-unix/X" & intDisplay) OrElse Now > datGiveUp
            Thread.Sleep(100)
        Loop
        Environment.SetEnvironmentVariable("DISPLAY", ":" & intDisplay)
        ' osql.exe on the PATH as the console starts it (a link to the osql stand-in's start script, as
        ' scripts/smc makes it), and Mono's registry in a folder of this run.
        Directory.CreateDirectory(Path.Combine(BasePath, "bin"))
        Process.Start(New ProcessStartInfo("ln", "-s """ & Path.Combine(StandIn.RepoRoot(), "stubs/osql/osql") & """ """ & Path.Combine(BasePath, "bin/osql.exe") & """") With {.UseShellExecute = False}).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Path.Combine(BasePath, "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", RegistryFolder)
        ' Mono's file dialogs start in the folder they last showed, or else on the desktop; where that folder is
        ' gone (or there is no ~/Desktop) they stop at a message box. The desktop is this run's folder.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", BasePath)
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(belroLor_SMC.Console).Assembly.Location), "ApplicationSettings.xml"), Path.Combine(BasePath, "ApplicationSettings.xml"))

        Dim objReady As New ManualResetEvent(False)
        objThread = New Thread(Sub()
                                   belroLor_SMC.Console.strBasePath = BasePath
                                   Dim objForms As Object = GetType(belroLor_SMC.Console).Assembly.GetType("belroLor_SMC.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                                   Form = CType(objForms.GetType().GetProperty("Console").GetValue(objForms), belroLor_SMC.Console)
                                   objTimer = New System.Windows.Forms.Timer With {.Interval = 100}
                                   objTimer.Start()
                                   Form.Show()
                                   objReady.Set()
                                   Application.Run(Form)
                               End Sub)
        objThread.SetApartmentState(ApartmentState.STA)
        objThread.IsBackground = True
        objThread.Start()
        objReady.WaitOne(60000)
    End Sub

    ''' <summary>Runs a step on the form's thread and waits for it.</summary>
    Public Sub Run(ByVal objStep As Action)
        Form.Invoke(objStep)
    End Sub

    ''' <summary>Waits (the form's thread goes on) until the condition, checked on the form's thread, holds.</summary>
    Public Sub WaitFor(ByVal objCondition As Func(Of Boolean), ByVal intSeconds As Integer, ByVal strWhat As String)
        Dim datGiveUp As Date = Now.AddSeconds(intSeconds)
        Do Until CBool(Form.Invoke(objCondition))
            If Now > datGiveUp Then Throw New TimeoutException("Timed out waiting for " & strWhat)
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>The next file dialog that the given dialog opens picks this file.</summary>
    Public Sub OpenFile(ByVal objDialog As FileDialog, ByVal strFile As String)
        objFileDialog = objDialog
        strFileName = strFile
    End Sub

    ''' <summary>A control of the form (or of a control in it) by its name.</summary>
    Public Shared Function Find(Of T As Control)(ByVal objParent As Control, ByVal strName As String) As T
        Return CType(objParent.Controls.Find(strName, True)(0), T)
    End Function

    ''' <summary>Clicks a link as the user does.</summary>
    Public Shared Sub ClickLink(ByVal objLink As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objLink, New Object() {New LinkLabelLinkClickedEventArgs(objLink.Links(0))})
    End Sub

    Private Shared Function Field(ByVal objOwner As Object, ByVal strName As String) As Object
        Dim objType As Type = objOwner.GetType()
        Do While objType.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing
            objType = objType.BaseType
        Loop
        Return objType.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objOwner)
    End Function

    Private Sub objTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles objTimer.Tick
        For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If objForm.GetType().Name = "MessageBoxForm" AndAlso objForm.Visible Then
                Messages.Add(CStr(Field(objForm, "msgbox_text")))
                Dim aobjButtons() As Button = CType(Field(objForm, "buttons"), Button()).Where(Function(b) b IsNot Nothing).ToArray()
                Dim objButton As Button = aobjButtons.FirstOrDefault(Function(b) b.DialogResult = Answer)
                If objButton Is Nothing Then objButton = aobjButtons(0)
                objButton.PerformClick()
            End If
        Next
        If objFileDialog IsNot Nothing AndAlso CType(Field(objFileDialog, "form"), Form).Visible Then
            CType(Field(objFileDialog, "fileNameComboBox"), ComboBox).Text = strFileName
            CType(Field(objFileDialog, "openSaveButton"), Button).PerformClick()
            objFileDialog = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Form.Invoke(New Action(Sub() Application.ExitThread()))
        Catch
        End Try
        objThread.Join(5000)
        If Not objXvfb.HasExited Then objXvfb.Kill()
        Try
            Directory.Delete(BasePath, True)
        Catch
        End Try
    End Sub
End Class
