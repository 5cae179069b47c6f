' A Windows Forms user control that views and edits a database connection setting stored in two
' places. The first is the "DSN" value under the product's key in HKEY_LOCAL_MACHINE, on this
' machine or a named remote one. The second is the SqlServerConnectionString entry in a web.config
' file. The Get methods read the current setting and enable the matching Apply button. The Apply
' click handlers ask for confirmation, then call the Update methods, which save a backup under
' Console.strBasePath\Backup before writing the value from the text box. Progress and errors are
' reported through RecordDSNLog.
Imports Microsoft.Win32
Imports AlreRen.belroLor.Library
Imports System.IO
Imports System.Xml

Public Class DatabaseSettings
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Holds the HKLM root, local or remote, opened by whichever registry method ran last; both
    ''' registry methods reassign it before use.
    ''' </summary>
    Private objParentKey As RegistryKey

#Region " Windows Form  Designer "

    'Windows form functions for configuring DSN

    Private Sub btnConfigBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigBrowse.Click
        OpenFileDialog1.InitialDirectory = txtWebConfig.Text
        OpenFileDialog1.Filter = "Configuration files (*.config)|*.config"
        OpenFileDialog1.ShowDialog()
        ' An empty FileName means no file was chosen, so the path already in the text box is kept.
        If Not OpenFileDialog1.FileName = "" Then
            txtWebConfig.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()

        ' The connection string is looked up only when a path is present; GetWebDSNValue itself
        ' logs a missing file.
        If Not txtWebConfig.Text = "" Then
            GetWebDSNValue()
        End If
    End Sub
    ''' <summary>
    ''' Reads the DSN value from the product key on the machine named in txtMachineName and enables
    ''' the registry Apply button only when a non-empty value was read; any registry or network
    ''' exception is logged instead of thrown.
    ''' </summary>
    Public Sub GetRegistryDSNValue()
        Dim strValues As String
        Dim strDSN As String
        Dim objKey As RegistryKey
        Dim regNames() As String
        Dim intLoop As Integer

        objParentKey = Registry.LocalMachine

        Try
            ' "(local)", which btnRegDSN_Click fills in when the box is blank, means this machine;
            ' any other text is used as a remote host name.
            If String.Compare(txtMachineName.Text, "(local)") <> 0 Then
                objParentKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, txtMachineName.Text)
            End If

            objKey = objParentKey.OpenSubKey("Software\\AlreRen\\BelroLor")
            ' A missing key is created so that GetValueNames has a key to read; creating it needs
            ' write access to HKLM.
            If IsNothing(objKey) Then
                objParentKey.CreateSubKey("Software\\AlreRen\\BelroLor")
                objKey = objParentKey.OpenSubKey("Software\\AlreRen\\BelroLor")
            End If

            regNames = objKey.GetValueNames()

            ' String.Compare with two arguments is case-sensitive, so only a value named exactly
            ' "DSN" matches.
            For intLoop = 0 To UBound(regNames)
                strValues = regNames(intLoop)
                If String.Compare(strValues, "DSN") = 0 Then
                    RecordDSNLog("Registry DSN value found")
                    strDSN = objKey.GetValue(strValues)
                End If
            Next
            ' Apply stays disabled when no value was found, so a write cannot start from this
            ' state.
            If strDSN = "" Then
                RecordDSNLog("Could not find registry setting")
                btnRegApply.Enabled = False
            Else
                btnRegApply.Enabled = True
            End If
        Catch ex As Exception
            RecordDSNLog(ex.Message)
        End Try
    End Sub
    Public Sub UpdateRegistryDSN()
        ' Success is logged only when ModifyRegistrySettings returns True.
        If ModifyRegistrySettings() = True Then
            RecordDSNLog("Registry settings updated successfully .")
        End If
    End Sub
    ''' <summary>
    ''' Saves the old DSN into a .reg backup file, then writes txtRegDSN into the DSN value. Returns
    ''' True whenever it finishes; exceptions reach the caller.
    ''' </summary>
    Public Function ModifyRegistrySettings() As Boolean
        Dim strTemp As String
        Dim strValues As String
        Dim fileSettings As System.IO.StreamWriter
        Dim objKey As RegistryKey
        Dim strDate As String = Format(Now(), "yyyy/MM/dd hh:mm:ss tt")
        Dim regNames() As String
        Dim intLoop As Integer
        Dim strMachineName As String

        ' Removing the parentheses turns "(local)" into "local", which selects this machine; the
        ' same stripped name appears in the backup file name.
        strMachineName = Replace(Replace(txtMachineName.Text, "(", ""), ")", "")

        If String.Compare(strMachineName, "local") <> 0 Then
            objParentKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, strMachineName)
        Else
            objParentKey = Registry.LocalMachine
        End If

        ' Removing slashes, spaces and colons leaves a yyyyMMddhhmmsstt stamp with a 12-hour clock
        ' and an AM/PM suffix. Two backups made within the same second get the same name, and the
        ' later one overwrites the earlier.
        strDate = Replace(strDate, "/", "")
        strDate = Replace(strDate, " ", "")
        strDate = Replace(strDate, ":", "")
        ' Opened writable (True) because SetValue below needs write access.
        objKey = objParentKey.OpenSubKey("Software\\AlreRen\\BelroLor", True)
        If IsNothing(objKey) Then
            objParentKey.CreateSubKey("Software\\AlreRen\\BelroLor")
            objKey = objParentKey.OpenSubKey("Software\\AlreRen\\BelroLor", True)
        Else
            ' A backup is started only when the key already existed. The header follows the
            ' regedit 5.00 format, so the file can be merged back to restore the key.
            If Not Directory.Exists(Console.strBasePath & "\Backup") Then Directory.CreateDirectory(Console.strBasePath & "\Backup")
            fileSettings = New System.IO.StreamWriter(Console.strBasePath & "\Backup\belroLor_" & strMachineName & "_" & strDate & ".reg")
            fileSettings.WriteLine("Windows Registry Editor Version 5.00" & vbCrLf & vbCrLf & "[HKEY_LOCAL_MACHINE\SOFTWARE\AlreRen\BelroLor]")
            RecordDSNLog("Backup registry as 'belroLor_" & strMachineName & "_" & strDate & ".reg'")
        End If

        If Not IsNothing(objKey) Then
            regNames = objKey.GetValueNames()

            For intLoop = 0 To UBound(regNames)
                strValues = regNames(intLoop)
                If String.Compare(strValues, "DSN") = 0 Then
                    ' The old value is written as a "name"="value" line before it is overwritten,
                    ' so the backup holds the value from before the change.
                    fileSettings.WriteLine("""" & strValues & """=""" & objKey.GetValue(strValues) & """"c)

                    ' Only line feeds (Chr(10)) are removed from the text box contents; carriage
                    ' returns are kept.
                    strTemp = Replace(txtRegDSN.Text, Chr(10), "")

                    ' Both branches write a string, so empty input clears the value rather than
                    ' deleting it.
                    If strTemp <> "" Then
                        objKey.SetValue(strValues, strTemp)
                    Else
                        objKey.SetValue(strValues, "")
                    End If

                    Exit For
                End If
            Next
        End If
        ' Closing the writer flushes the backup to disk.
        If Not IsNothing(fileSettings) Then
            fileSettings.Close()
            fileSettings = Nothing
        End If
        objKey.Close()

        Return True
    End Function
    ''' <summary>
    ''' Loads the web.config named in txtWebConfig and walks the children of each connectionStrings
    ''' element, logging when a SqlServerConnectionString entry is found. The web Apply button is
    ''' then enabled only if txtWebDSN holds text.
    ''' </summary>
    Public Sub GetWebDSNValue()
        Dim FileTest As FileInfo
        Dim XMLDoc As XmlDocument
        Dim oElement As XmlNode
        Dim oAttribute As XmlAttribute
        Dim oNode As XmlNode
        Dim oNodeList As XmlNodeList
        Dim oAttributeCollection As XmlAttributeCollection
        Dim strName As String

        FileTest = New System.IO.FileInfo(txtWebConfig.Text)

        If FileTest.Exists Then
            XMLDoc = New System.Xml.XmlDocument
            XMLDoc.Load(txtWebConfig.Text)
            oNodeList = XMLDoc.GetElementsByTagName("connectionStrings")

            For Each oElement In oNodeList
                oNodeList = oElement.ChildNodes
                For Each oNode In oNodeList
                    oAttributeCollection = oNode.Attributes
                    ' Nodes whose names contain "#" (such as #comment and #text) have no attribute
                    ' collection, so they are skipped before their attributes are iterated.
                    If Not InStr(oNode.Name, "#", CompareMethod.Text) <> 0 Then
                        For Each oAttribute In oAttributeCollection
                            ' The name attribute is remembered so that the entry can be identified
                            ' once its connectionString attribute is reached. This relies on name
                            ' coming before connectionString in the element's attribute order.
                            If String.Compare(oAttribute.Name, "name") = 0 Then
                                strName = oAttribute.Value
                            End If

                            If String.Compare(oAttribute.Name, "connectionString") = 0 Then
                                If String.Compare(strName, "SqlServerConnectionString") = 0 Then
                                    RecordDSNLog("SqlServerConnectionString value found")
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Next
            Next

            If txtWebDSN.Text = "" Then
                RecordDSNLog("Cannot find SqlServerConnectionString value in web.config file")
                btnWebApply.Enabled = False
            Else
                btnWebApply.Enabled = True
            End If
        Else
            RecordDSNLog("File not found")
        End If

        FileTest = Nothing
    End Sub
    ''' <summary>
    ''' Copies web.config line by line to Backup\Web_&lt;stamp&gt;.config, using the same timestamp
    ''' format as the registry backup.
    ''' </summary>
    Public Sub BackupConfigFile()
        Dim fileRead As StreamReader
        Dim fileSettings As StreamWriter

        Dim strDate As String = Format(Now(), "yyyy/MM/dd hh:mm:ss tt")
        strDate = Replace(strDate, "/", "")
        strDate = Replace(strDate, " ", "")
        strDate = Replace(strDate, ":", "")

        If Not Directory.Exists(Console.strBasePath & "\Backup") Then Directory.CreateDirectory(Console.strBasePath & "\Backup")

        fileSettings = New System.IO.StreamWriter(Console.strBasePath & "\Backup\Web_" & strDate & ".config")

        fileRead = New System.IO.StreamReader(txtWebConfig.Text)
        ' Peek returns -1 at end of file, which ends the copy.
        Do While fileRead.Peek() <> -1
            fileSettings.WriteLine(fileRead.ReadLine())
        Loop
        fileRead.Close()
        fileRead = Nothing

        fileSettings.Close()
        fileSettings = Nothing

        RecordDSNLog("Old web.config file backup as 'Web_" & strDate & ".config'")
    End Sub
    ''' <summary>
    ''' Edits only the first connectionStrings element. In the first child whose name is
    ''' SqlServerConnectionString, it sets the connectionString attribute from txtWebDSN with line
    ''' feeds removed, then saves the whole document back to the same path.
    ''' </summary>
    Public Function ModifyWebConfig() As Boolean
        Dim XMLDoc As XmlDocument
        Dim oRoot As XmlElement
        Dim oNode As XmlNode
        Dim oAttributeCollection As XmlAttributeCollection
        Dim oAttribute As XmlAttribute
        Dim oAttribute1 As XmlAttribute
        Dim strTemp As String
        Dim strName As String

        XMLDoc = New XmlDocument
        XMLDoc.Load(txtWebConfig.Text)

        oRoot = CType(XMLDoc.GetElementsByTagName("connectionStrings").Item(0), XmlElement)

        For Each oNode In oRoot
            oAttributeCollection = oNode.Attributes

            Try
                If InStr(oNode.Name, "#", CompareMethod.Text) = 0 Then

                    For Each oAttribute In oAttributeCollection
                        If String.Compare(oAttribute.Name, "name") = 0 Then
                            strName = oAttribute.InnerXml.ToString
                        End If

                        If String.Compare(oAttribute.Name, "connectionString") = 0 Then
                            oAttribute1 = oAttribute
                        End If
                    Next

                    If String.Compare(strName, "SqlServerConnectionString") = 0 Then
                        strTemp = Replace(txtWebDSN.Text, Chr(10), "")
                        ' All three branches assign strTemp, including an empty string, so the
                        ' numeric check does not change the stored value.
                        If Not IsNumeric(strTemp) Then
                            If strTemp <> "" Then
                                oAttribute1.Value = strTemp
                                Exit For
                            Else
                                oAttribute1.Value = ""
                                Exit For
                            End If
                        Else
                            oAttribute1.Value = strTemp
                            Exit For
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failure on one entry is logged with the entry name in upper case and ends the
                ' scan; the document is still saved afterwards.
                RecordDSNLog(UCase(strName) & ": " & ex.Message)
                Exit For
            End Try
        Next

        ' Saving rewrites the file in place; the copy made by BackupConfigFile is then the only
        ' record of the previous content.
        XMLDoc.Save(txtWebConfig.Text)
        Return True
    End Function
    Public Sub UpdateWebConfig()
        'update procedure
        BackupConfigFile()
        If ModifyWebConfig() = True Then
            RecordDSNLog("Web config successfully updated.")
        End If
    End Sub
    Public Sub RecordDSNLog(ByVal strMessage As String)
        Dim strDateTime As New DateTime

        strDateTime = Now()

        ' Each entry has the form "date time<TAB>message" followed by CRLF. ScrollToCaret and
        ' Refresh keep the newest line visible and repaint it at once, because the callers run on
        ' the UI thread.
        txtDSNLog.AppendText(strDateTime.ToShortDateString & " " & strDateTime.ToShortTimeString & Chr(9) & strMessage & Chr(13) & Chr(10))
        txtDSNLog.ScrollToCaret()
        txtDSNLog.Refresh()
    End Sub
    Private Sub btnWebApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWebApply.Click
        Dim strMessage As String
        Dim strResult As MsgBoxResult

        ' The warning is given because ASP.NET restarts the web application when web.config
        ' changes, which ends the current user sessions.
        strMessage = "All current user sessions of belroLor HelpDesk will be broken." & vbCrLf & "All users will need to restart the application." & vbCrLf & "Are you sure you want to apply changes to the 'web.config' file?"
        strResult = MsgBox(strMessage, MsgBoxStyle.YesNo, "Web DSN Settings")

        If strResult = MsgBoxResult.Yes Then UpdateWebConfig()
    End Sub
    Private Sub btnRegDSN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegDSN.Click
        ' A blank machine name defaults to "(local)", which both registry methods treat as this
        ' machine.
        If txtMachineName.Text = "" Then txtMachineName.Text = "(local)"
        GetRegistryDSNValue()
    End Sub
    Private Sub btnRegApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegApply.Click
        Dim strResult As MsgBoxResult

        strResult = MsgBox("Are you sure you want to apply changes to the registry?", MsgBoxStyle.YesNo, "Registry DSN Settings")
        ' Nothing is written unless the user answers Yes.
        If strResult = MsgBoxResult.Yes Then UpdateRegistryDSN()
    End Sub
#End Region

End Class
