Public Module Functions

    ''' <summary>
    ''' The SHA-512 of the UTF-8 text as lower-case hex, as `printf %s TEXT | sha512sum` prints it.
    ''' </summary>
    Public Function Hash512(ByVal text As String) As String
        Using sha As New System.Security.Cryptography.SHA512Managed()
            Dim hash As Byte() = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))
            Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
        End Using
    End Function

End Module
