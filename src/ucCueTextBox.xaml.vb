''' <summary>
''' Wraps an inner text box with a placeholder text shown over it while the input is empty, and
''' re-raises the inner box's TextChanged with this control as sender. Focusing the placeholder
''' collapses it and moves focus to the input, and leaving the input with empty text shows it again.
''' Setting Text shows or hides the placeholder by whether the value is empty. Any key press hides
''' it, except Backspace while the text is still empty before the key takes effect, which shows it.
''' AllowedDecimal, minValue and maxValue only hand their values to the inner box, whose own type
''' decides their effect.
''' </summary>
Public Class ucCueTextBox
    Public Event TextChanged As EventHandler(Of TextChangedEventArgs)


    Private Sub txtplaceholder_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtplaceholder.GotFocus
        txtplaceholder.Visibility = Windows.Visibility.Collapsed
        txtText.Focus()
    End Sub

    Private Sub txtText_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtText.LostFocus
        If txtText.Text = "" Then
            txtplaceholder.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Property PlaceholderText As String
        Get
            Return txtplaceholder.Text
        End Get
        Set(value As String)
            txtplaceholder.Text = value
        End Set
    End Property

    Property Text As String
        Get
            Return txtText.Text
        End Get
        Set(value As String)
            txtText.Text = value
            If value = "" Then
                txtplaceholder.Visibility = Windows.Visibility.Visible
            Else
                txtplaceholder.Visibility = Windows.Visibility.Hidden
            End If
        End Set
    End Property

    WriteOnly Property AllowedDecimal As Boolean
        Set(value As Boolean)
            txtText.AllowedDecimal = value
        End Set
    End Property

    Private Sub txtText_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtText.PreviewKeyDown
        If (e.Key = Input.Key.Back) And txtText.Text = "" Then
            txtplaceholder.Visibility = Windows.Visibility.Visible
        Else
            txtplaceholder.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub txtText_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtText.TextChanged
        RaiseEvent TextChanged(Me, e)
    End Sub


    WriteOnly Property minValue As Double
        Set(value As Double)
            txtText.minValue = value

        End Set
    End Property

    WriteOnly Property maxValue As Double
        Set(value As Double)
            txtText.maxValue = value
        End Set
    End Property
End Class
