''' <summary>
''' The service's scan settings. ReaderEquipmentCode is the reader's RF power in dBm; Parity,
''' StopBits and FlowControl hold System.IO.Ports' Parity, StopBits and Handshake values.
''' </summary>
<DataContract()>
Public Class ScanConfig

    <DataMember()>
    Public Property ReaderEquipmentCode As Double

    <DataMember()>
    Public Property LowerThreshold As SByte

    <DataMember()>
    Public Property ScanCount As Integer

    <DataMember()>
    Public Property ComPort As String

    <DataMember()>
    Public Property BaudRate As Integer

    <DataMember()>
    Public Property DataBits As Integer

    <DataMember()>
    Public Property Parity As Integer

    <DataMember()>
    Public Property StopBits As Integer

    <DataMember()>
    Public Property FlowControl As Integer

End Class
