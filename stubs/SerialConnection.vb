' Stand-in for the maker's RenleTro serial line class, which cannot be had. Mono's SerialPort cannot
' open a pseudo-terminal, so this writes to the port's device file through a FileStream; the line
' settings are not applied.
Namespace Communications

    Public Class SerialConnection
        Private mStream As FileStream
        Private mPortName As String

        Public Sub New()
        End Sub

        Public Sub New(PortName As String, BaudRate As Integer, Parity As Integer, DataBits As Integer, StopBits As Integer, FlowControl As Integer)
            mPortName = PortName
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return mStream IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Opens the port; throws when its device file does not exist.
        ''' </summary>
        Public Sub Start()
            mStream = New FileStream(mPortName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        End Sub

        Public Sub Start(PortName As String, BaudRate As Integer, Parity As Integer, DataBits As Integer, StopBits As Integer, FlowControl As Integer)
            mPortName = PortName
            Start()
        End Sub

        Public Sub [Stop]()
            If mStream IsNot Nothing Then
                mStream.Dispose()
                mStream = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Writes the text as it is given; the caller ends it with its line terminator.
        ''' </summary>
        Public Sub SendLine(Text As String)
            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Text)
            mStream.Write(bytes, 0, bytes.Length)
            mStream.Flush()
        End Sub
    End Class

End Namespace
