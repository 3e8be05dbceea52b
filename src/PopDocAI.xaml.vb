Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports A4Library

''' <summary>
''' Picker window: choosing a row stores it in DocAIItem and closes with DialogResult True. The
''' close button leaves DocAIItem Nothing.
''' </summary>
Public Class bz
    Public ReadOnly Property DocAIItem As P_DocAIItem
        Get
            Return _DocAIItem
        End Get
    End Property
    Private _DocAIItem As P_DocAIItem = Nothing
    Public Sub New(l As List(Of P_DocAIItem))
        CF.ensureApplicationResources()
        InitializeComponent()
        ' Finds the object that dg's ItemsSource is bound to and hands it the list, so that
        ' binding must exist once InitializeComponent has run.
        Dim be As System.Windows.Data.BindingExpression = System.Windows.Data.BindingOperations.GetBindingExpression(dg, ItemsControl.ItemsSourceProperty)
        Dim o As P_DocAI = CType(be.DataItem, P_DocAI)
        o.addData(l)
    End Sub
    Private Sub ciod_Click(sender As Object, e As RoutedEventArgs) Handles ciod.Click
        Me.Close()
        e.Handled = True
    End Sub

    Private Sub dg_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg.SelectionChanged
        If dg.Items.CurrentPosition >= 0 Then
            ' Takes the first newly selected item.
            _DocAIItem = CType(e.AddedItems(0), P_DocAIItem)
            Me.DialogResult = True
            Me.Close()
        End If
        e.Handled = True
    End Sub

End Class
