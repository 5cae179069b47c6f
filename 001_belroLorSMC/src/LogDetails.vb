''' <summary>
''' Shows the text of one of four log files, picked by LogMode, in a form. The caller sets LogMode,
''' then calls OpenLogFile with the folder that holds the logs. OpenLogFile shows the form first and
''' hides it again if the chosen file does not exist. Any error while reading is reported in a
''' message box and is not passed back to the caller.
''' </summary>
Public Class LogDetails
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private _strConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the values 1 to 4 select a log. Any other value leaves strFileName empty, so nothing is
    ''' read and the form stays visible with its previous text.
    ''' </summary>
    Private _intLogMode As Integer
    Public Property LogMode() As Integer
        Get
            Return _intLogMode
        End Get
        Set(ByVal Value As Integer)
            _intLogMode = Value
        End Set
    End Property

    Public Sub OpenLogFile(ByVal TempFolder As String)
        Try
            Dim aFileStream As System.IO.FileStream
            Dim aStreamReader As System.IO.StreamReader
            Dim strFileName As String

            ' The form is shown before the folder and mode are checked. An empty TempFolder or an
            ' unknown mode therefore leaves it on screen with no log loaded.
            Me.Show()

            strFileName = ""
            Select Case TempFolder
                Case ""
                Case Else
                    Select Case _intLogMode
                        Case 1
                            lblTitle.Text = "belroLor Mail In Log"
                            ' Names start with a backslash, so TempFolder is given without a
                            ' trailing one, e.g. "C:\Temp" gives "C:\Temp\BelroLorMailInLog.txt".
                            strFileName = "\BelroLorMailInLog.txt"
                        Case 2
                            lblTitle.Text = "belroLor Mail Out Log"
                            strFileName = "\BelroLorMailOutLog.txt"
                        Case 3
                            lblTitle.Text = "belroLor Scheduler Log"
                            strFileName = "\BelroLorScheduler.txt"
                        Case 4
                            lblTitle.Text = "velveRex Mail Out Log"
                            strFileName = "\VelveRexMailOutLog.txt"
                    End Select

                    Select Case strFileName
                        Case ""
                        Case Else
                            If System.IO.File.Exists(TempFolder & strFileName) Then
                                ' FileShare.ReadWrite lets the log be opened even while another
                                ' process still has it open for writing.
                                aFileStream = New System.IO.FileStream(TempFolder & strFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                                aStreamReader = New System.IO.StreamReader(aFileStream)

                                ' The whole file is read in one call and replaces whatever the
                                ' text box held before.
                                txtLog.Text = aStreamReader.ReadToEnd()

                                aFileStream.Close()
                                aFileStream = Nothing
                                aStreamReader.Close()
                                aStreamReader = Nothing
                            Else
                                ' Hides the form that was shown above, so a missing log never
                                ' leaves an empty window on screen.
                                Me.Hide()
                            End If
                    End Select
            End Select

        Catch ex As Exception
            ' An I/O or access error ends the load here, and the form keeps whatever state it had
            ' reached.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
