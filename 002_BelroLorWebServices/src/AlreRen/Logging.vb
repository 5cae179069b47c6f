Namespace AlreRen

    ''' <summary>
    ''' The web services' text log (appSettings LogFile): the helpdesk library's Logging, under the
    ''' name that the services call it by.
    ''' </summary>
    Public Module Logging

        Public Sub CreateLogFile(ByVal strFileName As String)
            Global.AlreRen.belroLor.Library.Logging.CreateLogFile(strFileName)
        End Sub

        Public Sub WriteToLogFile(ByVal strFileName As String, ByVal strText As String)
            Global.AlreRen.belroLor.Library.Logging.WriteToLogFile(strFileName, strText)
        End Sub

    End Module

End Namespace
