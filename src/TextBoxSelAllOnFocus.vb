' Defines an attached Boolean property that, when set on a TextBox, selects all of its text each
' time it gets focus. Changing the property subscribes or unsubscribes one shared GotFocus
' handler.
Imports System.Windows
Imports System.Windows.Controls

Public Class TextBoxSelAllOnFocus

#Region "selectAll on focus"

    ' Using a DependencyProperty as the backing store for SellAllOnFocus.  This enables animation, styling, binding, etc...
    Public Shared ReadOnly SelAllOnFocusProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
            "SelAllOnFocus",
            GetType(Boolean),
            GetType(TextBoxSelAllOnFocus),
            New UIPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnSelAllOnFocusChanged)))

    Public Shared Function GetSelAllOnFocus(_textBox As TextBox) As Boolean
        Return System.Convert.ToBoolean(_textBox.GetValue(SelAllOnFocusProperty))
    End Function

    Public Shared Sub SetSelAllOnFocus(_textBox As TextBox, value As Boolean)
        _textBox.SetValue(SelAllOnFocusProperty, value)
    End Sub

    ''' <summary>
    ''' WPF calls this only when the value actually changes, so setting True twice does not attach
    ''' the handler twice, and False removes the single subscription.
    ''' </summary>
    Private Shared Sub OnSelAllOnFocusChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim _senderTextBox As System.Windows.Controls.TextBox = DirectCast(sender, System.Windows.Controls.TextBox)

        If _senderTextBox IsNot Nothing Then
            Dim newValue As Boolean = System.Convert.ToBoolean(e.NewValue)
            If newValue Then
                AddHandler _senderTextBox.GotFocus, AddressOf HandleGotFocus
            Else
                RemoveHandler _senderTextBox.GotFocus, AddressOf HandleGotFocus
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marking GotFocus handled keeps ancestor handlers registered without handledEventsToo from
    ''' running for this focus change.
    ''' </summary>
    Private Shared Sub HandleGotFocus(sender As Object, e As RoutedEventArgs)
        Dim _tb As System.Windows.Controls.TextBox = DirectCast(sender, System.Windows.Controls.TextBox)
        _tb.SelectAll()
        e.Handled = True
    End Sub
#End Region

End Class
