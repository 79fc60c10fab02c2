Public Module Constants

    ''' <summary>
    ''' The name the service is installed and run under.
    ''' </summary>
    Public Const SERVICE_NAME As String = "AutoScanSvc"

End Module
