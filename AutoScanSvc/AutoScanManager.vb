' Runs a worker thread that turns RFID tag reads into text lines sent out over a serial port,
' dropping weak reads and repeats. Reader callbacks and the Config setter never act directly: they
' push SysEvent objects onto a blocking queue that ThreadMain drains on the manager's own thread,
' so ProcessEvent, ApplyConfig and ProcessTags run there one event at a time. Configuration
' changes are compared with the saved application settings, written back, and then applied to the
' serial port, reader, RSSI threshold and tag timeout as each requires. InitializeSystem creates
' the queue, so nothing can be queued before the thread has started.
Imports System.ComponentModel
Imports System.Threading
Imports RenleTro.Threading

Imports RenleTro.Utility
Imports RenleTro.RFID.ThingMagic.C1G2

Imports AutoScanLibrary
Imports RenleTro.CabineTRACK.AWC

Public Class AutoScanManager
    Inherits ThreadManager

    Public Enum SysState As Integer
        Startup = 0
        Idle
        Running
        Fault
    End Enum

    ''' <summary>
    ''' Only ConfigChanged and TagRead have handling in ProcessEvent. The other codes pass through
    ''' it with no action but are still reported through EventProcessed.
    ''' </summary>
    Public Enum SysEventCode As Integer
        Initialize = 0
        ReInitialize
        ConfigChanged
        TagRead
        AntennaAlert
        StopProduction
        ReaderStatusChanged
        ResetFault
    End Enum

    Public Delegate Sub EventFailedDelegate(ByVal SysMgr As AutoScanManager, ByVal CurState As SysState, ByVal Ev As SysEvent, ByVal ErrMsg As String)
    Public Delegate Sub EventProcessedDelegate(ByVal SysMgr As AutoScanManager, ByVal CurState As SysState, ByVal Ev As SysEvent)
    Public Delegate Sub StateChangedDelegate(ByVal SysMgr As AutoScanManager, ByVal OldState As SysState, ByVal NewState As SysState)

    ''' <summary>
    ''' Unit of work carried through the queue. Data is untyped, so each handler casts it to the
    ''' type its event code implies, for example a List(Of RFIDTag) for TagRead or a Boolean for
    ''' ReaderStatusChanged.
    ''' </summary>
    Public Class SysEvent
        Dim mEventCode As SysEventCode
        Dim mData As Object

        Sub New(ByVal EventCode As SysEventCode, Optional ByVal Data As Object = Nothing)
            mEventCode = EventCode
            mData = Data
        End Sub

        Public ReadOnly Property EventCode As SysEventCode
            Get
                Return mEventCode
            End Get
        End Property

        Public ReadOnly Property Data As Object
            Get
                Return mData
            End Get
        End Property

        ''' <summary>
        ''' Used when an event is written to the log, so Data appears through its own ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            If mData Is Nothing Then
                Return String.Format("EvCode: {0}", mEventCode)
            Else
                Return String.Format("EvCode: {0}, Data: {1}", mEventCode, mData)
            End If
        End Function
    End Class

    ''' <summary>
    ''' A state requested while an event is handled; ProcessEvent applies it only after that event's
    ''' outcome has been raised.
    ''' </summary>
    Private NotInheritable Class PendingState
        Dim mNextState As SysState

        Sub New(ByVal NewState As SysState)
            mNextState = NewState
        End Sub

        Public ReadOnly Property NextState() As SysState
            Get
                Return mNextState
            End Get
        End Property


        Public Overrides Function ToString() As String
            Return mNextState.ToString
        End Function
    End Class

    Private NotInheritable Class FailureInfo
        Dim mErrMessage As String

        ''' <summary>
        ''' The message is formatted once, at construction, so later changes to the argument objects
        ''' do not alter the reported text.
        ''' </summary>
        Sub New(ByVal Format As String, ByVal ParamArray Args() As Object)

            mErrMessage = String.Format(Format, Args)

        End Sub

        Public ReadOnly Property ErrMessage() As String
            Get
                Return mErrMessage
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return mErrMessage
        End Function
    End Class

    ''' <summary>
    ''' Starts as a copy of the persisted settings and is replaced wholesale by ApplyConfig.
    ''' Settings.Default stays the reference that new configs are compared against.
    ''' </summary>
    Protected mScanConfig As New ScanConfig With {.ReaderEquipmentCode = Settings.Default.ReaderEquipmentCode,
                                                    .LowerThreshold = Settings.Default.LowerThreshold,
                                                    .ScanCount = Settings.Default.ScanCount,
                                                    .ComPort = Settings.Default.ComPort,
                                                    .BaudRate = Settings.Default.BaudRate,
                                                    .DataBits = Settings.Default.DataBits,
                                                    .Parity = Settings.Default.Parity,
                                                    .StopBits = Settings.Default.StopBits,
                                                    .FlowControl = Settings.Default.FlowControl}

    Protected mReaderCtrl As M5eControl
    Protected mSerialPort As RenleTro.Communications.SerialConnection
    Protected mTagMgr As RFIDTagManager

    Public Event StateChanged As StateChangedDelegate
    Public Event EventProcessed As EventProcessedDelegate
    Public Event EventFailed As EventFailedDelegate

    ''' <summary>
    ''' Upper bound in milliseconds on each wait in ThreadMain, so the loop wakes at least once a
    ''' second even with no signal.
    ''' </summary>
    Private Const WaitInterval As Integer = 1000


    Private mCurState As SysState = SysState.Startup
    Private mPrevState As SysState = SysState.Startup

    Private mPendingState As PendingState = Nothing
    Private mFailure As FailureInfo = Nothing

    ''' <summary>
    ''' Zero, the value of Nothing for SByte, turns RSSI filtering off in ProcessTags.
    ''' </summary>
    Private mLowerThreshold As SByte = Nothing
    Private mEventQueue As BlockingQueue(Of SysEvent)

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Auto Scan Manager"
        End Get
    End Property

    ''' <summary>
    ''' Setting is asynchronous. The getter keeps returning the previous object until the queued
    ''' ConfigChanged event has been processed by ApplyConfig.
    ''' </summary>
    Public Property Config As ScanConfig
        Get
            Return mScanConfig
        End Get
        Set(value As ScanConfig)
            QueueEvent(SysEventCode.ConfigChanged, value)
        End Set
    End Property

    ''' <summary>
    ''' The queue is drained fully before shutdown is checked, so events already queued are still
    ''' handled when shutdown is requested. WaitAny wakes on shutdown, on a new event or after
    ''' WaitInterval. An exception inside the loop is logged and the loop carries on rather than
    ''' ending the thread.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        InitializeSystem()

        Dim waitHandles As WaitHandle() = {Me.ShutDownEvent, mEventQueue.EventHandle}

        Dim stopping As Boolean = False
        Do
            Try
                While Not mEventQueue.Empty
                    ProcessEvent(mEventQueue.Pop)
                End While

                ' A zero timeout only polls the shutdown signal, which keeps the loop from
                ' blocking once stopping is decided.
                If Me.ShutDownEvent.WaitOne(0, False) Then
                    stopping = True
                Else
                    WaitHandle.WaitAny(waitHandles, WaitInterval, True)
                End If
            Catch ex As Exception
                Log.Error("Exception occurred in Main Settings Manager Thread: {0}", ex)
            End Try

        Loop Until stopping

        ShutdownSystem()
    End Sub

#Region "System Initialization Functions"
    Private Sub InitializeSystem()
        Log.Info("Initializing System Manager")

        ' The queue must exist before the reader handlers below are attached, because those
        ' callbacks push into it from the reader's side.
        mEventQueue = New BlockingQueue(Of SysEvent)
        ' The tag timeout is twice ScanCount, e.g. ScanCount 50 gives 100 ms.
        mTagMgr = New RFIDTagManager(Settings.Default.ScanCount * 2)
        mLowerThreshold = Settings.Default.LowerThreshold
        mReaderCtrl = New M5eControl
        ' Set from the ReaderEquipmentCode setting; UpdateReaderConfig repeats this same
        ' assignment when that setting changes.
        mReaderCtrl.TxPower = Settings.Default.ReaderEquipmentCode
        AddHandler mReaderCtrl.ConnectionStatusChanged, AddressOf OnCommsStatusChanged
        AddHandler mReaderCtrl.StatusChange, AddressOf OnReaderStateChanged
        AddHandler mReaderCtrl.RFIDTagsRead, AddressOf OnTagsRead
        mReaderCtrl.Start()

        ' A serial failure is logged but not fatal. mSerialPort may stay Nothing, or exist without
        ' being open, and ApplyConfig retries the port on the next config change.
        Try
            mSerialPort = New RenleTro.Communications.SerialConnection(Settings.Default.ComPort,
                                                                           Settings.Default.BaudRate,
                                                                           Settings.Default.Parity,
                                                                           Settings.Default.DataBits,
                                                                           Settings.Default.StopBits,
                                                                           Settings.Default.FlowControl)
            mSerialPort.Start()
        Catch ex As Exception
            Log.Error("Unable to start serial port {0}: {1}", Settings.Default.ComPort, Util.DisplayException(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Handlers are removed after the reader is shut down, so late reader callbacks no longer push
    ''' events into the queue.
    ''' </summary>
    Private Sub ShutdownSystem()
        Shutdown(True, mReaderCtrl)
        If mReaderCtrl IsNot Nothing Then
            RemoveHandler mReaderCtrl.ConnectionStatusChanged, AddressOf OnCommsStatusChanged
            RemoveHandler mReaderCtrl.StatusChange, AddressOf OnReaderStateChanged
            RemoveHandler mReaderCtrl.RFIDTagsRead, AddressOf OnTagsRead
        End If

        If mSerialPort IsNot Nothing Then
            mSerialPort.Stop()
        End If

        Log.Info("System Manager stopped")
    End Sub

    ''' <summary>
    ''' Dispatch runs under a per-instance lock. If Data is not of the expected type, TryCast yields
    ''' Nothing and the handler throws. That exception is caught at the bottom and logged, and
    ''' neither EventProcessed nor EventFailed is raised for that event.
    ''' </summary>
    Private Sub ProcessEvent(ByVal Ev As SysEvent)
        Static syncObj As Object = New Object

        Try
            If mPendingState Is Nothing Then
                ' Cleared before each dispatch so that a failure recorded by one event is not
                ' reported against the next.
                mFailure = Nothing

                SyncLock syncObj
                    Select Case Ev.EventCode
                        Case SysEventCode.ConfigChanged
                            ApplyConfig(TryCast(Ev.Data, ScanConfig))

                        Case SysEventCode.TagRead
                            ProcessTags(TryCast(Ev.Data, List(Of RFIDTag)))

                    End Select
                End SyncLock

                If mFailure Is Nothing Then
                    RaiseEvent EventProcessed(Me, mCurState, Ev)
                Else
                    RaiseEvent EventFailed(Me, mCurState, Ev, mFailure.ErrMessage)
                End If
            End If

            ' Any state set through SetPendingState during handling takes effect here, after
            ' subscribers have seen the event outcome in the old state.
            If Not mPendingState Is Nothing Then
                ChangeState(mPendingState.NextState)
                mPendingState = Nothing
            End If

        Catch ex As Exception
            Log.Error("Exception processing Event {0}: {1}", Ev, ex)
        End Try
    End Sub

