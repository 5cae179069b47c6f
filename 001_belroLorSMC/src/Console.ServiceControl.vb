' Lets the console form start and stop a fixed set of Windows services by name, then brings its
' service display up to date. Each button handler passes a hard-coded service name to StartService
' or StopService. These scan the machine's service list for a match, issue the request, and block
' for up to 30 seconds until the new state is reached. They then call DisableStartStopButton and
' ReadWinServices to refresh the form. Failures inside the Try, including a timeout, end in a
' message box rather than propagating. The remaining handlers toggle the connection string box,
' send Enter in the login boxes to Button1, exit, and show the About dialog.
Imports System.ServiceProcess
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Partial Public Class Console
    Inherits System.Windows.Forms.Form

    '==========================================================
    'EXPOSING EVENTS
    '==========================================================
    Public Delegate Sub ScriptCompleteDelegate()
    Public Delegate Sub eventScriptCompleteEventHandler()

    '==========================================================
    'START SERVICE
    '==========================================================
    Public Sub StartService(ByVal ServiceName As String)

    Dim scServices() As ServiceProcess.ServiceController                     
     Dim serv As ServiceProcess.ServiceController    
     Dim blnFound As Boolean          
     ' GetServices runs before the Try, so an error while listing services is not caught by the
     ' message box below.
     scServices = ServiceProcess.ServiceController.GetServices          
     blnFound = False          
     Try    
                  
         For Each serv In scServices               
             ' The match is on the service name, not the display name, and ignores case, so
             ' "belrolormailin" finds "BelroLorMailIn".
             If String.Compare(serv.ServiceName, ServiceName, True) = 0 Then                      
                 blnFound = True                  
                 ' modStart Button                    
                 serv.Start()                
                 ' WaitForStatus blocks the UI thread for up to 30 seconds. If Running is not
                 ' reached, it throws a timeout exception that lands in the Catch and skips the
                 ' button and list refresh.
                 serv.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
                 ' True is passed after a start and False after a stop, so the flag tells
                 ' DisableStartStopButton which request just succeeded.
                 DisableStartStopButton(ServiceName, True)                     
                 ' modEnd                   
                ReadWinServices()   
                ' Service names are unique on a machine, so leaving at the first match means at
                ' most one service is acted on.
                Exit For           
          End If
                       
             Next                    

             ' A name with no match is reported with MsgBox rather than raised as an exception.
             If blnFound = False Then                     
                 MsgBox("'" & ServiceName & "' service could not be located")          
             End If

     Catch e As Exception     
        
        ' e.Source, the name of the component that raised the error, is shown in the title bar
        ' beside the fixed text.
        MessageBox.Show("Could not start service.  Ensure it is not disabled", "Fatal Error: " & e.Source)
    End Try   

    End Sub

    '==========================================================
    'STOP SERVICE
    '==========================================================
    Public Sub StopService(ByVal ServiceName As String)

        Dim scServices() As ServiceProcess.ServiceController     
        Dim serv As ServiceProcess.ServiceController    
        Dim blnFound As Boolean          
        ' As in StartService, the service list is read outside the Try, so a failure here is not
        ' handled by this method.
        scServices = ServiceProcess.ServiceController.GetServices          
        blnFound = False          
        Try                  
            For Each serv In scServices                         
                If String.Compare(serv.ServiceName, ServiceName, True) = 0 Then                              
                    blnFound = True                   
                    ' Stop is followed by a wait for the Stopped state, and throws if the
                    ' service cannot accept a stop request.
                    serv.Stop()                   
                    ' The same 30-second limit applies as for starting, and a timeout skips the
                    ' refresh below.
                    serv.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                    'modStart Button                       
                   DisableStartStopButton(ServiceName, False)                      
                   ' modEnd                       
                   ReadWinServices()                    
                   Exit For                       
               End If                            
               Next                           
              If blnFound = False Then                             
              MsgBox("'" & ServiceName & "' service could not be located")          
        End If     
        Catch e As Exception         
            MessageBox.Show("Could not stop service.  Ensure it is not disabled", "Fatal Error: " & e.Source)    
        End Try  
    End Sub


    ''' <summary>
    ''' Every exception from either call is shown with the same not-connected message, and the
    ''' second call is skipped if the first one throws.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Try
            GetSystemInfo()
            ReadWinServices()
        Catch ex As Exception : MsgBox("You are currently not connected to the belroLor database.") : End Try
    End Sub

    ''' <summary>
    ''' Each Start/Stop pair below hands one fixed service name to the shared routines. The CRM pair
    ''' targets VelveRexMailOut rather than a BelroLor service.
    ''' </summary>
    Private Sub btnMailInStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMailInStart.Click
        StartService("BelroLorMailIn")
    End Sub

    Private Sub btnMailInStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMailInStop.Click
        StopService("BelroLorMailIn")
    End Sub

    Private Sub btnMailOutStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMailOutStart.Click
        StartService("BelroLorMailOut")
    End Sub

    Private Sub btnMailOutStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMailOutStop.Click
        StopService("BelroLorMailOut")
    End Sub

    Private Sub btnSchedulerStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchedulerStart.Click
        StartService("BelroLorScheduler")
    End Sub

    Private Sub btnSchedulerStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchedulerStop.Click
        StopService("BelroLorScheduler")
    End Sub

Private Sub btnCRMMailOutStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCRMMailOutStart.Click
StartService("VelveRexMailOut")
End Sub
Private Sub btnCRMMailOutStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCRMMailOutStop.Click
StopService("VelveRexMailOut")
End Sub

    ''' <summary>
    ''' Each click flips the connection string box between shown and hidden without changing its
    ''' text.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        If txtConnString.Visible = True Then
            txtConnString.Visible = False
        Else
            txtConnString.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Enter in any of the four login boxes acts as a click on Button1, so the form can be
    ''' submitted from the keyboard.
    ''' </summary>
    Private Sub txtServerName_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtServerName.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub txtUsername_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsername.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub txtPassword_EnterKey(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub txtDatabase_EnterKey(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDatabase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Application.Exit closes every open form of the application, not just this one.
        Application.Exit()
    End Sub

    Private Sub AboutBelroLorSMCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutBelroLorSMCToolStripMenuItem.Click
        ' Passing Me as owner keeps the About box modal over the console until it is closed.
        Dim objAbout As New About
        objAbout.ShowDialog(Me)
    End Sub
End Class
