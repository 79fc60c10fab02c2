Imports AutoScanLibrary
Imports AutoScanSvc

Public Class ServiceTests
    Implements IDisposable

    Private Const Tag As String = "E20000000000000000000006"
    Private ReadOnly mHome As String = NewFolder()
    Private ReadOnly mStarted As New List(Of Process)
    Private ReadOnly LockFile As String = Path.Combine(Path.GetTempPath(), "AutoScanSvc.lock")

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In mStarted
            If Not p.HasExited Then p.Kill()
        Next
        Environment.SetEnvironmentVariable("FTDI_DEVICES", Nothing)
    End Sub

    Private Function Run(FileName As String, Arguments As String, Optional Output As Text.StringBuilder = Nothing) As Process
        Dim info As New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardError = True,
                                                                    .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        ' Saved settings go to this test's own home.
        For Each name As String In {"HOME", "XDG_CONFIG_HOME", "XDG_DATA_HOME"}
            info.EnvironmentVariables(name) = mHome
        Next
        Dim p As Process = Process.Start(info)
        AddHandler p.ErrorDataReceived, Sub(sender, e)
                                            If Output IsNot Nothing Then SyncLock Output : Output.AppendLine(e.Data) : End SyncLock
                                        End Sub
        p.BeginErrorReadLine()
        mStarted.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Starts the service as the README does, waits for its endpoint and registers for tags.
    ''' </summary>
    Private Function StartService(Collector As TagCollector, Output As Text.StringBuilder, ByRef Service As Process) As IAutoScanService
        ' mono-service refuses to start while a lock file is left from a run that was killed.
        File.Delete(LockFile)
        Service = Run("mono-service", "--debug -l:" & LockFile & " AutoScanSvc.exe", Output)
        Dim client As IAutoScanService = Nothing
        Assert.True(WaitUntil(Function()
                                  Try
                                      client = Connect(Collector)
                                      Return client.GetVersion() IsNot Nothing
                                  Catch ex As Exception
                                      Return False
                                  End Try
                              End Function, 20000))
        Return client
    End Function

    Private Sub StopService(Service As Process)
        Run("kill", "-TERM " & File.ReadAllText(LockFile).Trim()).WaitForExit()
        Assert.True(Service.WaitForExit(20000))
    End Sub

    <Fact>
    Public Sub ServiceScansServesAndKeepsItsConfigAcrossARestart()
        NewReaders(Tag & " 9")
        Dim tty As String = Path.Combine(mHome, "tty")
        Dim serial As String = Path.Combine(mHome, "serial.txt")
        Run("socat", String.Format("-u pty,raw,echo=0,link={0} OPEN:{1},creat,append", tty, serial))
        Assert.True(WaitUntil(Function() File.Exists(tty)))

        Dim output As New Text.StringBuilder()
        Dim service As Process = Nothing
        Dim collector As New TagCollector()
        Dim client As IAutoScanService = StartService(collector, output, service)

        Assert.StartsWith("AutoScanSvc,", client.GetVersion())
        Dim config As ScanConfig = client.GetConfig()
        Assert.Equal(Settings.Default.Properties("ComPort").DefaultValue, config.ComPort)
        client.RegisterForTagRead()
        Assert.True(WaitUntil(Function() collector.Tags.Contains(Tag)))

        config.ComPort = tty
        config.ReaderEquipmentCode = 22
        client.SetConfig(config)
        Assert.True(WaitUntil(Function() File.Exists(serial) AndAlso ReadShared(serial).Contains("mo1un1=2MAThing=" & Tag & vbCrLf)))
        Assert.True(WaitUntil(Function() output.ToString().Contains("read TxPower 2200")))

        StopService(service)
        Assert.Contains("System Manager stopped", output.ToString())

        Dim restarted As IAutoScanService = StartService(New TagCollector(), output, service)
        Assert.Equal(tty, restarted.GetConfig().ComPort)
        Assert.Equal(22.0, restarted.GetConfig().ReaderEquipmentCode)
        Assert.Equal(config.ScanCount, restarted.GetConfig().ScanCount)
        StopService(service)
    End Sub

    <Fact>
    Public Sub EveryRegisteredClientGetsTagsAndAGoneClientIsDropped()
        NewReaders(Tag & " 9")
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

            gone.Factory.Abort()
            Dim seen As Integer = staying.Tags.Count
            Assert.True(WaitUntil(Function() staying.Tags.Count > seen + 3))
            Assert.All(staying.Tags, Sub(t) Assert.Equal(Tag, t))
        Finally
            manager.Stop(5)
            host.Abort()
        End Try
    End Sub

End Class