#End Region

#Region "State Change Functions"
    Private Sub SetPendingState(ByVal NewState As SysState)
        mPendingState = New PendingState(NewState)
    End Sub

    Private Sub SetFailure(ByVal Format As String, ByVal ParamArray Args() As Object)
        mFailure = New FailureInfo(Format, Args)
    End Sub

    ''' <summary>
    ''' Order matters. The old state's exit actions run while mCurState still names it, the new
    ''' state's entry actions run after it is stored, and only then is StateChanged raised with both
    ''' values.
    ''' </summary>
    Private Sub ChangeState(ByVal NewState As SysState)
        Try
            ExitState()

            mPrevState = mCurState
            mCurState = NewState

            EnterState()

            RaiseEvent StateChanged(Me, mPrevState, mCurState)
        Catch ex As Exception
            Log.Error("Exception transitioning to state '{0}': {1}", NewState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every state currently has an empty branch, so entering a state has no side effect beyond the
    ''' StateChanged notification.
    ''' </summary>
    Private Sub EnterState()
        Try
            Select Case mCurState
                Case SysState.Startup

                Case SysState.Idle

                Case SysState.Running

                Case SysState.Fault

            End Select

        Catch ex As Exception
            Log.Error("Exception processing change to state '{0}': {1}", mCurState, ex)
        End Try
    End Sub
    Private Sub ExitState()
        Try

            Select Case mCurState
                Case SysState.Startup

                Case SysState.Idle

                Case SysState.Running

                Case SysState.Fault

            End Select

        Catch ex As Exception
            Log.Error("Exception processing change out of state '{0}': {1}", mCurState, ex)
        End Try
    End Sub


#End Region

    Private Sub QueueEvent(ByVal EventCode As SysEventCode, Optional ByVal Data As Object = Nothing)
        mEventQueue.Push(New SysEvent(EventCode, Data))
    End Sub

    Private Sub QueueEvent(ByVal Ev As SysEvent)
        mEventQueue.Push(Ev)
    End Sub

    Private Sub UnknownEvent(ByVal Ev As SysEvent)
        SetFailure("Unknown SysEvent {0}", Ev)
    End Sub

    ''' <summary>
    ''' Queued with the Boolean as Data. ProcessEvent has no branch for this code, so it only
    ''' produces an EventProcessed notification.
    ''' </summary>
    Private Sub OnCommsStatusChanged(ByVal Connected As Boolean)
        QueueEvent(SysEventCode.ReaderStatusChanged, Connected)
    End Sub

    Private Sub OnReaderStateChanged(ByVal Ctrl As M5eControl, ByVal State As M5eControl.CtrlState)

    End Sub

    Private Sub OnTagsRead(ByVal Ctrl As M5eControl, ByVal Tags As List(Of RFIDTag))

        QueueEvent(SysEventCode.TagRead, Tags)

    End Sub

    Private Sub UpdateReaderConfig()
        mReaderCtrl.TxPower = Settings.Default.ReaderEquipmentCode
    End Sub

    ''' <summary>
    ''' Reads the port parameters from Settings.Default, so ApplyConfig must store the new values
    ''' there before calling this. An existing port is stopped and restarted on the same object
    ''' rather than replaced. Open failures are logged and leave the port closed.
    ''' </summary>
    Private Sub RestartSerialPort()
        Try
            If mSerialPort Is Nothing Then
                mSerialPort = New RenleTro.Communications.SerialConnection

            Else
                mSerialPort.Stop()
            End If

            mSerialPort.Start(Settings.Default.ComPort,
                              Settings.Default.BaudRate,
                              Settings.Default.Parity,
                              Settings.Default.DataBits,
                              Settings.Default.StopBits,
                              Settings.Default.FlowControl)
        Catch ex As Exception
            Log.Error("Failed to open Serial Port: {0}", Util.DisplayException(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Each tag is filtered, then classified by mTagMgr. For example, with a threshold of -60 a
    ''' read at RSSI -70 is skipped before UpsertTag is called, so it does not count as a sighting.
    ''' A tag whose Id does not parse as AWC96 is still reported, as the literal "Non-AWC".
    ''' </summary>
    Private Sub ProcessTags(ByVal Tags As List(Of RFIDTag))
        For Each tag As RFIDTag In Tags
            If Not mLowerThreshold = Nothing Then
                If tag.RSSI < mLowerThreshold Then Continue For
            End If

            Dim awc As AWC96 = AWC96.Parse(tag.Id)

            ' Both NewTag and NewPalette produce output; OldTag, a repeat within the timeout that
            ' mTagMgr keeps, produces none.
            Select Case mTagMgr.UpsertTag(tag.Id)
                Case RFIDTagManager.TagType.NewTag, RFIDTagManager.TagType.NewPalette
                    If awc IsNot Nothing Then
                        SendTag(awc.ToString)
                    Else
                        SendTag("Non-AWC")
                    End If

                Case RFIDTagManager.TagType.OldTag
                    ' If we've already seen this tag then don't report it

            End Select


        Next
    End Sub

    ''' <summary>
    ''' When the port is missing or closed, the tag text is dropped without logging. When the port
    ''' is open, the line is the fixed prefix, the tag text and CRLF.
    ''' </summary>
    Private Sub SendTag(ByVal TagText As String)
        If Not mSerialPort Is Nothing Then
            If mSerialPort.IsOpen Then
                mSerialPort.SendLine("mo1un1=2MAThing=" & TagText & vbCrLf)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each group of fields is compared with its persisted value, written back to Settings.Default
    ''' and applied to the live component; Save runs only when at least one group differed. If
    ''' NewConfig is Nothing, the first comparison throws and nothing is applied.
    ''' </summary>
    Private Sub ApplyConfig(ByVal NewConfig As ScanConfig)
        Dim changed As Boolean = False
        mScanConfig = NewConfig

        If Settings.Default.ComPort <> mScanConfig.ComPort OrElse
            Settings.Default.BaudRate <> mScanConfig.BaudRate OrElse
            Settings.Default.DataBits <> mScanConfig.DataBits OrElse
            Settings.Default.Parity <> mScanConfig.Parity OrElse
            Settings.Default.StopBits <> mScanConfig.StopBits OrElse
            Settings.Default.FlowControl <> mScanConfig.FlowControl Then
            changed = True

            Settings.Default.ComPort = mScanConfig.ComPort
            Settings.Default.BaudRate = mScanConfig.BaudRate
            Settings.Default.DataBits = mScanConfig.DataBits
            Settings.Default.Parity = mScanConfig.Parity
            Settings.Default.StopBits = mScanConfig.StopBits
            Settings.Default.FlowControl = mScanConfig.FlowControl

            RestartSerialPort()
        End If

        ' Also retries a port that failed to open earlier, even when the serial parameters are
        ' unchanged. If the restart just above failed, the port is tried a second time here.
        If mSerialPort Is Nothing OrElse Not mSerialPort.IsOpen Then
            RestartSerialPort()
        End If

        If Settings.Default.ReaderEquipmentCode <> mScanConfig.ReaderEquipmentCode Then
            changed = True
            Settings.Default.ReaderEquipmentCode = mScanConfig.ReaderEquipmentCode

            UpdateReaderConfig()
        End If

        If Settings.Default.LowerThreshold <> mScanConfig.LowerThreshold Then
            changed = True

            Settings.Default.LowerThreshold = mScanConfig.LowerThreshold

            ' Only the ThingMagic path reads mLowerThreshold, so the new value applies from the
            ' next batch of tags. Setting it to 0 turns filtering off.
            mLowerThreshold = mScanConfig.LowerThreshold
        End If

        If Settings.Default.ScanCount <> mScanConfig.ScanCount Then
            changed = True
            Settings.Default.ScanCount = mScanConfig.ScanCount

            ' Kept at twice ScanCount, matching the timeout set in InitializeSystem.
            mTagMgr.TagTimeout_ms = Settings.Default.ScanCount * 2
        End If

        If changed = True Then
            Settings.Default.Save()
        End If
    End Sub

End Class
