' Stand-in for the maker's RenleTro utility classes, which cannot be had.
Namespace Utility

    Public NotInheritable Class Util
        Public Shared Function DisplayException(Ex As Exception) As String
            Return Logger.ExceptionDescription(Ex)
        End Function
    End Class

    ''' <summary>
    ''' Writes through the Logger module.
    ''' </summary>
    Public NotInheritable Class Log
        Public Shared Sub Info(Format As String, ParamArray Args() As Object)
            Logger.Log(Logger.LogLevel.Info, Format, Args)
        End Sub

        Public Shared Sub [Error](Format As String, ParamArray Args() As Object)
            Logger.Log(Logger.LogLevel.Error, Format, Args)
        End Sub
    End Class

End Namespace
