''' <summary>
''' Asks for the password that guards Set.
''' </summary>
Public Class frmEnterPassword

    ''' <summary>
    ''' The text typed.
    ''' </summary>
    Public ReadOnly Property Password As String
        Get
            Return Me.PasswordTextBox.Text
        End Get
    End Property

End Class
