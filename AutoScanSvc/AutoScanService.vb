Imports System.ServiceModel
Imports AutoScanLibrary
Imports RenleTro.Logger
Imports RenleTro.RFID.ThingMagic.C1G2

''' <summary>
''' Single instance lets the host pass in a constructed object, so all clients share this one object
''' and one callback list.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)> _
Public Class AutoScanService
    Implements IAutoScanService

    Private ReadOnly mCallbackList As IList(Of IAutoScanServiceCallback) = New List(Of IAutoScanServiceCallback)()

    '-------------[Service Host Injected Params]---------------
    ' ScanMgr: 
    ' Instance variable to hold the relevant ScanMgr of this service object
    Private ReadOnly ScanMgr As AutoScanManager
    '----------------------------------------------------------

    Private Shared mInvalidCallbacks As New List(Of IAutoScanServiceCallback) 'static list of invalid channels

    Public Sub New(ScanMgr As AutoScanManager)

        ' Assign injected params.
        Me.ScanMgr = ScanMgr

        ' Add event handler
        AddHandler Me.ScanMgr.EventProcessed, AddressOf ScanMgr_OnEventProcessed
    End Sub

    Public Function GetVersion() As String Implements IAutoScanService.GetVersion
        ' Use a reference to the AutoScanSvc (*.EXE) assembly for Version info
        Return GetType(AutoScanService).Assembly.FullName
    End Function

    Public Sub RegisterForTagRead() Implements IAutoScanService.RegisterForTagRead

        'determine the callback channel to the currently invoked client
        Dim callback = OperationContext.Current.GetCallbackChannel(Of IAutoScanServiceCallback)()

        If callback IsNot Nothing Then
            ' Duplicates are not checked, so a client that registers twice gets every tag twice.
            SyncLock mCallbackList
                mCallbackList.Add(callback)
            End SyncLock
        End If

    End Sub

    Public Function GetConfig() As ScanConfig Implements IAutoScanService.GetConfig
        If ScanMgr IsNot Nothing Then
            Return ScanMgr.Config
        End If
        ' With no manager, clients get Nothing instead of a config.
        Return Nothing
    End Function

    Public Sub SetConfig(Config As ScanConfig) Implements IAutoScanService.SetConfig
        If ScanMgr IsNot Nothing Then
            ScanMgr.Config = Config
        End If
    End Sub

    Private Sub ScanMgr_OnEventProcessed(SysMgr As AutoScanManager, CurState As AutoScanManager.SysState, Ev As AutoScanManager.SysEvent)

        ' relay sys events to services callback channels 
        Select Case Ev.EventCode
            Case AutoScanManager.SysEventCode.TagRead
                'A DLL (Event Promulgator) must have posted a data request ..

                'Try to cast EventContent specifically\precisely to 'List(Of RFIDTag)'
                Dim tagList = TryCast(Ev.Data, List(Of RFIDTag))
                ' Content of any other type is ignored and sends nothing.
                If tagList Is Nothing Then Exit Select 'exit Select if undefined (or not the expected type) here

                'Iterate over each tag within tagList; registration waits until delivery is done
                SyncLock mCallbackList
                    For Each tag As RFIDTag In tagList

                        'Iterate over each registered callback endpoint
                        For Each cb In mCallbackList

                            'Attempt to deliver each tag to each registered callback endpoint
                            Try

                                'Push tag %tag% to Callback endpoint %cb%
                                cb.TagRead(tag.GUID)

                            Catch ex As Exception When TypeOf ex Is CommunicationException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is TimeoutException
                                ' A failed or timed-out client is logged at Trace and marked for removal, and
                                ' delivery to the other clients goes on.
                                Common.Log(LogLevel.Trace, String.Format("ChannelException: {0}" + vbCrLf + "StackTrace: {1}", ex.Message, ex.StackTrace))

                                'Mark callback endpoint %cb% as invalid; it is removed once the iteration is done
                                mInvalidCallbacks.Add(cb)
                            End Try
                        Next   'For Each cb In mCallbackList

                        'Remove invalid callback endpoints from %mCallbackList%
                        If mInvalidCallbacks.Count > 0 Then
                            ' Removal waits until the callback loop ends, because changing a List
                            ' during For Each throws InvalidOperationException.
                            For Each invalidCb In mInvalidCallbacks
                                Try
                                    mCallbackList.Remove(invalidCb)
                                Catch ex As Exception
                                End Try
                            Next
                            ' Cleared so the next tag starts with no pending removals.
                            mInvalidCallbacks.Clear()
                        End If
                    Next   'send data
                End SyncLock
            Case Else
        End Select
    End Sub
End Class
