Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

Namespace Converter_Parts

    ''' <summary>
    ''' True gives Visible; False gives Collapsed with parameter 1 (frees the space), Hidden otherwise.
    ''' </summary>
    Public Class ConvB_V
        Inherits MarkupExtension
        Implements IValueConverter

        ''' <summary>
        ''' Returning the instance itself lets XAML use the converter inline as a markup extension,
        ''' with no resource entry.
        ''' </summary>
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing counts as False; a string must read as a boolean or number ("True", "0"), or
            ' CBool throws.
            If CBool(value) Then
                Return Visibility.Visible
            End If
            ' The parameter is compared as text, so both the XAML string "1" and the integer 1
            ' collapse, while "01" gives Hidden.
            If parameter IsNot Nothing AndAlso parameter.ToString = "1" Then
                Return Visibility.Collapsed
            End If
            Return Visibility.Hidden
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' One-way only: UnsetValue leaves the bound source unchanged.
            Return DependencyProperty.UnsetValue
        End Function

    End Class

End Namespace
