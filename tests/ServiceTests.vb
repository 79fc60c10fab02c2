Imports AutoScanLibrary
Imports AutoScanSvc

Public Class ServiceTests

    Private Const Tag As String = "E20000000000000000000006"

    <Fact>
    Public Sub ServiceScansServesAndKeepsItsConfigAcrossARestart()
        ' Setting FTDI_DEVICES here matters because Run starts the service with this process's
        ' environment, so the service finds the reader folder with this tag line.
        NewReaders(Tag & " 9")
        Using service As New MonoService()
            Dim tty As String = Path.Combine(service.Home, "tty")
            Dim serial As String = Path.Combine(service.Home, "serial.txt")
            ' socat makes a pty linked at tty and appends whatever arrives on it to serial.txt, so
            ' the port the service writes to can be checked as a file.
            service.Run("socat", String.Format("-u pty,raw,echo=0,link={0} OPEN:{1},creat,append", tty, serial))
            Assert.True(WaitUntil(Function() File.Exists(tty)))

            Dim collector As New TagCollector()
            Dim client As IAutoScanService = service.Start(collector)

            Assert.StartsWith("AutoScanSvc,", client.GetVersion())
            Dim config As ScanConfig = client.GetConfig()
            ' Before any SetConfig the fresh Home holds no saved settings, so the port must be the
            ' settings default.
            Assert.Equal(Settings.Default.Properties("ComPort").DefaultValue, config.ComPort)
            Assert.True(WaitUntil(Function() collector.Tags.Contains(Tag)))

            config.ComPort = tty
            config.ReaderEquipmentCode = 22
            client.SetConfig(config)
            ' ReadShared is needed because socat keeps serial.txt open for appending while the
            ' test reads it.
            Assert.True(WaitUntil(Function() File.Exists(serial) AndAlso ReadShared(serial).Contains("mo1un1=2MAThing=" & Tag & vbCrLf)))
            ' The code 22 set above shows up as TxPower 2200, a factor of 100; UtilityTests checks
            ' the same with 15.5 and 1550.
            Assert.True(WaitUntil(Function() service.Output.ToString().Contains("read TxPower 2200")))

            service.Stop()
            Assert.Contains("System Manager stopped", service.Output.ToString())

            ' The second start shares the same Home, so these values can only come from settings
            ' the first run saved.
            Dim restarted As IAutoScanService = service.Start(New TagCollector())
            Assert.Equal(tty, restarted.GetConfig().ComPort)
            Assert.Equal(22.0, restarted.GetConfig().ReaderEquipmentCode)
            ' ScanCount was never set, so an equal value shows untouched fields survive the
            ' restart too.
            Assert.Equal(config.ScanCount, restarted.GetConfig().ScanCount)
            service.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub EveryRegisteredClientGetsTagsAndAGoneClientIsDropped()
        NewReaders(Tag & " 9")
        ' The service is hosted in-process on port 8524 rather than through mono-service, so no
        ' lock file or second process is involved.
        Dim manager As New AutoScanManager()
        Dim host As New ServiceHost(New AutoScanService(manager))
        Dim address As String = "net.tcp://localhost:8524/AutoScanTest"
        host.AddServiceEndpoint(GetType(IAutoScanService), New NetTcpBinding(SecurityMode.None), address)
        host.Open()
        manager.Start()
        Try
            Dim gone As New TagCollector(), staying As New TagCollector()
            Connect(gone, address).RegisterForTagRead()
            Connect(staying, address).RegisterForTagRead()
            Assert.True(WaitUntil(Function() gone.Tags.Count > 0 AndAlso staying.Tags.Count > 0))

            ' Abort drops the client without closing its session; the test passes only if the
            ' service keeps sending to the other client, more than three further tags.
            gone.Factory.Abort()
            Dim seen As Integer = staying.Tags.Count
            Assert.True(WaitUntil(Function() staying.Tags.Count > seen + 3))
            Assert.All(staying.Tags, Sub(t) Assert.Equal(Tag, t))
        Finally
            manager.Stop(5)
            host.Abort()
            ' Nothing here runs MonoService.Dispose, so the reader variable is cleared by hand.
            Environment.SetEnvironmentVariable("FTDI_DEVICES", Nothing)
        End Try
    End Sub

End Class
