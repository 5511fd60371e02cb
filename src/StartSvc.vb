Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.ServiceProcess
Imports Microsoft.VisualBasic

Public Class StartSvc
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' This must equal the name the installer registers. Both come from Shared.ServiceName.
        Me.ServiceName = [Shared].ServiceName

    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Public Shared Sub Main()
        Dim ServicesToRun As System.ServiceProcess.ServiceBase()

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New StartSvc}

        ' Run blocks until every service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ' Dispose of resources when the service is stopped.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

    End Sub

#End Region

    ''' <summary>
    ''' Shell returns once DirMon.exe is launched, so OnStart does not wait for it to exit. The
    ''' program runs as a child of the service, under the service account.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. Your service will not run
        ' until this method is exited.

        Try
            ' Source must be set before WriteEventLog writes an entry.
            [Shared].EventLog = New Diagnostics.EventLog
            [Shared].EventLog.Source = EventLogSource
            WriteEventLog("Starting DirMon Service", Diagnostics.EventLogEntryType.Information)

            ' Start the actual service. http://stackoverflow.com/questions/13198998/start-process-under-a-different-user
            ' In C++, we could use CreateProcessAsUser
            Shell("""C:\Program Files\SelvaTec\DirMon\DirMon.exe""", AppWinStyle.MinimizedNoFocus)

            WriteEventLog("StartedDirMon Service", Diagnostics.EventLogEntryType.Information)
            [Shared].EventLog.Dispose()
            [Shared].EventLog = Nothing

        Catch ex As Exception
            WriteEventLog("Start Service Error, Exception=" & ex.ToString(), Diagnostics.EventLogEntryType.Error)
            [Shared].EventLog.Dispose()
            [Shared].EventLog = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' TaskKill /f ends every process named DirMon.exe. Shell does not wait for it, so the stopped
    ''' entry can be written before the program has exited.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Try
            [Shared].EventLog = New Diagnostics.EventLog
            [Shared].EventLog.Source = EventLogSource
            WriteEventLog("Stopping DirMon Service", Diagnostics.EventLogEntryType.Information)

            ' Lazy way of killing the running app
            Shell("TaskKill /f /im DirMon.exe", AppWinStyle.MinimizedNoFocus)

            WriteEventLog("Stopped DirMon Service", Diagnostics.EventLogEntryType.Information)
            [Shared].EventLog.Dispose()
            [Shared].EventLog = Nothing

        Catch ex As Exception
            WriteEventLog("Stop Service Error, Exception=" & ex.ToString(), Diagnostics.EventLogEntryType.Error)
            [Shared].EventLog.Dispose()
            [Shared].EventLog = Nothing
        End Try
    End Sub

End Class
