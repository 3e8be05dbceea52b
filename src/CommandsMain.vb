Imports System.Windows.Input

Namespace Classes

    ''' <summary>
    ''' Commands of the main window (CommandBindings in Clerk_Parts_main.xaml).
    ''' </summary>
    Public Class CommandsMain

        ' libera la memoria; Ctrl+Maiusc+M nella finestra principale
        Public Shared ReadOnly ClearMemory As New RoutedUICommand("Libera memoria", "ClearMemory", GetType(CommandsMain),
                                                                   New InputGestureCollection From {New KeyGesture(Key.M, ModifierKeys.Control Or ModifierKeys.Shift)})

    End Class

End Namespace
