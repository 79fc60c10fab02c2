Imports System.Threading

''' <summary>
''' The utility's client of the scanning service, on the endpoint "AutoScanService" of the
''' configuration. It registers for tags as it connects and raises TagScanned on the thread that
''' created it.
''' </summary>
<CallbackBehavior(UseSynchronizationContext:=False)>
Public Class AutoScanClient
    Implements IAutoScanServiceCallback

    Private Shared mInstance As AutoScanClient

    Private ReadOnly mContext As SynchronizationContext = SynchronizationContext.Current
    Private mChannel As IAutoScanService

    Public Event TagScanned(ByVal Tag As String)
    Public Event StatusUpdate(ByVal message As String)

    ''' <summary>
    ''' The client, or a new one when the last one's channel has failed or closed.
    ''' </summary>
    Public Shared ReadOnly Property instance As AutoScanClient
        Get
            If mInstance Is Nothing OrElse Not mInstance.IsAlive() Then
                mInstance = New AutoScanClient()
            End If
            Return mInstance
        End Get
    End Property

    Private Sub New()
        Dim factory As New DuplexChannelFactory(Of IAutoScanService)(New InstanceContext(Me), "AutoScanService")
        Try
            mChannel = factory.CreateChannel()
            mChannel.RegisterForTagRead()
        Catch ex As Exception
            Failed(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Under Mono a channel does not notice that the service has gone, and its next call waits out
    ''' the whole timeout: a short call tells.
    ''' </summary>
    Private Function IsAlive() As Boolean
        Dim channel As IContextChannel = TryCast(mChannel, IContextChannel)
        If channel Is Nothing OrElse channel.State <> CommunicationState.Opened Then Return False
        Dim timeout As TimeSpan = channel.OperationTimeout
        channel.OperationTimeout = TimeSpan.FromSeconds(2)
        Try
            mChannel.GetVersion()
            Return True
        Catch ex As Exception
            channel.Abort()
            Return False
        Finally
            channel.OperationTimeout = timeout
        End Try
    End Function

    ''' <summary>
    ''' The channel, where there is one, is dropped, so that instance makes a new client.
    ''' </summary>
    Private Sub Failed(ByVal ex As Exception)
        If mChannel IsNot Nothing Then CType(mChannel, ICommunicationObject).Abort()
        RenleTro.Logger.Log(RenleTro.Logger.LogLevel.Error, "AutoScan service: {0}", RenleTro.Logger.ExceptionDescription(ex))
        RaiseEvent StatusUpdate(ex.Message)
    End Sub

    ''' <summary>
    ''' Nothing when the service cannot be reached.
    ''' </summary>
    Public Function GetScanConfig() As ScanConfig
        Try
            Return mChannel.GetConfig()
        Catch ex As Exception
            Failed(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' False when the service cannot be reached.
    ''' </summary>
    Public Function SendScanConfig(ByVal config As ScanConfig) As Boolean
        Try
            mChannel.SetConfig(config)
            Return True
        Catch ex As Exception
            Failed(ex)
            Return False
        End Try
    End Function

    Private Sub TagRead(ByVal GUID As String) Implements IAutoScanServiceCallback.TagRead
        If mContext Is Nothing Then
            RaiseEvent TagScanned(GUID)
        Else
            mContext.Post(Sub(state) RaiseEvent TagScanned(GUID), Nothing)
        End If
    End Sub

End Class
