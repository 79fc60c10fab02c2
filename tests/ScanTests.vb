Imports AutoScanLibrary
Imports AutoScanSvc

''' <summary>
''' Opens the manager's parts to the tests.
''' </summary>
Friend Class ObservedManager
    Inherits AutoScanManager

    ''' <summary>
    ''' Exposes the manager's reader control; StartManager waits for it to be non-Nothing before
    ''' Config is changed.
    ''' </summary>
    Public ReadOnly Property Reader As M5eControl
        Get
            Return mReaderCtrl
        End Get
    End Property

    Public ReadOnly Property TagManager As RFIDTagManager
        Get
            Return mTagMgr
        End Get
    End Property
End Class

Public Class ScanTests
    Implements IDisposable

    ''' <summary>
    ''' An empty file in a fresh folder used as the serial port's device, so the lines sent can be
    ''' read back.
    ''' </summary>
    Private ReadOnly mPort As String = Path.Combine(NewFolder(), "port")
    Private mManager As ObservedManager

    Public Sub New()
        File.WriteAllText(mPort, "")
        Settings.Default.ComPort = mPort
        Settings.Default.LowerThreshold = 5
        ' 60 s: a tag stays known for the whole test.
        Settings.Default.ScanCount = 30000
        Settings.Default.ReaderEquipmentCode = 20
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mManager IsNot Nothing Then mManager.Stop(5)
        ' Clears the folder that the FTDI device listing reads, so no readers are left attached
        ' for the next test.
        Environment.SetEnvironmentVariable("FTDI_DEVICES", Nothing)
    End Sub

    Private Function StartManager() As ObservedManager
        mManager = New ObservedManager()
        mManager.Start()
        ' Config may only be set once the manager thread has made its queue, just before the reader.
        WaitUntil(Function() mManager.Reader IsNot Nothing)
        Return mManager
    End Function

    <Fact>
    Public Sub EachNewTagGoesOutTheSerialLineOnce()
        ' The same EPC twice, a non-EPC id sent as Non-AWC, and RSSI 4 below LowerThreshold 5,
        ' which is expected to send nothing.
        NewReaders("E20000000000000000000001 7", "E20000000000000000000001 7", "ABCD 9", "E20000000000000000000002 4")
        StartManager()

        ' Each line ends in CRLF because the serial link writes the text exactly as given.
        Dim expected As String = "mo1un1=2MAThing=E20000000000000000000001" & vbCrLf & "mo1un1=2MAThing=Non-AWC" & vbCrLf
        Assert.True(WaitUntil(Function() ReadShared(mPort).Length >= expected.Length))
        ' Later inventories see the same tags again: OldTag reads send nothing.
        Threading.Thread.Sleep(1000)
        Assert.Equal(expected, ReadShared(mPort))
    End Sub

    <Fact>
    Public Sub ConfigChangeIsAppliedOnTheManagerThread()
        NewReaders()
        Dim manager As ObservedManager = StartManager()
        Dim newPort As String = Path.Combine(NewFolder(), "port2")
        File.WriteAllText(newPort, "")
        NewReaders("E20000000000000000000003 2")

        ' ScanCount 40000 is expected to give an 80000 ms tag timeout, and 23 dBm is the top of
        ' the valid power range.
        manager.Config = New ScanConfig With {.ComPort = newPort, .ReaderEquipmentCode = 23, .LowerThreshold = 0, .ScanCount = 40000,
                                              .BaudRate = 9600, .DataBits = 8, .StopBits = 1}

        Assert.True(WaitUntil(Function() ReadShared(newPort).Contains("MAThing=E20000000000000000000003")))
        Assert.Equal(23.0, manager.Reader.TxPower)
        Assert.Equal(80000, manager.TagManager.TagTimeout_ms)
        Assert.Equal(newPort, Settings.Default.ComPort)
        Assert.Equal(CSByte(0), manager.Config.LowerThreshold)
    End Sub

    <Fact>
    Public Sub ReaderReconnectsWhenItsFileComesBack()
        Dim readers As String = NewReaders()
        Dim log As New StringWriter()
        ' Logger output goes to this writer; it is synchronized because the manager thread writes
        ' while the test reads.
        Console.SetError(TextWriter.Synchronized(log))
        StartManager()
        ' The 20 dBm from the settings reaches the reader as 2000 cdBm once it is configured.
        Assert.True(WaitUntil(Function() log.ToString().Contains("read TxPower 2000")))
        ' Cleared so that the later check only matches the settings sent on reconnect.
        log.GetStringBuilder().Clear()
        Dim reader As String = Path.Combine(readers, "RDR0001")
        File.Delete(reader)
        ' Gives the manager time to see the file gone, when inventory fails with a device-gone
        ' code, before it comes back.
        Threading.Thread.Sleep(700)
        File.WriteAllText(reader, "E20000000000000000000004 8")

        Assert.True(WaitUntil(Function() ReadShared(mPort).Contains("MAThing=E20000000000000000000004")))
        ' The reconnected reader is given its settings again.
        Assert.True(WaitUntil(Function() log.ToString().Contains("read TxPower 2000")))
    End Sub

    <Fact>
    Public Sub TagManagerCodesNewSeenAndExpired()
        Dim tags As New RFIDTagManager(200)

        Assert.Equal(RFIDTagManager.TagType.NewTag, CType(tags.UpsertTag("A"), RFIDTagManager.TagType))
        Assert.Equal(RFIDTagManager.TagType.OldTag, CType(tags.UpsertTag("A"), RFIDTagManager.TagType))
        ' 300 ms exceeds the 200 ms timeout, so the next read is expected as NewPalette and the
        ' one after as NewTag again.
        Threading.Thread.Sleep(300)
        Assert.Equal(RFIDTagManager.TagType.NewPalette, CType(tags.UpsertTag("A"), RFIDTagManager.TagType))
        Assert.Equal(RFIDTagManager.TagType.NewTag, CType(tags.UpsertTag("A"), RFIDTagManager.TagType))
    End Sub

    <Fact>
    Public Sub ReaderDetectionAndPowerRange()
        Dim readers As String = NewReaders()

        ' An existing reader file is detected; a path with no file is not.
        Assert.True(M5eControl.DetectReader(Path.Combine(readers, "RDR0001")))
        Assert.False(M5eControl.DetectReader(Path.Combine(readers, "missing")))
        ' Power is valid from 10 to 23 dBm inclusive; half a step past either end fails.
        Assert.True(M5eControl.TxPowerIsValid(10) AndAlso M5eControl.TxPowerIsValid(23))
        Assert.False(M5eControl.TxPowerIsValid(9.5) OrElse M5eControl.TxPowerIsValid(23.5))
    End Sub

End Class
