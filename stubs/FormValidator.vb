' Stand-in for the maker's form validation helper, which cannot be had: a control is valid when its
' text parses as a number inside the range registered for it.
Imports System.Windows.Forms

Namespace Windows.Forms

    Public Class FormValidator
        Private ReadOnly mRanges As New Dictionary(Of Control, Tuple(Of Double, Double))

        Public Shared Function Create() As FormValidator
            Return New FormValidator()
        End Function

        Public Sub AddRangeValidatedControl(Control As Control, Minimum As Double, Maximum As Double, Increment As Double, DecimalPlaces As Integer, Required As Boolean, ShowTip As Boolean)
            mRanges(Control) = Tuple.Create(Minimum, Maximum)
        End Sub

        Public Sub AddRangeValidatedControl(Control As Control, Minimum As Integer, Maximum As Integer, MaxDigits As Integer, Required As Boolean, ShowTip As Boolean)
            mRanges(Control) = Tuple.Create(CDbl(Minimum), CDbl(Maximum))
        End Sub

        Public Function IsValid(Control As Control) As Boolean
            Dim value As Double
            Dim range As Tuple(Of Double, Double) = Nothing
            Return mRanges.TryGetValue(Control, range) AndAlso Double.TryParse(Control.Text, value) AndAlso
                range.Item1 <= value AndAlso value <= range.Item2
        End Function
    End Class

End Namespace
