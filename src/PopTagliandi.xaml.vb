#Region "ISTRUZIONI PER L'USO"

'* Uso:

'Dim W As New PopTagliandi(lPassati) con 'lPassati' List(Of P_TipoTagliandiWDB)
'If W.ShowDialog= 'Per la gestione dei pulsanti da VB

#End Region
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
''' <summary>
''' Shows a dialog for picking P_TipoTagliandiWDB items by type, PTG in the first list and TGE in
''' the second, and exposes the chosen ids through id01 and id02. The constructor splits the input:
''' a type with a single item is chosen outright, while a type with several items fills a list that
''' the Loaded handler adds to the bound list box source. With both lists filled, the user selects
''' in each and then confirms with OK. With one list, the buttons are hidden and the first selection
''' closes the dialog with DialogResult True.
''' </summary>
Public Class PopTagliandi
    ''' <summary>
    ''' Filled only when PTG has several items, and handed to the first list box's source on Loaded.
    ''' </summary>
    Private ReadOnly l01 As New List(Of P_TipoTagliandiWDB)
    Private ReadOnly l02 As New List(Of P_TipoTagliandiWDB)
    ''' <summary>
    ''' An empty string means not chosen yet; the selection handlers test for it.
    ''' </summary>
    Friend ReadOnly Property id01 As String = ""
    Friend ReadOnly Property id02 As String = ""
    ''' <summary>
    ''' True only when both types have several items, which requires two choices and an OK.
    ''' </summary>
    Private ReadOnly bDoppiaLista As Boolean = False

    Public Sub New(lPass As List(Of P_TipoTagliandiWDB))
        InitializeComponent()

        For Each pp As IGrouping(Of String, P_TipoTagliandiWDB) In lPass.GroupBy(Function(f) f.tipo)
            ' A lone item needs no choice, so its id is preset and no list is built; types other
            ' than PTG and TGE are ignored.
            If pp.Count = 1 Then
                If pp(0).tipo = "PTG" Then
                    _id01 = pp(0).id
                ElseIf pp(0).tipo = "TGE" Then
                    _id02 = pp(0).id
                End If
            Else
                If pp(0).tipo = "PTG" Then
                    l01.AddRange(pp)
                ElseIf pp(0).tipo = "TGE" Then
                    l02.AddRange(pp)
                End If
            End If
        Next

        Dim ic1 As Integer = l01.Count
        Dim ic2 As Integer = l02.Count
        Dim icT As Integer = ic1 + ic2

        If ic1 > 0 AndAlso ic2 > 0 Then bDoppiaLista = True

        'riproporzionamento altezza form analoga a quella delle listbox                     
        If bDoppiaLista Then
            ' Each item takes 65 units. With 3 PTG and 2 TGE items, the first row is capped at 220
            ' and ReSize = 5*65+300 = 625, inside 560..700, so Height = 625.
            gListe.RowDefinitions(0).MaxHeight = (ic1 * 65) + 25
            Dim ReSize As Double = (65 * icT) + 300
            If ReSize >= 560 AndAlso ReSize <= 700 Then
                Height = ReSize
                MinHeight = ReSize
            ElseIf ReSize > 700 Then
                Height = 700
                MinHeight = 700
            Else
                ' Below 560, only the minimum height changes and Height keeps its XAML value.
                MinHeight = 560
                MinHeight = 560
            End If
        Else
            gButtons.Visibility = Visibility.Hidden
            If ic1 = 0 Then
                gListe.RowDefinitions(0).Height = New GridLength(0)
            Else
                gListe.RowDefinitions(1).Height = New GridLength(0)
            End If
            ' With 2 items, 2*65+260 = 390 sets Height to 390. With 1 item the result is 325, so
            ' only MinHeight becomes 390.
            Dim ReSize As Double = (65 * icT) + 260
            If ReSize >= 390 AndAlso ReSize <= 700 Then
                Height = ReSize
                MinHeight = ReSize
            ElseIf ReSize > 700 Then
                Height = 700
                MinHeight = 700
            Else
                MinHeight = 390
                MinHeight = 390
            End If
        End If

    End Sub

    Private Sub WinPopUp_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If l01.Count > 0 Then
            ' The ItemsSource binding's DataItem is the P_TipiTagliandiWDB source object that
            ' receives the items.
            Dim bindExpr As BindingExpression = BindingOperations.GetBindingExpression(lbTipiTagliandi1, ItemsControl.ItemsSourceProperty)
            Dim DataItem As P_TipiTagliandiWDB = CType(bindExpr.DataItem, P_TipiTagliandiWDB)
            DataItem.addData(l01)
        End If

        If l02.Count > 0 Then
            Dim bindExpr As BindingExpression = BindingOperations.GetBindingExpression(lbTipiTagliandi2, ItemsControl.ItemsSourceProperty)
            Dim DataItem As P_TipiTagliandiWDB = CType(bindExpr.DataItem, P_TipiTagliandiWDB)
            DataItem.addData(l02)
        End If

    End Sub

    Private Sub lbTipiTagliandi1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbTipiTagliandi1.SelectionChanged
        If e.AddedItems IsNot Nothing AndAlso e.AddedItems.Count > 0 Then
            Dim addedItem As P_TipoTagliandiWDB = CType(e.AddedItems(0), P_TipoTagliandiWDB)
            _id01 = addedItem.id

            If Not bDoppiaLista Then
                DialogResult = True
                Close()
            Else
                ' OK is enabled only once both ids are set, whether preset or selected.
                If _id02 <> "" Then
                    rSchermoTooltip.Visibility = Visibility.Hidden
                    bOk.IsEnabled = True
                End If
            End If

        End If
        ' Stops the routed event from bubbling to parent elements.
        e.Handled = True
    End Sub

    Private Sub lbTipiTagliandi2_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbTipiTagliandi2.SelectionChanged
        If e.AddedItems IsNot Nothing AndAlso e.AddedItems.Count > 0 Then
            Dim addedItem As P_TipoTagliandiWDB = CType(e.AddedItems(0), P_TipoTagliandiWDB)
            _id02 = addedItem.id

            If Not bDoppiaLista Then
                DialogResult = True
                Close()
            Else
                If _id01 <> "" Then
                    rSchermoTooltip.Visibility = Visibility.Hidden
                    bOk.IsEnabled = True
                End If
            End If

        End If
        e.Handled = True
    End Sub

    Private Sub bCancel_Click(sender As Object, e As RoutedEventArgs) Handles bCancel.Click
        ' Closing without setting DialogResult makes ShowDialog return False.
        Close()
    End Sub

    Private Sub bOk_Click(sender As Object, e As RoutedEventArgs) Handles bOk.Click
        DialogResult = True
        Close()
    End Sub

End Class
