Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' A price, a Double or its text in the current culture, as "€ 1.234,50": two decimals, and zero
''' shown as "€ 0,00" rather than left empty. Text that is not a number counts as zero.
''' </summary>
Public Class PriceFromDoubleWithZeroConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim d As Double = 0
        Double.TryParse(CStr(value), d)
        Return String.Format("€ {0:N2}", d)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return System.Windows.DependencyProperty.UnsetValue
    End Function

End Class
