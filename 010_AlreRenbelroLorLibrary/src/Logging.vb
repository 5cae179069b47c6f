Imports System.IO

''' <summary>
''' The services' text log. A module, so callers may write Logging.WriteToLogFile(...) or, with
''' Imports AlreRen.belroLor.Library.Logging, WriteToLogFile(...) alone.
''' </summary>
Public Module Logging
    Private ReadOnly objLock As New Object

    ''' <summary>
    ''' Starts an empty log file, replacing any file of that name.
    ''' </summary>
    Public Sub CreateLogFile(ByVal strFileName As String)
        SyncLock objLock
            File.WriteAllText(strFileName, "")
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds one line to the log, creating the file when it is missing. A failure to write is
    ''' swallowed, so logging never stops the caller.
    ''' </summary>
    Public Sub WriteToLogFile(ByVal strFileName As String, ByVal strText As String)
        SyncLock objLock
            Try
                File.AppendAllText(strFileName, strText & vbCrLf)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' When the log is larger than intMaxSize kilobytes, keeps it as the one backup (the name with
    ''' ".bak" in place of its 4-character extension, as the services name it) and starts a new
    ''' empty log. Returns True when the log was rotated.
    ''' </summary>
    Public Function Check_LogFile(ByVal strFileName As String, ByVal intMaxSize As Integer) As Boolean
        Dim strBackup As String = Left(strFileName, Len(strFileName) - 4) & ".bak"

        SyncLock objLock
            If Not File.Exists(strFileName) Then Return False
            If New FileInfo(strFileName).Length <= CLng(intMaxSize) * 1024 Then Return False
            If File.Exists(strBackup) Then File.Delete(strBackup)
            File.Move(strFileName, strBackup)
            File.WriteAllText(strFileName, "")
        End SyncLock
        Return True
    End Function
End Module
