' Stand-in for the maker's 96-bit AWC tag code, which cannot be had: here any 96-bit EPC is one.
Namespace CabineTRACK.AWC

    Public Class AWC96
        Private ReadOnly mCode As String

        Private Sub New(Code As String)
            mCode = Code
        End Sub

        ''' <summary>
        ''' Nothing unless Id is a 96-bit EPC: 24 hex digits.
        ''' </summary>
        Public Shared Function Parse(Id As String) As AWC96
            If Id Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(Id, "^[0-9A-Fa-f]{24}$") Then
                Return Nothing
            End If
            Return New AWC96(Id.ToUpperInvariant())
        End Function

        Public Overrides Function ToString() As String
            Return mCode
        End Function
    End Class

End Namespace
