''' <summary>
''' Logs Message at Level as a format argument, so any braces in it stay literal.
''' </summary>
Public NotInheritable Class Common

    Public Shared Sub Log(Level As RenleTro.Logger.LogLevel, Message As String)
        RenleTro.Logger.Log(Level, "{0}", Message)
    End Sub

End Class
