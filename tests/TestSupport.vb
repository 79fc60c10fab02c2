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
            ' Lets a form under test handle what was posted to it.
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(5)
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

''' <summary>
''' The service started as the README does, with saved settings in a home folder of its own.
''' </summary>
Friend Class MonoService
    Implements IDisposable

    Public Shared ReadOnly LockFile As String = Path.Combine(Path.GetTempPath(), "AutoScanSvc.lock")
    Public ReadOnly Home As String = NewFolder()
    Public ReadOnly Output As New Text.StringBuilder()
    Private ReadOnly mStarted As New List(Of Process)
    Private mService As Process

    Public Function Run(FileName As String, Arguments As String) As Process
        Dim info As New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardError = True,
                                                                    .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        For Each name As String In {"HOME", "XDG_CONFIG_HOME", "XDG_DATA_HOME"}
            info.EnvironmentVariables(name) = Home
        Next
        Dim p As Process = Process.Start(info)
        AddHandler p.ErrorDataReceived, Sub(sender, e)
                                            SyncLock Output
                                                Output.AppendLine(e.Data)
                                            End SyncLock
                                        End Sub
        p.BeginErrorReadLine()
        mStarted.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Starts the service and waits for its endpoint; the client is registered for tags.
    ''' </summary>
    Public Function Start(Collector As TagCollector) As IAutoScanService
        ' mono-service refuses to start while a lock file is left from a run that was killed.
        File.Delete(LockFile)
        mService = Run("mono-service", "--debug -l:" & LockFile & " AutoScanSvc.exe")
        Dim client As IAutoScanService = Nothing
        Assert.True(WaitUntil(Function()
                                  Try
                                      client = Connect(Collector)
                                      client.RegisterForTagRead()
                                      Return True
                                  Catch ex As Exception
                                      Return False
                                  End Try
                              End Function, 20000))
        Return client
    End Function

    ''' <summary>
    ''' Stops the service as the README does.
    ''' </summary>
    Public Sub [Stop]()
        Run("kill", "-TERM " & File.ReadAllText(LockFile).Trim()).WaitForExit()
        Assert.True(mService.WaitForExit(20000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In mStarted
            If Not p.HasExited Then p.Kill()
        Next
        Environment.SetEnvironmentVariable("FTDI_DEVICES", Nothing)
    End Sub
End Class
