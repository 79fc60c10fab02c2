' Keeps one RFID reader connected and repeatedly polls it for Gen2 tags on a background thread,
' reporting results and status through events. ThreadMain wakes every 250 ms until the shutdown
' event is signalled. While the reader is disconnected it runs DoConnect: find the first FTDI
' device's serial number, then ConnectReader tries each baud rate, boots the firmware and sets
' protocol, region and configuration. Once connected, any pending settings are pushed by
' DoApplyConfiguration, and then DoGen2Inventory runs one inventory round. The public setters only
' record values and raise mConfigurationChanged, which the worker thread consumes on its next
' pass.
Imports System.Threading
Imports AutoScanLibrary
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Threading
Imports RenleTro.FTDI
Imports RenleTro.Logger
Imports Logger = RenleTro.Logger


Public Class M5eControl
  Inherits ThreadManager

  Public Enum CtrlEventId
    ReadTagStart
    ReadTagStop
    ReadTag
    TagRead
    WriteTagStart
    WriteTagStop
    ReWriteTagStart
    ReWriteTagStop
    RecodeTagStart
    RecodeTagStop
    FinishRecodeStart
    FinishRecodeStop
    KillTagStart
    KillTagStop
    TagWritten
    TagWriteFailed
    TagKilled
    TagKillFailed
    ProcessTimeout
    GetReaderStatus
  End Enum ' CtrlEventId

  Public Class CtrlEvent
    Public EventId As CtrlEventId
    Public Data As Object

    Public Sub New(EventId As CtrlEventId)
      Me.New(EventId, Nothing)
    End Sub ' New

    Public Sub New(EventId As CtrlEventId, Data As Object)
      MyBase.New()
      Me.EventId = EventId
      Me.Data = Data
    End Sub ' New

    ''' <summary>
    ''' Gives the event name, followed by ": " and the Data text only when Data is set.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim msg As String

      msg = EventId.ToString
      If Data IsNot Nothing
        msg &= ": " & Data.ToString
      End If
      Return msg
    End Function ' ToString

  End Class ' CtrlEvent

  ''' <summary>
  ''' SetState raises StatusChange only when the state actually changes; this file itself enters
  ''' only Initializing, Faulted and Stopped.
  ''' </summary>
  Public Enum CtrlState
    Idle
    Initializing
    ReadingTag
    WritingTag
    Gen2Inventory
    Gen2AutoInventory
    GetReaderStatus
    Gen2WriteEPC
    KillingTag
    Stopped
    Faulted
  End Enum ' CtrlState

  Public Delegate Sub ConnectionStatusChangedDelegate(IsConnected As Boolean)
  Public Delegate Sub RFIDTagReadDelegate(sender As M5eControl, AWCTag As RenleTro.CabineTRACK.AWC.AWC96)
  Public Delegate Sub RFIDTagsReadDelegate(sender As M5eControl, TagList As List(Of RenleTro.RFID.ThingMagic.C1G2.RFIDTag))
  Public Delegate Sub StatusChangeDelegate(sender As M5eControl, Status As CtrlState)
  Public Delegate Sub RFIDProcessTimeoutDelegate(sender As M5eControl)
  Public Delegate Sub ReaderInformationChangeDelegate(sender As M5eControl, ReaderInfo As ReaderInformation)

  Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
  Public Event RFIDTagRead As RFIDTagReadDelegate
  Public Event RFIDTagsRead As RFIDTagsReadDelegate
  Public Event StatusChange As StatusChangeDelegate
  Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate
  Public Event ReaderInformationChange As ReaderInformationChangeDelegate
  Protected mMercuryComm As New MercuryComm
  Protected mComPort As String = ""
  Protected mSerialNumber As String = ""
  Protected mAntenna As Antennas = Antennas.Antenna1
  Protected mConfigurationChanged As Boolean = True
  ''' <summary>
  ''' The starting value of 20 dBm lies inside the MinTxPower_dBm to MaxTxPower_dBm range that the
  ''' TxPower setter enforces.
  ''' </summary>
  Protected mTxPower_dBm As Double = 20
  Protected mGen2StartingQ As Byte = 4
  Protected mGen2Session As C1G2.Session = C1G2.Session.S0
  Protected mGen2Target As C1G2.Target = C1G2.Target.A
  Protected mCurrentState As CtrlState = CtrlState.Idle
  Protected Const ThreadSleep As Integer = 250
  Public Const MinTxPower_dBm As Double = 10
  Public Const MaxTxPower_dBm As Double = 23
  ''' <summary>
  ''' Baud rates are tried in this ascending order and the first that connects is kept, so a reader
  ''' at 115200 is reached only after four failed attempts.
  ''' </summary>
  Protected BaudRateList As New List(Of Integer)(New Integer() {9600, 19200, 38400, 57600, 115200, 230400, 460800})

  ''' <summary>
  ''' ComPort and SerialNumber exclude each other: setting one clears the other, and ConnectReader
  ''' tries the serial number first.
  ''' </summary>
  Public Property ComPort As String
    Get
      Return Me.mComPort
    End Get
    Set(value As String)
      Me.mComPort = value
      Me.mSerialNumber = Nothing
    End Set
  End Property ' ComPort

  Public Property SerialNumber As String
    Get
      Return Me.mSerialNumber
    End Get
    Set(value As String)
      Me.mSerialNumber = value
      Me.mComPort = Nothing
    End Set
  End Property

  Public ReadOnly Property IsConnected As Boolean
    Get
      Return Me.mMercuryComm IsNot Nothing AndAlso Me.mMercuryComm.IsConnected
    End Get
  End Property ' IsConnected

  ''' <summary>
  ''' Out-of-range values are clamped rather than rejected, so 25 is stored as 23 and 5 as 10;
  ''' either way the change is flagged for the worker thread.
  ''' </summary>
  Public Property TxPower As Double
    Get
      Return mTxPower_dBm
    End Get
    Set(value As Double)
      If value < MinTxPower_dBm Then
        value = MinTxPower_dBm
      ElseIf value > MaxTxPower_dBm Then
        value = MaxTxPower_dBm
      End If
      Me.mTxPower_dBm = value
      Me.mConfigurationChanged = True
    End Set
  End Property ' TxPower

  Public Property Antenna As Antennas
    Get
      Return Me.mAntenna
    End Get
    Set(value As Antennas)
      Me.mAntenna = value
      Me.mConfigurationChanged = True
    End Set
  End Property ' Antenna

  Public Property Gen2Session As C1G2.Session
    Get
      Return Me.mGen2Session
    End Get
    Set(value As C1G2.Session)
      Me.mGen2Session = value
      Me.mConfigurationChanged = True
    End Set
  End Property ' Gen2Session

  Public Property Gen2Target As C1G2.Target
    Get
      Return Me.mGen2Target
    End Get
    Set(value As C1G2.Target)
      Me.mGen2Target = value
      Me.mConfigurationChanged = True
    End Set
  End Property ' Gen2Target

  ''' <summary>
  ''' Values above 12 are silently ignored and leave the flag untouched, so an invalid Q never
  ''' reaches the reader.
  ''' </summary>
  Public Property Gen2StartingQ As Byte
    Get
      Return Me.mGen2StartingQ
    End Get
    Set(value As Byte)
      If value >= 0 AndAlso value <= 12 Then
        Me.mGen2StartingQ = value
        Me.mConfigurationChanged = True
      End If
    End Set
  End Property ' Gen2StartingQ

  Public Overrides ReadOnly Property Name As String
    Get
      Return "M5eControl"
    End Get
  End Property

  Protected Overrides Sub ThreadMain()
    Dim done As Boolean

    done = False
    Do
      Try
        ' A True result means shutdown was requested and ends the loop; otherwise the timeout
        ' alone paces each pass at 250 ms.
        If Me.ShutDownEvent.WaitOne(ThreadSleep, False) Then
          done = True
          Continue Do
        End If

        If Not Me.IsConnected Then
          DoConnect()
        Else
          If Me.mConfigurationChanged Then
            DoApplyConfiguration()
          End If
          DoGen2Inventory(500)
        End If
      Catch E As Exception
        Me.SetState(CtrlState.Faulted)
        Logger.Log(LogLevel.error, "Exception in M5eControl.ExecMain: {0}]", ExceptionDescription(E))
        If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
      End Try
    Loop Until done

    ' Runs once after shutdown, so the port is released and listeners see a disconnect before
    ' Stopped.
    DoDisconnect()
    Me.SetState(CtrlState.Stopped)
  End Sub ' ThreadMain

  Protected Sub SetState(NewState As CtrlState)
    If Me.mCurrentState <> NewState Then
      RaiseEvent StatusChange(Me, NewState)
    End If
    Me.mCurrentState = NewState
  End Sub ' SetState

  Private Sub DoConnect()
    Dim strErr As String = Nothing

    ' Set the state to the connecting state.
    Me.SetState(CtrlState.Initializing)

    ' This overwrites mSerialNumber with the first FTDI device's serial on every connection
    ' attempt; if no device is found, the extra one-second sleep slows the retry loop.
    If Not FindReaderSerialNumber(Me.mSerialNumber, strErr) Then
      Thread.Sleep(1000)
      Exit Sub
    End If

    ConnectReader()

  End Sub

  Private Sub ConnectReader()
    Dim BaudRate As Integer
    Dim strErr As String = Nothing
    Dim CfgSuccess As Boolean

    Me.SetState(CtrlState.Initializing)

    ' A serial number from DoConnect takes priority; ComPort is used only when that serial number
    ' is empty.
    If Not String.IsNullOrEmpty(mSerialNumber) Then
      strErr = ConnectBySerialNumber(mSerialNumber, BaudRate)
    ElseIf Not String.IsNullOrEmpty(mComPort) Then
      strErr = ConnectByComPort(mComPort, BaudRate)
    Else
      strErr = "ConnectReader: ComPort or SerialNumber missing."
    End If

    ' On failure the state is set to Faulted and the method pauses; IsConnected stays False, so
    ' the next ThreadMain pass calls DoConnect again.
    If Not String.IsNullOrEmpty(strErr) Then
      Me.SetState(CtrlState.Faulted)
      Thread.Sleep(1000)
      Exit Sub
    End If

    CfgSuccess = True

    If Me.mMercuryComm.IsConnected Then
      Dim InBootloader As Boolean = Me.mMercuryComm.IsInBootloader
      ' Each setup step runs only if every earlier step succeeded, so the first failure skips the
      ' rest and leads to the disconnect branch.
      CfgSuccess = Me.mMercuryComm.BootFirmware()

      If CfgSuccess Then
        CfgSuccess = Me.mMercuryComm.SetCurrentProtocol(ProtocolValue.Gen2)
      End If

      If CfgSuccess Then
        CfgSuccess = Me.mMercuryComm.SetRegionCode(RegionCodes.NA)
      End If

      If CfgSuccess Then
        CfgSuccess = Me.mMercuryComm.SetConfiguration(ReaderConfigCode.EnableHardwareModes, 0)
      End If

      If CfgSuccess Then
        CfgSuccess = Me.mMercuryComm.SetConfiguration(ReaderConfigCode.EnableAutoStopOnTrigger, 0)
      End If

      If CfgSuccess Then
        ' Forces the next pass to send power, antenna and Gen2 settings to the freshly booted
        ' reader, even if they were sent before.
        Me.mConfigurationChanged = True
        RaiseEvent ConnectionStatusChanged(True)
        RaiseEvent ReaderInformationChange(Me, Me.mMercuryComm.ReaderInfo)
      Else
        ' Dropping a half-configured link makes IsConnected False, so the loop starts the whole
        ' connection sequence again.
        If Me.mMercuryComm.IsConnected Then
          Me.mMercuryComm.Disconnect()
        End If
        RaiseEvent ConnectionStatusChanged(False)
        Me.SetState(CtrlState.Faulted)
      End If
    End If

  End Sub ' ConnectReader

  ''' <summary>
  ''' Any existing link is closed first. Returns Nothing on success or error text on failure;
  ''' BaudRate is assigned only when some rate connects.
  ''' </summary>
  Private Function ConnectByComPort(ComPort As String, ByRef BaudRate As Integer) As String

    If Me.mMercuryComm Is Nothing Then
      Me.mMercuryComm = New MercuryComm
    Else
      Me.mMercuryComm.Disconnect()
    End If

    If Not String.IsNullOrEmpty(ComPort) Then
      For Each rate As Integer In BaudRateList
        Me.mMercuryComm.Connect(ComPort, rate)
        If Me.mMercuryComm.IsConnected Then
          BaudRate = rate
          Exit For
        End If
      Next
    End If

    ' Raised whatever the outcome, so a successful connect through ConnectReader reports True here
    ' and again after setup.
    RaiseEvent ConnectionStatusChanged(Me.mMercuryComm.IsConnected)

    If Not Me.mMercuryComm.IsConnected Then
      Return "Can Not Connect To M5e Reader."
    End If
    Return Nothing

  End Function

  Private Function ConnectBySerialNumber(SerialNumber As String, ByRef BaudRate As Integer) As String
    If Me.mMercuryComm Is Nothing Then
      Me.mMercuryComm = New MercuryComm
    Else
      Me.mMercuryComm.Disconnect()
    End If

    If Not String.IsNullOrEmpty(SerialNumber) Then
      For Each BrRate As Integer In BaudRateList
        ' A new 8N1 FTDI connection object is built for each baud rate tried.
        Dim Connection = New FTDIUSBConnection(SerialNumber, CUInt(BrRate), FTDI.Data_Bits.EIGHT, FTDI.Parity.NONE, FTDI.Stop_Bits.ONE)
        Me.mMercuryComm.Connect(Connection)
        If Me.mMercuryComm.IsConnected = True Then
          BaudRate = BrRate
          Exit For
        End If
      Next
    End If

    RaiseEvent ConnectionStatusChanged(Me.mMercuryComm.IsConnected)

    If Me.mMercuryComm.IsConnected = False Then
      Return "Can Not Connect To M5e Reader."
    Else
     Return Nothing
    End If
  End Function


  ''' <summary>
  ''' The returned CtrlState.Idle value is not used by ThreadMain.
  ''' </summary>
  Private Function DoDisconnect() As Integer
    If Me.mMercuryComm IsNot Nothing Then
      If Me.mMercuryComm.IsConnected Then
        Me.mMercuryComm.Disconnect()
      End If
    End If

    RaiseEvent ConnectionStatusChanged(False)

    Return CtrlState.Idle
  End Function ' DoDisconnect

  Private Sub DoApplyConfiguration()
    ' Power is sent in hundredths of a dBm, so 20 dBm becomes 2000 and 17.25 dBm becomes 1725;
    ' read and write power are always set to the same value.
    Dim TxReadSuccess As Boolean = Me.mMercuryComm.SetReadTxPower(CUShort(Me.mTxPower_dBm * 100.0))
    Dim TxWriteSuccess As Boolean = Me.mMercuryComm.SetWriteTxPower(CUShort(Me.mTxPower_dBm * 100.0))
    ' The single configured antenna is passed for both antenna arguments.
    Dim AntennaSuccess As Boolean = Me.mMercuryComm.SetAntennaPort(Me.mAntenna, Me.mAntenna)
    ' NoOption stays Nothing and fills each optional byte argument that has no value to send.
    Dim NoOption As Byte?
    Dim SessionSuccess As Boolean = Me.mMercuryComm.SetProtocolParameter(ProtocolValue.Gen2, &H0, NoOption, CByte(Me.mGen2Session))
    Me.mMercuryComm.SetProtocolParameter(ProtocolValue.Gen2, &H2, CByte(1), NoOption)
    Dim TargetSuccess As Boolean = Me.mMercuryComm.SetProtocolParameter(ProtocolValue.Gen2, &H1, CByte(1), CByte(Me.mGen2Target))
    Me.mMercuryComm.SetProtocolParameter(ProtocolValue.Gen2, &H12, NoOption, Me.mGen2StartingQ)
    ' Cleared whatever the Set calls returned. A new setting or a new connection sets the flag again.
    Me.mConfigurationChanged = False
  End Sub ' DoApplyConfiguration

  ''' <summary>
  ''' Only device index 0 is examined. If GetDeviceInfo fails, the function returns False and leaves
  ''' both ByRef arguments unchanged.
  ''' </summary>
  Private Function FindReaderSerialNumber(ByRef SerialNumber As String, ByRef strErr As String) As Boolean
    Dim DeviceCount As UInteger
    Dim Status As FTDI.StatusCode
    Dim Found As Boolean = False

    Status = FTDI.StatusCode.FT_OK
    DeviceCount = 0
    If FTDI.GetNumberOfDevices(DeviceCount, Status) Then
      Debug.WriteLine("Number of FTDI devices: " & DeviceCount.ToString)
      If DeviceCount = 0 Then
        strErr = "No FTDI device found."
        Debug.WriteLine(strErr)
        Found = False
      Else
        Dim Info As FTDI.DeviceInfo = Nothing
        If FTDI.GetDeviceInfo(0, Info) Then
          Found = True
          SerialNumber = Info.SerialNumber
          Debug.WriteLine("  Flags: " & String.Format("{0:X}", Info.Flags))
          Debug.WriteLine("  Type: " & Info.Type.ToString)
          Debug.WriteLine("  ID: " & String.Format("{0:X}", Info.ID))
          Debug.WriteLine("  LocId: " & String.Format("{0:X}", Info.LocId))
          Debug.WriteLine("  Serial Number: " & Info.SerialNumber)
          Debug.WriteLine("  Description: " & Info.Description)
          Debug.WriteLine("")
        End If
      End If
    Else
      strErr = String.Format("Failed to get number of FTDI devices: {0}", Status.ToString)
      Debug.WriteLine(strErr)
      Found = False
    End If

    Return Found
  End Function ' FindReaderSerialNumber

  ''' <summary>
  ''' ThreadMain passes 500 for the timeout, which is handed straight to Gen2Inventory.
  ''' </summary>
  Private Sub DoGen2Inventory(Optional timeout As UShort = 500)
    Dim TagCount As Byte
    Dim TagList = New List(Of C1G2.RFIDTag)
    Dim Success As Boolean = False

    Try
      Success = Me.mMercuryComm.GETREADERINT
      Success = Me.mMercuryComm.Gen2Inventory(TagCount, timeout)
      If Success Then
        ' The tag list is fetched only when the inventory round reports at least one tag.
        If TagCount > 0 Then
          Success = Me.mMercuryComm.GETGEN2TAGLIST(MetaDataFlags.TagIDBuffer, TagList)
        End If
      End If
      ' Failures with response code &H400 or &H105 leave the link up; any other code disconnects,
      ' so the next pass reconnects.
      If Not Success Then
        If Me.mMercuryComm.LastResponseCode <> &H400 _
            AndAlso Me.mMercuryComm.LastResponseCode <> &H105 Then
          Me.mMercuryComm.Disconnect()
          Me.SetState(CtrlState.Faulted)
        End If
      End If
    Catch E As Exception
      Logger.Log(LogLevel.error, "Exception in DoGen2Inventory: {0}]", ExceptionDescription(E))
      Me.SetState(CtrlState.Faulted)
      If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
    End Try

    ' Raised after every round, including failed ones and rounds with no tags, in which case
    ' subscribers get an empty list.
    RaiseEvent RFIDTagsRead(Me, TagList)

  End Sub ' DoGen2Inventory

  ''' <summary>
  ''' Probes a port with a separate MercuryComm that is independent of the worker thread's
  ''' connection; any exception makes the result False.
  ''' </summary>
  Public Shared Function DetectReader(ComPort As String) As Boolean
    Dim Reader As MercuryComm
    Dim success As Boolean = False

    Reader = New MercuryComm
    Try
      Reader.Connect(ComPort)
      success = Reader.IsConnected()
      Reader.Disconnect()
      Reader = Nothing
    Catch E As Exception
      success = False
      If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
    End Try

    Return success

  End Function ' DetectReader

  ''' <summary>
  ''' Both bounds are inclusive, so 23 is valid and 23.1 is not; unlike the TxPower setter, this
  ''' only checks and does not clamp.
  ''' </summary>
  Public Shared Function TxPowerIsValid(ByVal TxPower As Double) As Boolean
    Return MinTxPower_dBm <= TxPower And TxPower <= MaxTxPower_dBm
  End Function ' TxPowerIsValid

End Class ' M5eControl
