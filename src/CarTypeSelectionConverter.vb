' Maps a string code to a selection index for a WPF binding and back. Code "1" pairs with index 0
' and code "2" with index 1.
Imports System.Globalization
Imports System.Windows.Data
Class CarTypeSelectionConverter
    Implements IValueConverter
    Friend Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim valueStr As String = value.ToString

        ' Any value other than "1", such as "2" or "", gives index 1.
        Select Case valueStr
            Case "1"
                Return 0
            Case Else
                Return 1
        End Select
    End Function

    Friend Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim valueStr As String = value.ToString

        ' The integer index arrives as an Object, so ToString gives "0" or "1". A round trip of
        ' "2" goes to 1 and back to "2". Any other index falls back to "1".
        Select Case valueStr
            Case "0"
                Return "1"
            Case "1"
                Return "2"
            Case Else
                Return "1"
        End Select
    End Function
End Class
