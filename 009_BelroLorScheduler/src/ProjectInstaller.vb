Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

''' <summary>
''' RunInstaller(True) lets InstallUtil find this class and install the service as BelroLorScheduler
''' under LocalSystem.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' InitializeComponent never assigns components, so this check skips the Dispose call.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.Description = "Scheduling engine for belroLor"
        Me.ServiceInstaller1.DisplayName = "BelroLorScheduler"
        Me.ServiceInstaller1.ServiceName = "BelroLorScheduler"
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

End Class
