Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Controls

    ''' <summary>
    ''' Titled panel that opens and closes its content; ContentVis is True while it is open.
    ''' Written without XAML so that the content given to it in a window can hold named elements.
    ''' </summary>
    Public Class UCexpandPanelCMD
        Inherits UserControl

        Public Shared ReadOnly TitleProperty As DependencyProperty =
            DependencyProperty.Register("Title", GetType(String), GetType(UCexpandPanelCMD), New PropertyMetadata(""))

        Public Shared ReadOnly ContentVisProperty As DependencyProperty =
            DependencyProperty.Register("ContentVis", GetType(Boolean), GetType(UCexpandPanelCMD), New PropertyMetadata(True))

        Public Property Title As String
            Get
                Return GetValue(TitleProperty)
            End Get
            Set(value As String)
                SetValue(TitleProperty, value)
            End Set
        End Property

        Public Property ContentVis As Boolean
            Get
                Return GetValue(ContentVisProperty)
            End Get
            Set(value As Boolean)
                SetValue(ContentVisProperty, value)
            End Set
        End Property

        Public Sub New()
            ' Expander: Header = Title, IsExpanded <-> ContentVis, the content inside.
            Dim esp As New FrameworkElementFactory(GetType(Expander))
            esp.SetBinding(Expander.HeaderProperty, New Binding("Title") With {.RelativeSource = RelativeSource.TemplatedParent})
            esp.SetBinding(Expander.IsExpandedProperty, New Binding("ContentVis") With {.RelativeSource = RelativeSource.TemplatedParent, .Mode = BindingMode.TwoWay})
            esp.AppendChild(New FrameworkElementFactory(GetType(ContentPresenter)))
            Template = New ControlTemplate(GetType(UserControl)) With {.VisualTree = esp}
        End Sub

    End Class

End Namespace
