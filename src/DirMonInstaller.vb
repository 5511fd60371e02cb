Imports System.ComponentModel
Imports System
Imports System.ServiceProcess
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) lets the install tool find this class and run its installers when the
''' assembly is installed.
''' </summary>
<RunInstaller(True)> Public Class DirMonInstaller
    Inherits System.Configuration.Install.Installer

#Region " Designer Genereated Code "

    ''' <summary>
    ''' The service is registered under Shared.ServiceName, the same name StartSvc gives itself, so
    ''' the installed entry matches the service that runs. It starts automatically under the
    ''' LocalSystem account.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Designer.
        InitializeComponent()

        ' Insert initialization code after the InitializeComponent.
        Me.ServiceInstaller.ServiceName = ServiceName
        Me.ServiceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        'In the future, consider ServiceAccount.LocalService or ServiceAccount.NetworkService
        Me.ServiceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
    End Sub

    'Installer overrides Dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents ServiceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Public WithEvents ServiceInstaller As System.ServiceProcess.ServiceInstaller
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ServiceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller
        Me.ServiceInstaller = New System.ServiceProcess.ServiceInstaller
        '
        'ServiceProcessInstaller
        '
        Me.ServiceProcessInstaller.Password = Nothing
        Me.ServiceProcessInstaller.Username = Nothing
        '
        'DirMonInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller, Me.ServiceInstaller})

    End Sub

#End Region

End Class
