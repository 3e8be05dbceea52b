Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Converters

    ''' <summary>
    ''' Container style of the groups of the trims grid (dg2): the group name in bold above its rows.
    ''' </summary>
    Public Class AllestimentoGroupStyleSelector
        Inherits StyleSelector

        ''' <summary>
        ''' Built once, on the first call, and then shared by every instance and every grid that
        ''' uses this selector; the style does not depend on the item or the container, so all
        ''' groups get the same one.
        ''' </summary>
        Private Shared _styleGruppo As Style

        Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
            If _styleGruppo Is Nothing Then
                ' The group's template is a StackPanel that stacks a bold TextBlock bound to the
                ' group's Name above the ItemsPresenter that shows the group's own rows.
                Dim pannello As New FrameworkElementFactory(GetType(StackPanel))
                Dim nome As New FrameworkElementFactory(GetType(TextBlock))
                nome.SetBinding(TextBlock.TextProperty, New Binding("Name"))
                nome.SetValue(TextBlock.FontWeightProperty, FontWeights.Bold)
                pannello.AppendChild(nome)
                pannello.AppendChild(New FrameworkElementFactory(GetType(ItemsPresenter)))

                Dim template As New ControlTemplate(GetType(GroupItem))
                template.VisualTree = pannello

                _styleGruppo = New Style(GetType(GroupItem))
                _styleGruppo.Setters.Add(New Setter(Control.TemplateProperty, template))
            End If
            Return _styleGruppo
        End Function

    End Class

End Namespace
