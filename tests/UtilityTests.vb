Imports AutoScan
Imports AutoScanLibrary

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own frmMain and
''' synchronization context.
''' </summary>
Public Class UtilityTests
    Implements IDisposable

    Private ReadOnly mForm As New frmMain()

    Public Sub New()
        ' As on the utility's UI thread: its posts run in the message loop.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Close()
        mForm.Dispose()
    End Sub

    <Fact>
    Public Sub WindowOpensWithTheServiceStopped()
        ' The window has to report Stopped with no lock file left from an earlier run.
        File.Delete(MonoService.LockFile)
        mForm.Show()

        Assert.Equal("Service: Stopped", mForm.ServiceStatusLabel.Text)
        Assert.Equal("Version: " & GetType(frmMain).Assembly.GetName().Version.ToString(), mForm.VersionStatusLabel.Text)
        Assert.False(mForm.GetConfigButton.Enabled OrElse mForm.SetConfigButton.Enabled)
        Dim ports As String() = IO.Ports.SerialPort.GetPortNames()
        ' The combo box is expected to hold the port names in current-culture order.
        Array.Sort(ports, StringComparer.CurrentCulture)
        Assert.Equal(ports, mForm.PortNameComboBox.Items.Cast(Of String)())
        ' These are the names of the System.IO.Ports.Handshake values in declared order.
        Assert.Equal({"None", "XOnXOff", "RequestToSend", "RequestToSendXOnXOff"}, mForm.HandshakeComboBox.Items.Cast(Of String)())
        Assert.Equal(6, mForm.BaudRateComboBox.Items.Count)
        Assert.Empty(mForm.TagListBox.Items)
    End Sub

    <Fact>
    Public Sub WindowFollowsTheServiceAndShowsItsConfigAndLiveTags()
        NewReaders("E20000000000000000000007 9", "E20000000000000000000008 9")
        Using service As New MonoService()
            Dim direct As IAutoScanService = service.Start(New TagCollector())
            Dim config As ScanConfig = direct.GetConfig()
            ' StopBits is changed through the service before the window opens, so "1.5" below
            ' proves the window loads its config from the service.
            config.StopBits = IO.Ports.StopBits.OnePointFive
            direct.SetConfig(config)
            mForm.Show()
            Assert.True(WaitUntil(Function() mForm.ServiceStatusLabel.Text = "Service: Running" AndAlso mForm.SetConfigButton.Enabled, 3000))
            Assert.Equal("20", mForm.RfidPowerTextBox.Text)
            Assert.Equal("9600", mForm.BaudRateComboBox.Text)
            Assert.Equal(0, mForm.ParityComboBox.SelectedIndex)
            Assert.Equal("1.5", mForm.StopBitsComboBox.Text)
            ' The reader's tag goes on top of a full list, which keeps its cap.
            mForm.TagListBox.Items.AddRange(Enumerable.Range(1, 501).Select(Function(i) CObj("old " & i)).ToArray())
            ' 501 old items plus the new tag still gives 501, so the oldest item must have been
            ' dropped.
            Assert.True(WaitUntil(Function() mForm.TagListBox.Items(0).Equals("E20000000000000000000007")))
            Assert.Equal(501, mForm.TagListBox.Items.Count)
            ' Running reported again adds no second handler: each read goes in once, the two tags in turn.
            CObj(GetType(frmMain).GetField("_monitor", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mForm)).Refresh()
            ' The condition never holds, so this only pumps messages for two seconds while reads
            ' are posted.
            WaitUntil(Function() False, 2000)
            ' A second handler would add each read twice in a row, making the top two items equal.
            Assert.NotEqual(mForm.TagListBox.Items(0), mForm.TagListBox.Items(1))

            mForm.RfidPowerTextBox.Text = ""
            ' The emptied text box is refilled only if the button fetches the config again from
            ' the running service.
            mForm.GetConfigButton.PerformClick()
            Assert.Equal("20", mForm.RfidPowerTextBox.Text)

            service.Stop()
            Assert.True(WaitUntil(Function() mForm.ServiceStatusLabel.Text = "Service: Stopped" AndAlso Not mForm.GetConfigButton.Enabled, 3000))
        End Using
    End Sub

    <Fact>
    Public Sub ClientSendsConfigAndIsReplacedWhenTheServiceHasGone()
        ' With no tag lines the reader file is empty, so only the config path is exercised.
        NewReaders()
        Dim client As AutoScanClient
        Using service As New MonoService()
            Dim direct As IAutoScanService = service.Start(New TagCollector())
            ' instance is shared; after the service is gone, reading it again yields a different
            ' object.
            client = AutoScanClient.instance
            Dim config As ScanConfig = client.GetScanConfig()
            config.ReaderEquipmentCode = 15.5
            config.LowerThreshold = 3

            Assert.True(client.SendScanConfig(config))
            Assert.True(WaitUntil(Function() direct.GetConfig().LowerThreshold = 3))
            Assert.True(WaitUntil(Function() service.Output.ToString().Contains("read TxPower 1550")))
            service.Stop()
        End Using

        Dim message As String = Nothing
        Dim replaced As AutoScanClient = AutoScanClient.instance
        ' The handler is attached before the failing call so the reported message is captured.
        AddHandler replaced.StatusUpdate, Sub(m) message = m
        Assert.NotSame(client, replaced)
        Assert.Null(replaced.GetScanConfig())
        Assert.NotNull(message)
        Assert.False(replaced.SendScanConfig(New ScanConfig()))
    End Sub

    <Fact>
    Public Sub UpgradeRunsOnceAndDebugLoggingChoosesTheLogLevel()
        Dim log As New StringWriter()
        Console.SetError(log)
        Try
            ' Clearing SettingsUpgraded makes the next form load perform the upgrade.
            Global.AutoScan.My.MySettings.Default.SettingsUpgraded = False
            Global.AutoScan.My.MySettings.Default.DebugLogging = True
            mForm.Show()
            Assert.True(Global.AutoScan.My.MySettings.Default.SettingsUpgraded)
            RenleTro.Logger.Log(RenleTro.Logger.LogLevel.Debug, "first")

            Global.AutoScan.My.MySettings.Default.DebugLogging = True
            Using second As New frmMain()
                second.Show()
            End Using
            RenleTro.Logger.Log(RenleTro.Logger.LogLevel.Debug, "second")
        Finally
            ' Standard error is restored with AutoFlush so later output is not held in a buffer.
            Console.SetError(New StreamWriter(Console.OpenStandardError()) With {.AutoFlush = True})
            Global.AutoScan.My.MySettings.Default.DebugLogging = False
            ' Saving DebugLogging as False keeps later runs out of debug logging.
            Global.AutoScan.My.MySettings.Default.Save()
        End Try
        ' The first load upgraded, which reloaded DebugLogging as saved (False); the second kept it.
        Assert.DoesNotContain("Debug first", log.ToString())
        Assert.Contains("Debug second", log.ToString())
    End Sub

    <Fact>
    Public Sub PasswordHashIsSha512Hex()
        ' The expected value is 128 lowercase hex characters, two for each of the 64 bytes of a
        ' 512-bit digest.
        Assert.Equal("ddaf35a193617abacc417349ae20413112e6fa4e89a97ea20a9eeee64b55d39a2192992a274fc1a836ba3c23a3feebbd454d4423643ce80e2a9ac94fa54ca49f",
                     Functions.Hash512("abc"))
    End Sub

End Class
