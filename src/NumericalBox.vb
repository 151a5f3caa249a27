Imports System.Globalization

''' <summary>
''' A TextBox for numbers. Typed input is refused where it would leave a text that is not a number,
''' a decimal separator while AllowedDecimal is False, or a value above maxValue. On leaving the
''' box a number below minValue is raised to minValue. Text set from code passes unchanged.
''' </summary>
Public Class NumericalBox
    Inherits TextBox

    Public Property AllowedDecimal As Boolean = True
    Public Property minValue As Double = Double.MinValue
    Public Property maxValue As Double = Double.MaxValue

    Private Sub NumericalBox_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Me.PreviewTextInput
        Dim newText As String = Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, e.Text)
        If Not IsNumeric(newText) OrElse (Not AllowedDecimal AndAlso newText.Contains(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)) OrElse CDbl(newText) > maxValue Then
            e.Handled = True
        End If
    End Sub

    Private Sub NumericalBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
        If IsNumeric(Text) AndAlso CDbl(Text) < minValue Then Text = minValue
    End Sub
End Class
