Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

Namespace Converter_Parts

    ''' <summary>
    ''' Image of a maintenance tree node: the parameter names the image (shopping, GrigioArrow; none
    ''' gives info) in CP_Resources Immagini/; it is shown only when the value is set (not Nothing,
    ''' not empty, not False).
    ''' </summary>
    Public Class ConvS_I
        Inherits MarkupExtension
        Implements IValueConverter

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing OrElse value.ToString = "" OrElse value.ToString = Boolean.FalseString Then
                Return Nothing
            End If
            Dim sNome As String = If(parameter Is Nothing, "info", parameter.ToString)
            Return New BitmapImage(New Uri(CP_Const.sPathImages & "Immagini/" & sNome & ".png", UriKind.Absolute))
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return DependencyProperty.UnsetValue
        End Function

    End Class

End Namespace
