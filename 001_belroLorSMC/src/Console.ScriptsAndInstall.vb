' Builds a new database by running SQL scripts through the osql command-line tool, and also
' handles an installer command, license key updates, log viewers and the start/stop buttons of
' four Windows services. A click on btnExecuteScripts starts a chain of background threads, each
' starting the next on success: ReplaceScriptDBName writes the chosen database name into the
' structure and data scripts, then ExecuteStructScript and ExecuteDataScript run them. After that,
' intActionID 1 runs SetPermissions before eventScriptComplete is raised, while intActionID 4
' raises it at once. Every osql step goes through ExecuteSQLCommand and then ReadSQLOutputFile,
' both returning True for failure, which stops the chain. Scripts are edited in place after a .bak
' copy is taken, and the copy is put back after osql runs so the tokens are there for the next
' run; all steps share the form's text boxes, radio buttons, intActionID, objThread and
' oSQLProcess.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Diagnostics.Process

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports AlreRen.velveRex.Library
Imports System.Configuration
Imports System.ServiceProcess

Partial Public Class Console
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the structure script through osql on the thread ReplaceScriptDBName starts, and starts
    ''' ExecuteDataScript on another thread only when osql started and its output check passed. The
    ''' script path is the folder of txtXMLScript plus txtStructScript, e.g. C:\Setup\install.xml
    ''' with Struct.sql gives C:\Setup\Struct.sql. No -d switch is passed, so osql starts in the
    ''' login's default database.
    ''' </summary>
    Public Sub ExecuteStructScript()
        Dim strParams As String = ""
        Dim blnExitFlag As Boolean

        Dim sServer As String
        Dim sLogin As String
        Dim sPassword As String

        Dim strFullPath As String
        Dim strScriptFile As String
        Dim strXMLDirectory As String

        Dim oFileInfo As FileInfo

        sServer = txtServerName.Text
        sLogin = txtUsername.Text
        sPassword = txtPassword.Text

        ' FileInfo is used only for DirectoryName, so txtXMLScript must hold a full file path;
        ' every script and log path hangs off that folder.
        oFileInfo = New System.IO.FileInfo(txtXMLScript.Text)

        strXMLDirectory = oFileInfo.DirectoryName
        strScriptFile = strXMLDirectory & "\" & txtStructScript.Text

        btnExecuteScripts.Enabled = False

        ' InStr is case-sensitive and any hit counts, so both "localhost" and
        ' "localhost\SQLEXPRESS" become blank and no -S switch is passed, which makes osql use the
        ' local default server; "LOCALHOST" is kept and passed as -S.
        If InStr(sServer, "localhost") Then
            'pad it with nothing = use local machine as server
            sServer = ""
        End If

        ' -E asks osql for a Windows trusted connection. Any state other than radWinNT checked
        ' falls to the SQL login branch. With server DB01 and login installer, that branch yields
        ' -SDB01 -Uinstaller -P followed by the password, then -i and the quoted script path.
        If radWinNT.Checked Then
            If sServer = "" Then
                strParams = "-E -i " & Chr(34) & strScriptFile & Chr(34)
            Else
                strParams = "-S" & sServer & " -E -i " & Chr(34) & strScriptFile & Chr(34)
            End If
        Else
            If sServer = "" Then
                strParams = "-U" & sLogin & " -P" & sPassword & " -i " & Chr(34) & strScriptFile & Chr(34)
            Else
                strParams = "-S" & sServer & " -U" & sLogin & " -P" & sPassword & " -i " & Chr(34) & strScriptFile & Chr(34)
            End If
        End If

        blnExitFlag = False

        If strParams <> "" Then
            RecordConnectionLog("Creating database structure")

            ' ExecuteSQLCommand returns True only when osql could not be started; only then are
            ' the output check and the template restore skipped, leaving the edited script and its
            ' .bak in place.
            blnExitFlag = ExecuteSQLCommand(strParams, "struct_output_log.txt")

            If blnExitFlag = False Then
                ' The output check can still turn a started run into a failure, and its result
                ' decides whether the chain goes on.
                blnExitFlag = ReadSQLOutputFile("struct_output_log.txt")

                'delete current script and rename bak out
                strFullPath = strXMLDirectory & "\" & Replace(txtStructScript.Text, "sql", "bak")

                ' Puts back the template copy made by ReplaceScriptDBName, so the file holds the
                ' <BELROLOR_DBNAME> placeholder again for the next run. This runs whenever osql
                ' started, whether or not the output file reports an error.
                System.IO.File.Delete(strScriptFile)
                System.IO.File.Copy(strFullPath, strScriptFile)
                System.IO.File.Delete(strFullPath)

            End If

        End If

        ' On failure the button is re-enabled after ReadSQLOutputFile disabled it, and the
        ' database name panel comes back so another name can be entered and the chain started
        ' again.
        If blnExitFlag = False Then
            'Once structure has been created successfully, proceed to execute data
            ' script.
            objThread = New Thread(AddressOf Me.ExecuteDataScript)

            ' objThread is shared by every step, so from here it refers to the data-script thread
            ' while this structure thread finishes and ends.
            objThread.Name = "Non-UI SQL Thread"
            objThread.Start()

        Else
            btnExecuteScripts.Enabled = True

            ImageProgress.Visible = False
            pnlDBName.Visible = True
        End If


    End Sub

    ''' <summary>
    ''' Second osql step: runs the data script named in txtDataScript against the database in
    ''' txtScriptDBName through -d. On success it hides the progress image, re-enables the button
    ''' and moves on according to intActionID. Unlike the structure step, no switches are built when
    ''' neither radio button is checked, so osql is skipped and the flow carries on as if it had
    ''' succeeded.
    ''' </summary>
    Public Sub ExecuteDataScript()
        Dim strParams As String = ""
        Dim blnExitFlag As Boolean

        Dim sServer As String
        Dim sLogin As String
        Dim sPassword As String

        Dim strFullPath As String
        Dim strScriptFile As String
        Dim strXMLDirectory As String

        Dim oFileInfo As FileInfo

        sServer = txtServerName.Text
        sLogin = txtUsername.Text
        sPassword = txtPassword.Text

        oFileInfo = New System.IO.FileInfo(txtXMLScript.Text)
        strXMLDirectory = oFileInfo.DirectoryName
        strScriptFile = strXMLDirectory & "\" & txtDataScript.Text

        If InStr(sServer, "localhost") Then
            'pad it with nothing = use local machine as server
            sServer = ""
        End If

        If radWinNT.Checked Then
            'local nt account
            If sServer = "" Then
                strParams = "-d " & txtScriptDBName.Text & " -E -i " & Chr(34) & strScriptFile & Chr(34)
            Else
                strParams = "-d " & txtScriptDBName.Text & " -S" & sServer & " -E -i " & Chr(34) & strScriptFile & Chr(34)
            End If

        ElseIf radUserpass.Checked Then
            'sql account
            If sServer = "" Then
                strParams = "-d " & txtScriptDBName.Text & " -U" & sLogin & " -P" & sPassword & " -i " & Chr(34) & strScriptFile & Chr(34)
            Else
                strParams = "-d " & txtScriptDBName.Text & " -S" & sServer & " -U" & sLogin & " -P" & sPassword & " -i " & Chr(34) & strScriptFile & Chr(34)
            End If
        End If

        blnExitFlag = False

        If strParams <> "" Then
            ' The connection panel's database box takes the new name before the run, so it shows
            ' the target even when this step fails.
            txtDatabase.Text = txtScriptDBName.Text
            RecordConnectionLog("Populating initial data against database '" & txtScriptDBName.Text & "'")

            ' Same contract as the structure step: True here means osql never started.
            blnExitFlag = ExecuteSQLCommand(strParams, "data_output_log.txt")

            If blnExitFlag = False Then
                blnExitFlag = ReadSQLOutputFile("data_output_log.txt")

                'delete current script and rename bak out
                strFullPath = strXMLDirectory & "\" & Replace(txtDataScript.Text, "sql", "bak")

                ' When osql could not start, this restore is skipped and the data .bak stays;
                ' ReplaceScriptDBName copies a leftover data .bak back over the script before
                ' taking a new copy.
                System.IO.File.Delete(strScriptFile)
                System.IO.File.Copy(strFullPath, strScriptFile)
                System.IO.File.Delete(strFullPath)
            End If

        End If

        ' On failure no further step starts, and the UI stays as the failing check left it.
        If blnExitFlag = False Then

            ImageProgress.Visible = False
            btnExecuteScripts.Enabled = True

            ' intActionID 1, the branch that removed the old database first, goes on to
            ' SetPermissions. 4 raises eventScriptComplete at once and skips the permission
            ' script. Any other value ends the chain without an event.
            If intActionID = 1 Then

                'Once data have been populated successfully, proceed to update SQL
                ' permissions.
                objThread = New Thread(AddressOf Me.SetPermissions)

                objThread.Name = "Non-UI SQL Thread"
                objThread.Start()
            ElseIf intActionID = 4 Then
                RaiseEvent eventScriptComplete()
            End If

        End If


    End Sub

    ''' <summary>
    ''' First worker step: takes .bak copies of both scripts, writes txtScriptDBName over every
    ''' &lt;BELROLOR_DBNAME&gt; token in each .sql file, and then starts ExecuteStructScript on a
    ''' new thread. No exception is caught here, so a missing script file stops the chain before the
    ''' structure step.
    ''' </summary>
    Public Sub ReplaceScriptDBName()
        'From this point, database has been removed successfully, and scripts
        ' are going to be executed to rebuild new database. 
        ' This section checks whether the scripts require editing to include 
        ' new database name, then create new script accordingly.


        Dim oStreamReader As StreamReader
        Dim oStreamWriter As StreamWriter

        Dim strFileContent As String

        Dim strStructScript As String
        Dim strDataScript As String
        Dim strXMLDirectory As String

        Dim oFileInfo As FileInfo

        RecordConnectionLog("Replace script with specified database name of '" & txtScriptDBName.Text & "'")

        oFileInfo = New System.IO.FileInfo(txtXMLScript.Text)

        strXMLDirectory = oFileInfo.DirectoryName
        strStructScript = txtStructScript.Text
        strDataScript = txtDataScript.Text

        ' .bak names come from Replace on the script name, which swaps every lowercase "sql" it
        ' finds: Struct.sql gives Struct.bak, but mysqlStruct.sql gives mybakStruct.bak. A
        ' leftover structure .bak is deleted, not restored, so the current .sql becomes the new
        ' template copy.
        If System.IO.File.Exists(strXMLDirectory & "\" & Replace(strStructScript, "sql", "bak")) Then
            System.IO.File.Delete(strXMLDirectory & "\" & Replace(strStructScript, "sql", "bak"))
        End If

        ' File.Copy without overwrite throws if the target exists, hence the delete just above.
        System.IO.File.Copy(strXMLDirectory & "\" & strStructScript, strXMLDirectory & "\" & Replace(strStructScript, "sql", "bak"))

        ' A leftover data .bak means an earlier run did not restore the data script, so the .bak
        ' is copied back over the .sql first and the template is used again.
        If System.IO.File.Exists(strXMLDirectory & "\" & Replace(strDataScript, "sql", "bak")) Then
            System.IO.File.Copy(strXMLDirectory & "\" & Replace(strDataScript, "sql", "bak"), strXMLDirectory & "\" & strDataScript, True)
            System.IO.File.Delete(strXMLDirectory & "\" & Replace(strDataScript, "sql", "bak"))
        End If
        ' This copy is what ExecuteDataScript puts back after osql has run.
        System.IO.File.Copy(strXMLDirectory & "\" & strDataScript, strXMLDirectory & "\" & Replace(strDataScript, "sql", "bak"))

        RecordConnectionLog("Reading script file '" & strStructScript & "'")

        oStreamReader = File.OpenText(strXMLDirectory & "\" & strStructScript)
        strFileContent = oStreamReader.ReadToEnd

        ' Plain text replacement of every token: with database name Sales, each <BELROLOR_DBNAME>
        ' becomes Sales. The reader is closed before File.CreateText reopens the same path, which
        ' needs the file released.
        strFileContent = strFileContent.Replace("<BELROLOR_DBNAME>", txtScriptDBName.Text)
        oStreamReader.Close()
        oStreamReader = Nothing

        ' File.CreateText truncates the file and writes UTF-8, so a script stored in another
        ' encoding comes back in UTF-8.
        oStreamWriter = File.CreateText(strXMLDirectory & "\" & strStructScript)
        oStreamWriter.Write(strFileContent)
        oStreamWriter.Close()
        oStreamWriter = Nothing

        oFileInfo = Nothing

        RecordConnectionLog("Update new script back into file '" & strStructScript & "'")

        RecordConnectionLog("Reading script file '" & strDataScript & "'")

        oStreamReader = File.OpenText(strXMLDirectory & "\" & strDataScript)
        strFileContent = oStreamReader.ReadToEnd

        strFileContent = strFileContent.Replace("<BELROLOR_DBNAME>", txtScriptDBName.Text)
        oStreamReader.Close()
        oStreamReader = Nothing

        oStreamWriter = File.CreateText(strXMLDirectory & "\" & strDataScript)
        oStreamWriter.Write(strFileContent)
        oStreamWriter.Close()
        oStreamWriter = Nothing

        oFileInfo = Nothing

        RecordConnectionLog("Update new script back into file '" & strDataScript & "'")

        ' These UI settings repeat what btnExecuteScripts_Click already set before starting this
        ' thread.
        btnExecuteScripts.Enabled = False
        pnlDBName.Visible = False

        ImageProgress.Visible = True

        ' Only reached when both scripts were rewritten; the structure and data steps later
        ' restore them from the .bak copies.
        objThread = New Thread(AddressOf Me.ExecuteStructScript)

        objThread.Name = "Non-UI SQL Thread"
        objThread.Start()

    End Sub

    ''' <summary>
    ''' Entry point of the install chain. A blank database name only shows a message. intActionID 1
    ''' first needs RemoveDatabase to return True, while 4 goes straight to the script chain, and
    ''' any other value does nothing.
    ''' </summary>
    Private Sub btnExecuteScripts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExecuteScripts.Click
        If txtScriptDBName.Text = "" Then
            MsgBox("Please enter database name you wish to create for belroLor before continuing")
        ElseIf intActionID = 1 Then
            'New installation
            'From this point, server must have been validated and can 
            ' proceed


            ' If there is existing database, remove it before creating 
            ' new one
            'also disable CompletionButton

            If RemoveDatabase() = True Then
                ' The button is disabled and the progress image shown before the worker starts, so
                ' the disabled button cannot start a second chain.
                btnExecuteScripts.Enabled = False
                pnlDBName.Visible = False

                ImageProgress.Visible = True

                objThread = New Thread(AddressOf Me.ReplaceScriptDBName)

                objThread.Name = "Non-UI SQL Thread"
                objThread.Start()

                ' Removing before adding keeps exactly one OnScriptComplete subscription however
                ' often the chain is started; RemoveHandler for a handler not yet attached does
                ' nothing.
                RemoveHandler eventScriptComplete, AddressOf OnScriptComplete
                AddHandler eventScriptComplete, AddressOf OnScriptComplete
            End If
        ElseIf intActionID = 4 Then
            'New installation
            'From this point, server must have been validated and can 
            ' proceed

            btnExecuteScripts.Enabled = False
            pnlDBName.Visible = False

            ImageProgress.Visible = True

            objThread = New Thread(AddressOf Me.ReplaceScriptDBName)

            objThread.Name = "Non-UI SQL Thread"
            objThread.Start()

            ' Same single-subscription pattern as the intActionID 1 branch.
            RemoveHandler eventScriptComplete, AddressOf OnScriptComplete
            AddHandler eventScriptComplete, AddressOf OnScriptComplete
        End If


    End Sub

    ''' <summary>
    ''' Runs osql.exe in a hidden window, waits for it to exit, and returns True only if starting or
    ''' waiting threw. osql's exit code is not read; whether the script worked is judged afterwards
    ''' from the output file by ReadSQLOutputFile.
    ''' </summary>
    Public Function ExecuteSQLCommand(ByVal strCommandLine As String, Optional ByVal outputFile As String = "") As Boolean
        'Execute shell commands based on the 

        Dim strCommand As String
        Dim strXMLDirectory As String
        Dim blnExitFlag As Boolean = False
        Dim oFileInfo As FileInfo

        ' Create a new process info structure.
        Dim pInfo As System.Diagnostics.ProcessStartInfo

        ' Given without a folder, so osql.exe has to be found by name when the process starts.
        strCommand = "osql.exe"
        pInfo = New System.Diagnostics.ProcessStartInfo(strCommand)

        oFileInfo = New System.IO.FileInfo(txtXMLScript.Text)
        strXMLDirectory = oFileInfo.DirectoryName

        Try

            ' Removing an old output file means ReadSQLOutputFile never judges a log left from an
            ' earlier run. An empty outputFile makes this path the folder itself, which
            ' File.Exists reports as missing.
            If System.IO.File.Exists(strXMLDirectory & "\" & outputFile) Then
                System.IO.File.Delete(strXMLDirectory & "\" & outputFile)
            End If

            RecordConnectionLog("Creating " & Chr(34) & outputFile & Chr(34) & " log file output to " & strXMLDirectory)

            ' Appends -b (abort on error), -n (no numbering or prompts) and -o (write results to
            ' the file). Example: -E -i "C:\Setup\Struct.sql" becomes -E -i "C:\Setup\Struct.sql"
            ' -b -n -o "C:\Setup\struct_output_log.txt".
            pInfo.Arguments = strCommandLine & " -b -n -o " & Chr(34) & strXMLDirectory & "\" & outputFile & Chr(34)

            pInfo.WindowStyle = ProcessWindowStyle.Hidden

            ' Start the process.
            oSQLProcess = Start(pInfo)

            ' Wait for the window to finish loading.
            oSQLProcess.WaitForExit()

            ' After a normal run the process is released and the shared field cleared, so
            ' oSQLProcess is Nothing between runs.
            oSQLProcess.Close()
            oSQLProcess.Dispose()
            oSQLProcess = Nothing
            pInfo = Nothing

        Catch ex As Exception
            ' Every exception lands here, not only a missing executable, and all of them log the
            ' same message.
            RecordConnectionLog("System cannot locate 'osql.exe'. Please make sure you have MSDE or Microsoft SQL Server installed on this machine.")
            blnExitFlag = True
        End Try

        ExecuteSQLCommand = blnExitFlag


    End Function

    ''' <summary>
    ''' Judges an osql output file in the script folder and returns True for failure. It reads the
    ''' first line, then the last; a one-line file tests the last line as an empty string, and an
    ''' empty file passes both tests and counts as success. On failure it also hides the progress
    ''' image and disables the button, but an exception returns True without logging or touching the
    ''' UI.
    ''' </summary>
    Public Function ReadSQLOutputFile(ByVal outputfilename As String) As Boolean
        Dim objStreamReader As StreamReader

        Dim strXMLDirectory As String
        Dim strFullPath As String
        Dim blnExitFlag As Boolean
        Dim oFileInfo As FileInfo

        oFileInfo = New System.IO.FileInfo(txtXMLScript.Text)
        strXMLDirectory = oFileInfo.DirectoryName
        strFullPath = strXMLDirectory & "\" & outputfilename

        blnExitFlag = False

        Try

            If System.IO.File.Exists(strFullPath) Then
                'File present. Read final output from file to see if script
                'executed successfully.

                objStreamReader = New StreamReader(System.IO.File.OpenRead(strFullPath))
                Dim strLine As String = ""

                Dim strMessage As String = ""

                ' The first line is read before the loop, so the loop sees only later lines, and
                ' strMessage ends as the final line read.
                strLine = objStreamReader.ReadLine() 'occurs on the first line only
                Do While objStreamReader.Peek() <> -1
                    strMessage = objStreamReader.ReadLine
                Loop

                objStreamReader.Close()
                objStreamReader = Nothing

                'strMessage will contain the final line in the output file
                ' If last line = 'Check previous errors.' then it is a fail
                ' Else it is a success

                ' Or first line contains word 'Msg' with an error number, it is a fail

                If String.Compare(strMessage, "Check previous errors.") = 0 Or (InStr(strLine, "Msg", CompareMethod.Text)) Then
                    'Abortive code

                    blnExitFlag = True

                    ' Update the file name of the actual error log.
                    RecordConnectionLog("Error executing script. Check '" & outputfilename & "' for details.")

                    ' The button stays disabled here; ExecuteStructScript re-enables it after a
                    ' failed structure run, while a failed data or permission run leaves it off.
                    ImageProgress.Visible = False
                    btnExecuteScripts.Enabled = False

                Else
                    RecordConnectionLog("Script executed successfully!")
                End If
            Else
                'This means the output file does not exist, hence something wrong
                ' with the transfer process.
                blnExitFlag = True

                ' ExecuteSQLCommand removed any older file before the run, so a missing file means
                ' this run produced none.
                RecordConnectionLog("Cannot find output file. Please make sure you have write permission to the belroLor installation folder.")

                ImageProgress.Visible = False
                btnExecuteScripts.Enabled = False
            End If


        Catch ex As Exception
            ' Something bad had happened.
            blnExitFlag = True

        End Try

        Return blnExitFlag

    End Function

    ''' <summary>
    ''' Last step for intActionID 1: picks the grant script that fits the login mode, fills its
    ''' tokens, runs it through osql and raises eventScriptComplete only on success. Each script is
    ''' copied to .bak with overwrite before editing and restored after the run, whatever the
    ''' result. When neither radio button is checked nothing runs and the event is still raised.
    ''' </summary>
    Public Sub SetPermissions()
        Dim strParams As String
        Dim strComputerName As String
        Dim strOSVersion As System.OperatingSystem
        Dim intMajorVersion As Integer
        Dim intMinorVersion As Integer
        Dim strLocalScript As String
        Dim strRemoteScript As String
        Dim strXMLDirectory As String
        Dim strLoginName As String
        Dim strLoginPwd As String
        Dim strServer As String
        Dim blnExitFlag As Boolean
        Dim oFileInfo As FileInfo

        'Checking OS version to see if it is a local server.
        strOSVersion = Environment.OSVersion
        intMajorVersion = strOSVersion.Version.Major
        intMinorVersion = strOSVersion.Version.Minor

        ' Uppercased, so a machine named build01 gives the account BUILD01\ASPNET below.
        strComputerName = UCase(SystemInformation.ComputerName)

        strLoginName = txtUsername.Text
        strLoginPwd = txtPassword.Text
        strServer = txtServerName.Text

        ' Same case-sensitive localhost rule as the script steps.
        If InStr(strServer, "localhost") Then
            'pad it with nothing = use local machine as server
            strServer = ""
        End If


        oFileInfo = New System.IO.FileInfo(txtXMLScript.Text)

        strXMLDirectory = oFileInfo.DirectoryName

        strLocalScript = "GrantPermissions_ForLocal.sql"
        strRemoteScript = "GrantPermissions_ForRemote.sql"

        strParams = ""
        blnExitFlag = False

        If radWinNT.Checked Then
            'use windows NT account

            If System.IO.File.Exists(strXMLDirectory & "\" & strLocalScript) Then

                ' Any .bak left by an earlier run is overwritten by this copy.
                RecordConnectionLog("Setup database permissions for local account")

                'Copy Structure Script to BAK
                System.IO.File.Copy(strXMLDirectory & "\" & strLocalScript, strXMLDirectory & "\" & Replace(strLocalScript, "sql", "bak"), True)

                Dim objReader As System.IO.StreamReader
                Dim objWriter As System.IO.StreamWriter
                Dim strText As String
                Dim strFullPath As String
                Dim strFullPath_Bak As String

                objReader = File.OpenText(strXMLDirectory & "\" & strLocalScript)
                strText = objReader.ReadToEnd()

                ' Only OS versions 5.0, 5.1, 5.2 and any 6.x fill <TRUSTEDACCOUNT>: 5.0 and 5.1
                ' use the machine's ASPNET account, while 5.2 and 6.x use NETWORK SERVICE. Any
                ' other version, such as major version 10, leaves the token and is rejected below.
                If intMajorVersion = 5 Then
                    'Windows 2000
                    'special modification of script is required to include 
                    ' <ComputerName>\ASPNET for com+ permission group 
                    ' assignment

                    Select Case intMinorVersion
                        Case 0      'Windows 2000
                            strText = Replace(strText, "<TRUSTEDACCOUNT>", strComputerName & "\ASPNET")
                        Case 1      'Windows XP
                            strText = Replace(strText, "<TRUSTEDACCOUNT>", strComputerName & "\ASPNET")
                        Case 2      'Windows 2003
                            strText = Replace(strText, "<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
                    End Select

                ElseIf intMajorVersion = 6 Then
                    'Windows 2008 machine.
                    strText = Replace(strText, "<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
                End If

                'also replace the variable for database name into script
                ' for both local and remote account

                If InStr(strText, "<TRUSTEDACCOUNT>") Then
                    'Operating System is not supported
                    blnExitFlag = True
                    ' The check looks for a leftover token, so a script that never held
                    ' <TRUSTEDACCOUNT> passes on any OS. On this path the .sql was never
                    ' rewritten, and the .bak copy stays until the next run overwrites it.
                    objReader.Close()
                    objReader = Nothing

                    RecordConnectionLog("Current operating system is not supported")
                Else

                    ' The database name is filled only after the account check passes, so a
                    ' rejected OS leaves the script untouched.
                    strText = Replace(strText, "<BELROLOR_DBNAME>", txtScriptDBName.Text)

                    objReader.Close()
                    objReader = Nothing

                    RecordConnectionLog("Update new script back into file '" & strLocalScript & "'")

                    ' Written back in UTF-8 by File.CreateText, after the reader above has
                    ' released the file.
                    objWriter = File.CreateText(strXMLDirectory & "\" & strLocalScript)
                    objWriter.Write(strText)
                    objWriter.Close()
                    objWriter = Nothing

                    oFileInfo = Nothing

                    'Now run the script.
                    If strServer = "" Then
                        ' The local script always runs with -E, and no -d is passed, so osql
                        ' starts in the login's default database.
                        strParams = "-E -i " & Chr(34) & strXMLDirectory & "\" & strLocalScript & Chr(34)
                    Else
                        strParams = "-S" & strServer & " -E -i " & Chr(34) & strXMLDirectory & "\" & strLocalScript & Chr(34)
                    End If

                    blnExitFlag = ExecuteSQLCommand(strParams, "permission_output.txt")
                    If blnExitFlag = False Then
                        blnExitFlag = ReadSQLOutputFile("permission_output.txt")
                    End If

                    If blnExitFlag = False Then
                        RecordConnectionLog("Database permission setup successfully!")
                    End If

                    'delete current script and rename bak out
                    strFullPath = strLocalScript
                    strFullPath_Bak = Replace(strLocalScript, "sql", "bak")


                    ' The restore runs whether osql failed or not, so the tokens are back in the
                    ' script for the next install.
                    System.IO.File.Delete(strXMLDirectory & "\" & strFullPath)
                    System.IO.File.Copy(strXMLDirectory & "\" & strFullPath_Bak, strXMLDirectory & "\" & strFullPath)
                    System.IO.File.Delete(strXMLDirectory & "\" & strFullPath_Bak)

                End If

            Else
                blnExitFlag = True
                RecordConnectionLog("Could not locate script file '" & strXMLDirectory & "\" & strLocalScript & "'")

            End If

        ElseIf radUserpass.Checked Then
            'use SQL user account

            If System.IO.File.Exists(strXMLDirectory & "\" & strRemoteScript) Then

                RecordConnectionLog("Setup database permissions for SQL account")

                ' The SQL-login script is backed up with overwrite, like the local one, before its
                ' three tokens are filled.
                System.IO.File.Copy(strXMLDirectory & "\" & strRemoteScript, strXMLDirectory & "\" & Replace(strRemoteScript, "sql", "bak"), True)

                Dim objReader As System.IO.StreamReader
                Dim objWriter As System.IO.StreamWriter
                Dim strText As String
                Dim strFullPath As String
                Dim strFullPath_Bak As String

                objReader = File.OpenText(strXMLDirectory & "\" & strRemoteScript)
                strText = objReader.ReadToEnd()

                ' For login app_user, <LOGINNAME> becomes app_user and <LOGINPASSWORD> the text in
                ' txtPassword; the same login then runs the script through -U and -P.
                strText = Replace(strText, "<BELROLOR_DBNAME>", txtScriptDBName.Text)
                strText = Replace(strText, "<LOGINNAME>", strLoginName)
                strText = Replace(strText, "<LOGINPASSWORD>", strLoginPwd)

                objReader.Close()
                objReader = Nothing

                ' The writer is closed before osql opens the script, so the run sees the filled-in
                ' text.
                objWriter = File.CreateText(strXMLDirectory & "\" & strRemoteScript)
                objWriter.Write(strText)
                objWriter.Close()

                'Now run the script.
                If strServer = "" Then
                    strParams = "-U" & strLoginName & " -P" & strLoginPwd & " -i " & Chr(34) & strXMLDirectory & "\" & strRemoteScript & Chr(34)
                Else
                    strParams = "-S" & strServer & " -U" & strLoginName & " -P" & strLoginPwd & " -i " & Chr(34) & strXMLDirectory & "\" & strRemoteScript & Chr(34)
                End If

                blnExitFlag = ExecuteSQLCommand(strParams, "permission_output.txt")
                If blnExitFlag = False Then
                    blnExitFlag = ReadSQLOutputFile("permission_output.txt")
                End If

                If blnExitFlag = False Then
                    RecordConnectionLog("Database permission setup successfully!")
                End If

                'delete current script and rename bak out
                strFullPath = strRemoteScript
                strFullPath_Bak = Replace(strRemoteScript, "sql", "bak")


                ' Restored whatever the outcome, which also replaces the filled-in login name and
                ' password in the script file with the template text.
                System.IO.File.Delete(strXMLDirectory & "\" & strFullPath)
                System.IO.File.Copy(strXMLDirectory & "\" & strFullPath_Bak, strXMLDirectory & "\" & strFullPath)
                System.IO.File.Delete(strXMLDirectory & "\" & strFullPath_Bak)

            Else
                blnExitFlag = True
                RecordConnectionLog("Could not locate script file '" & strXMLDirectory & "\" & strRemoteScript & "'")

            End If

        End If

        ' A failure in either branch stops the chain with no event; the log shows which step
        ' failed.
        If blnExitFlag = False Then
            'Once data have been populated successfully, proceed to completion.


            RaiseEvent eventScriptComplete()

        End If

    End Sub

    ''' <summary>
    ''' Points the connection panel at the database just built. The new name goes to
    ''' strBelroLorDatabase and txtDatabase, the stored connection string is cleared, intActionID
    ''' becomes 2, and Button1 is clicked in code before GetSystemInfo runs. intActionID is set
    ''' before the click, so code reading it during the click sees 2.
    ''' </summary>
    Public Sub InitialiseNewConnectionString()
        ConnectPanel.Enabled = True
        strBelroLorDatabase = txtScriptDBName.Text
        strConnectionString = ""

        txtDatabase.Enabled = True
        txtDatabase.Text = txtScriptDBName.Text

        intActionID = 2

        Button1.PerformClick()

        GetSystemInfo()

    End Sub

#Region " System.Config Activities"

    ''' <summary>
    ''' Checks the key in lblLicKey with CheckLicenseKey before SetLicenseKey stores it, both
    ''' through strConnectionString. GetSystemInfo refreshes the form only after a successful store,
    ''' and a False from SetLicenseKey shows no message.
    ''' </summary>
    Private Sub btnUpdateKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateKey.Click
        Dim oAppLicense As New AlreRen.velveRex.Library.ApplicationLicense

        oAppLicense.ConnectionString = strConnectionString

        If oAppLicense.CheckLicenseKey(lblLicKey.Text) Then
            If oAppLicense.SetLicenseKey(lblLicKey.Text) Then
                MsgBox("New license key updated")
                GetSystemInfo()
            End If
        Else
            MsgBox("Invalid license key provided. Cannot update!")
        End If

        oAppLicense = Nothing
    End Sub

#End Region

#Region " Viewing Scheduler and Mail In/ Mail Out Log"

    ''' <summary>
    ''' Each log button opens its own LogDetails window with a different LogMode (1 here, then 2, 3
    ''' and 4 for the other buttons), reading from the temp folder in oGlobalSettings; the mode is
    ''' set before OpenLogFile is called.
    ''' </summary>
    Private Sub btnMailIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMailIn.Click
        Dim objLogDetails As LogDetails

        objLogDetails = New LogDetails
        objLogDetails.LogMode = 1
        objLogDetails.OpenLogFile(oGlobalSettings.TempFolder)

        objLogDetails.Show()


    End Sub

    Private Sub btnMailOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMailOut.Click
        Dim objLogDetails As LogDetails

        objLogDetails = New LogDetails
        objLogDetails.LogMode = 2
        objLogDetails.OpenLogFile(oGlobalSettings.TempFolder)

        objLogDetails.Show()

    End Sub

    Private Sub btnScheduler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScheduler.Click
        Dim objLogDetails As LogDetails

        objLogDetails = New LogDetails
        objLogDetails.LogMode = 3
        objLogDetails.OpenLogFile(oGlobalSettings.TempFolder)

        objLogDetails.Show()
    End Sub

    ''' <summary>
    ''' Show opens the window modelessly, so several log windows can be open at once.
    ''' </summary>
    Private Sub btnCRMMailOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCRMMailOut.Click
        Dim objLogDetails As LogDetails

        objLogDetails = New LogDetails
        objLogDetails.LogMode = 4
        objLogDetails.OpenLogFile(oGlobalSettings.TempFolder)

        objLogDetails.Show()
    End Sub

#End Region

#Region " Run Windows Service WINS Version"

    ''' <summary>
    ''' Lets the user pick the .cmd installer, starting from what txtWinsInstaller holds; btnRun is
    ''' enabled only while the box holds a non-empty path.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        OpenFileDialog2.InitialDirectory = txtWinsInstaller.Text
        OpenFileDialog2.Filter = "Configuration files (*.cmd)|*.cmd"

        OpenFileDialog2.ShowDialog()

        txtWinsInstaller.Text = OpenFileDialog2.FileName

        OpenFileDialog2.Dispose()

        If txtWinsInstaller.Text <> "" Then
            btnRun.Enabled = True
        Else
            btnRun.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' True means error. A missing output file is treated as an error, as is any text lacking
    ''' "successfully" (case-insensitive).
    ''' </summary>
    Public Function ReadWinServiceOutputFile() As Boolean
        Dim blnError As Boolean = False

        ' A relative name resolves against the process's current folder, not the script folder
        ' used by the osql steps.
        Dim strPath As String = "installsrs_output.txt"

        Try
            If System.IO.File.Exists(strPath) Then
                'File present. Read final output from file to see if copy 
                ' executed successfully.

                Dim objStreamReader As StreamReader
                objStreamReader = New StreamReader(System.IO.File.OpenRead(strPath))

                Dim strFileContent As String = ""

                strFileContent = objStreamReader.ReadToEnd()

                objStreamReader.Close()
                objStreamReader = Nothing

                ' InStr with CompareMethod.Text ignores case, so "Successfully" or "SUCCESSFULLY"
                ' anywhere in the text counts as success, even next to other error text.
                If InStr(strFileContent, "successfully", CompareMethod.Text) = 0 Then
                    'Abortive code
                    blnError = True

                    ' Update the file name of the actual error log.
                    RecordWinServicesLog("An error occurred while executing windows services script. Check '" & strPath & "' for details")

                End If

            Else
                blnError = True

                RecordWinServicesLog("Cannot find output file '" & strPath & "'.")
            End If
        Catch ex As Exception
            ' Any read error counts as failure and is logged with its source.
            blnError = True

            RecordWinServicesLog(ex.Source & ": " & ex.Message)
        End Try

        ReadWinServiceOutputFile = blnError
    End Function

    ''' <summary>
    ''' Runs the installer on a worker thread so the form stays responsive; objThread is the same
    ''' field the SQL chain uses.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        RecordWinServicesLog("Run windows services registry")

        objThread = New Thread(AddressOf Me.RunInstaller)

        objThread.Name = "Non-UI Thread"
        objThread.Start()

    End Sub

    ''' <summary>
    ''' Runs addsrsreg.cmd, then the installer chosen in txtWinsInstaller, each hidden and waited on
    ''' in turn, and reports the result from ReadWinServiceOutputFile. The registry success line is
    ''' logged once that process exits, whatever its exit code. Any exception is only logged, with
    ''' no message box.
    ''' </summary>
    Public Sub RunInstaller()
        Dim strCommand As String
        Dim pInfo As System.Diagnostics.ProcessStartInfo

        strCommand = "addsrsreg.cmd"

        Try

            pInfo = New System.Diagnostics.ProcessStartInfo(strCommand)
            pInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' Start the process.
            oSQLProcess = Start(pInfo)

            ' Wait for the window to finish loading.
            oSQLProcess.WaitForExit()

            oSQLProcess.Close()
            oSQLProcess.Dispose()
            oSQLProcess = Nothing
            pInfo = Nothing

            RecordWinServicesLog("Windows services registry keys created successfully!")

            RecordWinServicesLog("Running windows services command line installer")

            ' The second process starts only after the first has exited, so the two commands never
            ' overlap.
            strCommand = txtWinsInstaller.Text
            pInfo = New System.Diagnostics.ProcessStartInfo(strCommand)
            pInfo.Arguments = " > installsrs_output.txt"
            pInfo.WindowStyle = ProcessWindowStyle.Hidden


            ' Start the process.
            oSQLProcess = Start(pInfo)

            ' Wait for the window to finish loading.
            oSQLProcess.WaitForExit()

            oSQLProcess.Close()
            oSQLProcess.Dispose()
            oSQLProcess = Nothing
            pInfo = Nothing

            ' ReadWinServiceOutputFile returns True for failure, hence the Not.
            If Not (ReadWinServiceOutputFile()) Then
                MsgBox("Windows services command line installer completed successfully!")
                RecordWinServicesLog("Windows services command line installer completed successfully!")
            Else
                MsgBox("An error occurred while running the windows service installer.")
            End If

        Catch ex As Exception
            RecordWinServicesLog(ex.Message)
        End Try

    End Sub

#Region " Logging & Progress Interface "

    ''' <summary>
    ''' Appends the short date, short time, a tab and the message, then scrolls to the caret and
    ''' repaints so the newest entry shows at once.
    ''' </summary>
    Public Sub RecordWinServicesLog(ByVal strMessage As String)
        Dim dtmDate As DateTime : dtmDate = Now

        txtServicesLog.AppendText(dtmDate.ToShortDateString & " " & dtmDate.ToShortTimeString & vbTab & strMessage & vbNewLine)
        txtServicesLog.ScrollToCaret()
        txtServicesLog.Refresh()
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Starts the browser executable with the vendor address as its argument; the process is
    ''' neither waited on nor kept.
    ''' </summary>
    Private Sub lnkAlreRen_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAlreRen.LinkClicked
        Dim oProcess As System.Diagnostics.Process
        Dim oStartInfo As New System.Diagnostics.ProcessStartInfo("iexplore.exe")

        oStartInfo.Arguments = "http://www.vendor.example"
        oProcess = System.Diagnostics.Process.Start(oStartInfo)

    End Sub

#Region " Windows Services "
    ''' <summary>
    ''' Goes through every installed service and sets the start/stop buttons from the current status
    ''' of the four named ones, matched case-insensitively. Only Running and Stopped change buttons;
    ''' pending or paused states, and services that are not installed, leave them as they are.
    ''' GetServices is called before the Try, so an error there is not caught by this handler.
    ''' </summary>
    Public Sub ReadWinServices()
        Dim ar As ServiceController()
        ar = ServiceController.GetServices()

        Try
            For Each sc As ServiceController In ar

                If String.Compare(sc.ServiceName, "BelroLorMailIn", True) = 0 Then
                    If sc.Status = ServiceControllerStatus.Running Then
                        DisableStartStopButton(sc.ServiceName, True)
                    End If
                    If sc.Status = ServiceControllerStatus.Stopped Then
                        DisableStartStopButton(sc.ServiceName, False)
                    End If

                End If

                If String.Compare(sc.ServiceName, "BelroLorMailOut", True) = 0 Then
                    If sc.Status = ServiceControllerStatus.Running Then
                        DisableStartStopButton(sc.ServiceName, True)
                    End If
                    If sc.Status = ServiceControllerStatus.Stopped Then
                        DisableStartStopButton(sc.ServiceName, False)
                    End If
                End If

                If String.Compare(sc.ServiceName, "BelroLorScheduler", True) = 0 Then
                    If sc.Status = ServiceControllerStatus.Running Then
                        DisableStartStopButton(sc.ServiceName, True)
                    End If
                    If sc.Status = ServiceControllerStatus.Stopped Then
                        DisableStartStopButton(sc.ServiceName, False)
                    End If
                End If

                If String.Compare(sc.ServiceName, "VelveRexMailOut", True) = 0 Then
                    If sc.Status = ServiceControllerStatus.Running Then
                        DisableStartStopButton(sc.ServiceName, True)
                    End If
                    If sc.Status = ServiceControllerStatus.Stopped Then
                        DisableStartStopButton(sc.ServiceName, False)
                    End If
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("Could not initialize Windows Service engine.  Restarting your computer may work", "Fatal Error: " & ex.Source)
        End Try
    End Sub


    ''' <summary>
    ''' Status True means the service is running, so Start is disabled and Stop enabled; False
    ''' reverses both. UCase makes the name match case-insensitive, and an unknown name changes
    ''' nothing.
    ''' </summary>
    Public Sub DisableStartStopButton(ByVal ServiceName As String, ByVal Status As Boolean)
        Select Case UCase(ServiceName)
            Case "BELROLORMAILIN"
                If Status = True Then
                    btnMailInStart.Enabled = False
                    btnMailInStop.Enabled = True
                Else
                    btnMailInStart.Enabled = True
                    btnMailInStop.Enabled = False
                End If
            Case "BELROLORMAILOUT"
                If Status = True Then
                    btnMailOutStart.Enabled = False
                    btnMailOutStop.Enabled = True
                Else
                    btnMailOutStart.Enabled = True
                    btnMailOutStop.Enabled = False
                End If
            Case "BELROLORSCHEDULER"
                If Status = True Then
                    btnSchedulerStart.Enabled = False
                    btnSchedulerStop.Enabled = True
                Else
                    btnSchedulerStart.Enabled = True
                    btnSchedulerStop.Enabled = False
                End If

            Case "VELVEREXMAILOUT"
                If Status = True Then
                    btnCRMMailOutStart.Enabled = False
                    btnCRMMailOutStop.Enabled = True
                Else
                    btnCRMMailOutStart.Enabled = True
                    btnCRMMailOutStop.Enabled = False
                End If
        End Select

    End Sub
#End Region

End Class
