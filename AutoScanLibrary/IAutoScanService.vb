''' <summary>
''' The scanning service's contract. Clients that call RegisterForTagRead get every tag read through
''' IAutoScanServiceCallback.
''' </summary>
<ServiceContract(CallbackContract:=GetType(IAutoScanServiceCallback))>
Public Interface IAutoScanService

    <OperationContract()>
    Function GetVersion() As String

    <OperationContract()>
    Sub RegisterForTagRead()

    <OperationContract()>
    Function GetConfig() As ScanConfig

    <OperationContract()>
    Sub SetConfig(Config As ScanConfig)

End Interface

''' <summary>
''' One-way, so the service does not wait for a client to handle a tag.
''' </summary>
Public Interface IAutoScanServiceCallback

    <OperationContract(IsOneWay:=True)>
    Sub TagRead(GUID As String)

End Interface
