Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The articles of the chosen parts group as a tree: a node per brand and generic article
''' (P_RicambiItem) with its detail rows (P_RicambiDettaglio), each row with the buttons for its
''' comparatives, its picture and the cart (the events of uc_articoliBase).
''' </summary>
Public Class uc_articoli

    ''' <summary>
    ''' Raised each time the rows are shown again, so that the main window marks those already in
    ''' the cart.
    ''' </summary>
    Public Shared Event controllaCarrelloTV()

    ''' <summary>
    ''' Raised when a catalogue article is opened while it holds only its blank row (P_Ricambi.AddData),
    ''' so that the main window loads its rows.
    ''' </summary>
    Public Event articoloAperto(ByVal item As P_RicambiItem)

    Private Sub tvArt_Expanded(sender As Object, e As RoutedEventArgs)
        Dim r As P_RicambiItem = TryCast(CType(e.OriginalSource, FrameworkElement).DataContext, P_RicambiItem)
        If r IsNot Nothing AndAlso Not r.isOE AndAlso r.RicambiItemList.Count = 1 AndAlso r.RicambiItemList(0).articleNumber = "" Then
            RaiseEvent articoloAperto(r)
        End If
        e.Handled = True
    End Sub

    Private Sub Me_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible Then RaiseEvent controllaCarrelloTV()
    End Sub

    ''' <summary>
    ''' A value chosen in the filter of an article leaves visible only its rows that have every value
    ''' chosen there ("- - -" means any).
    ''' </summary>
    Private Sub cbFiltro_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        ' A selection only cleared comes from a row being taken off the tree.
        If e.AddedItems.Count = 0 Then Return
        Dim criterio As P_CriteriItem = CType(sender, ComboBox).DataContext
        Dim r As P_RicambiItem = ricambi.RicambiList.First(Function(i) i.RicambiCriteriList IsNot Nothing AndAlso i.RicambiCriteriList.Contains(criterio))
        Dim f As New GridViewFilter(r.BrandName, (From c In r.RicambiCriteriList Where c.selezionato.valore <> "- - -" Select c.selezionato).ToList)
        For Each d As P_RicambiDettaglio In r.RicambiItemList
            d.visibile = f.Criterias.All(AddressOf d.soddisfa)
        Next
    End Sub

End Class
