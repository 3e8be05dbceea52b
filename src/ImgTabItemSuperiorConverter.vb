' Turns a tab name into a pack URI string for an icon image in the CP_Resources assembly, for use
' by a WPF binding. Converting back yields no value.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Class ImgTabITemSuperiorConverter
    Implements IValueConverter
    Friend Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim valueStr As String = value.ToString

        ' The match is exact and case-sensitive on the value's ToString. An unlisted name, such as
        ' "veicoli" in lower case, gets the same image as "Articoli".
        Select Case valueStr
            Case "Veicoli"
                Return "pack://application:,,,/CP_Resources;component/Immagini/veicoli.png"
            Case "Articoli"
                Return "pack://application:,,,/CP_Resources;component/Immagini/RicercaArticolo.png"
            Case "Tagliandi"
                Return "pack://application:,,,/CP_Resources;component/Immagini/tagliandi.png"
            Case "Tempari"
                Return "pack://application:,,,/CP_Resources;component/Immagini/tempari.png"
            Case "Richiami"
                Return "pack://application:,,,/CP_Resources;component/Immagini/stemma.png"
            Case Else
                Return "pack://application:,,,/CP_Resources;component/Immagini/RicercaArticolo.png"
        End Select
    End Function

    Friend Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' DependencyProperty.UnsetValue tells the binding engine that the converter produced no
        ' value for the source.
        Return DependencyProperty.UnsetValue
    End Function
End Class
