Imports System.Windows
Imports System.Windows.Controls

Namespace Controls

    ''' <summary>
    ''' Text of a maintenance tree node (bindable Text, inherited from TextBlock), with the panel that
    ''' holds the tree (ZoomableStackPanel).
    ''' </summary>
    Public Class UCEditTextBlock
        Inherits TextBlock

        Public Shared ReadOnly ZoomableStackPanelProperty As DependencyProperty =
            DependencyProperty.Register("ZoomableStackPanel", GetType(DependencyObject), GetType(UCEditTextBlock), New PropertyMetadata(Nothing))

        Public Property ZoomableStackPanel As DependencyObject
            Get
                Return GetValue(ZoomableStackPanelProperty)
            End Get
            Set(value As DependencyObject)
                SetValue(ZoomableStackPanelProperty, value)
            End Set
        End Property

    End Class

End Namespace
