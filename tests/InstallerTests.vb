Public Class InstallerTests
    ''' <summary>
    ''' installutil builds DirMonInstaller through its constructor; what it registers is the service
    ''' that StartSvc runs, started automatically under LocalSystem.
    ''' </summary>
    <Fact>
    Public Sub RegistersTheServiceThatStartSvcRuns()
        Dim Installer As New Dirmon.DirMonInstaller

        Assert.Equal("DirMon Service", Installer.ServiceInstaller.ServiceName)
        Assert.Equal(New Dirmon.StartSvc().ServiceName, Installer.ServiceInstaller.ServiceName)
        Assert.Equal(ServiceStartMode.Automatic, Installer.ServiceInstaller.StartType)
        Assert.Equal(ServiceAccount.LocalSystem, Installer.ServiceProcessInstaller.Account)
        Assert.Equal(New Object() {Installer.ServiceProcessInstaller, Installer.ServiceInstaller}, Installer.Installers.Cast(Of Object)())
    End Sub
End Class
