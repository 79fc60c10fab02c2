Imports System.Collections.Concurrent
Imports AutoScanLibrary

' Tests share the FTDI_DEVICES variable and the service's TCP port, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestSupport

    Public Const ServiceAddress As String = "net.tcp://localhost:8523/AutoScanService"

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "autoscan-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function WaitUntil(Condition As Func(Of Boolean), Optional Timeout_ms As Integer = 10000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < Timeout_ms
            If Condition() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return Condition()
    End Function

    ''' <summary>
    ''' A reader stand-in folder holding one reader with these tag lines, as FTDI_DEVICES.
    ''' </summary>
    Public Function NewReaders(ParamArray TagLines() As String) As String
        Dim folder As String = NewFolder()
        File.WriteAllLines(Path.Combine(folder, "RDR0001"), TagLines)
        Environment.SetEnvironmentVariable("FTDI_DEVICES", folder)
        Return folder
    End Function

    Public Function ReadShared(FilePath As String) As String
        Using reader As New StreamReader(New FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Function Connect(Callback As TagCollector, Optional Address As String = ServiceAddress) As IAutoScanService
        Dim factory As New DuplexChannelFactory(Of IAutoScanService)(New InstanceContext(Callback), New NetTcpBinding(SecurityMode.None), Address)
        Callback.Factory = factory
        Return factory.CreateChannel()
    End Function

End Module

<CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Friend Class TagCollector
    Implements IAutoScanServiceCallback

    Public ReadOnly Tags As New ConcurrentQueue(Of String)
    Public Factory As DuplexChannelFactory(Of IAutoScanService)

    Public Sub TagRead(GUID As String) Implements IAutoScanServiceCallback.TagRead
        Tags.Enqueue(GUID)
    End Sub
End Class
