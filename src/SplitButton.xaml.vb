Imports System.ComponentModel

''' <summary>
''' A ComboBox and a ToggleButton fill the whole width; the transparent arrow button over the right
''' 16 pixels opens the list.
''' </summary>
Public Class SplitButton

    Public Event Click As EventHandler

    Public Property IsChecked() As Boolean
        Get
            Return btnToggle.IsChecked
        End Get
        Set(value As Boolean)
            btnToggle.IsChecked = value
        End Set
    End Property

    Public Property ShowContent As String
        Get
            Return btnToggle.Content?.ToString
        End Get
        Set(value As String)
            btnToggle.Content = value
        End Set
    End Property

    Public Property ItemsSource As IEnumerable
        Get
            Return cbxItems.ItemsSource
        End Get
        Set(value As IEnumerable)
            ' Items can only be cleared while no source is bound; a bound list is replaced whole.
            If cbxItems.ItemsSource Is Nothing Then cbxItems.Items.Clear()
            cbxItems.ItemsSource = value
            ' Selecting the first item gives the toggle a caption; an empty source leaves both the
            ' selection and the caption empty.
            If cbxItems.Items.Count <> 0 Then cbxItems.SelectedIndex = 0
            btnToggle.Content = cbxItems.SelectedItem
            btnOpenDropDown.Visibility = Windows.Visibility.Visible
        End Set
    End Property

    Public ReadOnly Property Items As ItemCollection
        Get
            Return cbxItems.Items
        End Get
    End Property


    Private Sub btnOpenDropDown_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenDropDown.Click
        ' With one item or none there is nothing to choose, so the arrow only checks the toggle.
        If cbxItems.Items.Count > 1 Then
            cbxItems.IsDropDownOpen = True
        Else
            btnToggle.IsChecked = True
        End If
    End Sub

    Private Sub btnOpenDropDown_MouseEnter(sender As Object, e As MouseEventArgs) Handles btnOpenDropDown.MouseEnter
        If cbxItems.Items.Count > 1 Then
            btnOpenDropDown.Opacity = 1.0
        Else
            ' The arrow stays collapsed until ItemsSource is set again.
            btnOpenDropDown.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub btnOpenDropDown_MouseLeave(sender As Object, e As MouseEventArgs) Handles btnOpenDropDown.MouseLeave
        btnOpenDropDown.Opacity = 0.0
    End Sub

    Private Sub cbxItems_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxItems.SelectionChanged
        btnToggle.Content = cbxItems.SelectedItem
        ' Checking an unchecked toggle raises Click through Checked; a checked one raises it here.
        If btnToggle.IsChecked Then RaiseEvent Click(Me, e) Else btnToggle.IsChecked = True
    End Sub

    Private Sub btnToggle_Checked(sender As Object, e As RoutedEventArgs) Handles btnToggle.Checked
        RaiseEvent Click(Me, e)
    End Sub

    ''' <summary>
    ''' A click leaves the toggle checked. Click is raised once, by Checked: a click on an unchecked
    ''' toggle has checked it already, and one on a checked toggle has unchecked it, so it is checked
    ''' again here.
    ''' </summary>
    Private Sub btnToggle_Click(sender As Object, e As RoutedEventArgs) Handles btnToggle.Click
        btnToggle.IsChecked = True
    End Sub
End Class
