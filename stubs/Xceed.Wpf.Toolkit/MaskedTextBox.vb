' Stand-in for the MaskedTextBox of the Xceed WPF toolkit (not obtainable here): a plain TextBox
' with the ClipValue property that the XAML sets. No file sets a Mask, so none is applied.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Namespace Xceed.Wpf.Toolkit

    Public Class MaskedTextBox
        Inherits TextBox

        Public Property ClipValue As Boolean

    End Class

End Namespace
