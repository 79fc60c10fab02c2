' Stand-in for the maker's RenleTro logging module, which cannot be had: each message whose level is
' in the mask goes to the console's error stream as one line (time, level, text).
Public Module Logger

    Public Enum LogLevel
        Trace = 1
        Debug = 2
        Info = 4
        [Error] = 8
    End Enum

    Private mLevelMask As Integer = ToLevelMask(LogLevel.Info)

    Public Sub Init()
        mLevelMask = ToLevelMask(LogLevel.Info)
    End Sub

    Public Sub SetLevel(LevelMask As Integer)
        mLevelMask = LevelMask
    End Sub

    ''' <summary>
    ''' The mask of this level and every level above it.
    ''' </summary>
    Public Function ToLevelMask(Level As LogLevel) As Integer
        Return Not (Level - 1)
    End Function

    Public Sub Log(Level As LogLevel, Format As String, ParamArray Args() As Object)
        If (mLevelMask And Level) <> 0 Then
            Console.Error.WriteLine("{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2}", DateTime.Now, Level,
                                    If(Args.Length = 0, Format, String.Format(Format, Args)))
        End If
    End Sub

    Public Function ExceptionDescription(Ex As Exception) As String
        Return String.Format("{0}: {1}", Ex.GetType().FullName, Ex.Message)
    End Function

End Module
