Imports System.Configuration

''' <summary>
''' The service's scan settings. They are user scoped, so Save keeps what SetConfig changes.
''' </summary>
Public NotInheritable Class Settings
    Inherits AutoScanLibrary.UserSettings

    ''' <summary>
    ''' A single synchronized instance that callers share, so the service's threads can read and set
    ''' values concurrently; the tests also set it directly.
    ''' </summary>
    Public Shared ReadOnly Property [Default] As Settings = CType(Synchronized(New Settings()), Settings)

    ''' <summary>
    ''' Power in dBm; the default 20 reaches the reader as 2000 cdBm, and 10 to 23 is the range
    ''' M5eControl.TxPowerIsValid accepts in the tests.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("20")>
    Public Property ReaderEquipmentCode As Double
        Get
            ' The key must match the property name, and CType unboxes the loaded object, which is
            ' parsed from the default string when nothing was saved.
            Return CType(Me("ReaderEquipmentCode"), Double)
        End Get
        Set(value As Double)
            Me("ReaderEquipmentCode") = value
        End Set
    End Property

    ''' <summary>
    ''' The test sets 5 here and expects a tag with RSSI 4 to be left out.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("0")>
    Public Property LowerThreshold As SByte
        Get
            Return CType(Me("LowerThreshold"), SByte)
        End Get
        Set(value As SByte)
            Me("LowerThreshold") = value
        End Set
    End Property

    ''' <summary>
    ''' The tests pair ScanCount 40000 with a tag timeout of 80000 ms, so the default 50 gives 100
    ''' ms.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("50")>
    Public Property ScanCount As Integer
        Get
            Return CType(Me("ScanCount"), Integer)
        End Get
        Set(value As Integer)
            Me("ScanCount") = value
        End Set
    End Property

    ''' <summary>
    ''' A device file path: the serial link opens it as a file for writing and throws when it does
    ''' not exist.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("/dev/ttyS9")>
    Public Property ComPort As String
        Get
            Return CType(Me("ComPort"), String)
        End Get
        Set(value As String)
            Me("ComPort") = value
        End Set
    End Property

    <UserScopedSetting(), DefaultSettingValue("9600")>
    Public Property BaudRate As Integer
        Get
            Return CType(Me("BaudRate"), Integer)
        End Get
        Set(value As Integer)
            Me("BaudRate") = value
        End Set
    End Property

    <UserScopedSetting(), DefaultSettingValue("8")>
    Public Property DataBits As Integer
        Get
            Return CType(Me("DataBits"), Integer)
        End Get
        Set(value As Integer)
            Me("DataBits") = value
        End Set
    End Property

    ''' <summary>
    ''' 0 is Parity.None.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("0")>
    Public Property Parity As Integer
        Get
            Return CType(Me("Parity"), Integer)
        End Get
        Set(value As Integer)
            Me("Parity") = value
        End Set
    End Property

    ''' <summary>
    ''' 1 is StopBits.One.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("1")>
    Public Property StopBits As Integer
        Get
            Return CType(Me("StopBits"), Integer)
        End Get
        Set(value As Integer)
            Me("StopBits") = value
        End Set
    End Property

    ''' <summary>
    ''' 0 is Handshake.None.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("0")>
    Public Property FlowControl As Integer
        Get
            Return CType(Me("FlowControl"), Integer)
        End Get
        Set(value As Integer)
            Me("FlowControl") = value
        End Set
    End Property

End Class
