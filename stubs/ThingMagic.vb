' Stand-in for the maker's M5e reader library: the reader is a device, so this is a plain stand-in,
' not its protocol. A reader is a file (see FTDI); each line is one tag in its field: EPC hex, a
' space, RSSI. The configuration calls answer success.
Namespace RFID.ThingMagic

    Public Enum Antennas
        Antenna1 = 1
    End Enum

    Public Enum RegionCodes
        NA = 1
    End Enum

    Public Enum ReaderConfigCode
        EnableHardwareModes
        EnableAutoStopOnTrigger
    End Enum

    Public Enum ProtocolValue
        Gen2 = 5
    End Enum

    Public Enum MetaDataFlags
        TagIDBuffer = 0
    End Enum

    Public Class ReaderInformation
        Public ReadOnly DevicePath As String

        Public Sub New(DevicePath As String)
            Me.DevicePath = DevicePath
        End Sub
    End Class

    Public Class MercuryComm
        ''' <summary>
        ''' The M5e's response code for 'no tags found'.
        ''' </summary>
        Private Const NoTagsFound As Integer = &H400
        Private Const DeviceGone As Integer = &HFFFF

        Private mDevicePath As String
        Private mTags As New List(Of C1G2.RFIDTag)

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return mDevicePath IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsInBootloader As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property LastResponseCode As Integer

        Public ReadOnly Property ReaderInfo As ReaderInformation
            Get
                Return New ReaderInformation(mDevicePath)
            End Get
        End Property

        ''' <summary>
        ''' Connects while the reader's file exists.
        ''' </summary>
        Public Sub Connect(DevicePath As String)
            mDevicePath = If(File.Exists(DevicePath), DevicePath, Nothing)
            LastResponseCode = If(IsConnected, 0, DeviceGone)
        End Sub

        Public Sub Connect(DevicePath As String, BaudRate As Integer)
            Connect(DevicePath)
        End Sub

        Public Sub Connect(Connection As FTDI.FTDIUSBConnection)
            Connect(Connection.DevicePath)
        End Sub

        Public Sub Disconnect()
            mDevicePath = Nothing
        End Sub

        Public Function BootFirmware() As Boolean
            Return True
        End Function

        Public Function SetCurrentProtocol(Protocol As ProtocolValue) As Boolean
            Return True
        End Function

        Public Function SetRegionCode(Region As RegionCodes) As Boolean
            Return True
        End Function

        Public Function SetConfiguration(Code As ReaderConfigCode, Value As Byte) As Boolean
            Return True
        End Function

        Public Function SetReadTxPower(Power_cdBm As UShort) As Boolean
            Logger.Log(Logger.LogLevel.Info, "Reader {0}: read TxPower {1} cdBm", mDevicePath, Power_cdBm)
            Return True
        End Function

        Public Function SetWriteTxPower(Power_cdBm As UShort) As Boolean
            Return True
        End Function

        Public Function SetAntennaPort(TxPort As Antennas, RxPort As Antennas) As Boolean
            Return True
        End Function

        Public Function SetProtocolParameter(Protocol As ProtocolValue, Parameter As Byte, ParameterOption As Byte?, Value As Byte?) As Boolean
            Return True
        End Function

        Public Function GETREADERINT() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Reads the tags in the reader's field from its file. No tags gives False with 'no tags
        ''' found'; a file gone gives False with another code.
        ''' </summary>
        Public Function Gen2Inventory(ByRef TagCount As Byte, Timeout_ms As UShort) As Boolean
            mTags.Clear()
            TagCount = 0
            If Not IsConnected OrElse Not File.Exists(mDevicePath) Then
                LastResponseCode = DeviceGone
                Return False
            End If
            For Each line As String In File.ReadAllLines(mDevicePath)
                Dim fields As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If fields.Length = 2 Then mTags.Add(New C1G2.RFIDTag(fields(0), CInt(fields(1))))
            Next
            TagCount = CByte(Math.Min(mTags.Count, Byte.MaxValue))
            LastResponseCode = If(mTags.Count = 0, NoTagsFound, 0)
            Return mTags.Count > 0
        End Function

        Public Function GETGEN2TAGLIST(Flags As MetaDataFlags, TagList As List(Of C1G2.RFIDTag)) As Boolean
            TagList.AddRange(mTags)
            Return True
        End Function
    End Class

End Namespace

Namespace RFID.ThingMagic.C1G2

    Public Enum Session
        S0
    End Enum

    Public Enum Target
        A
    End Enum

    Public Class RFIDTag
        Public ReadOnly Property Id As String
        Public ReadOnly Property RSSI As Integer

        Public Sub New(Id As String, RSSI As Integer)
            Me.Id = Id
            Me.RSSI = RSSI
        End Sub

        ''' <summary>
        ''' The tag's unique id: here its EPC.
        ''' </summary>
        Public ReadOnly Property GUID As String
            Get
                Return Id
            End Get
        End Property
    End Class

End Namespace
