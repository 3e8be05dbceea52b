Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' What uc_articoli and uc_articoli_dg share: their articles (the resource "ricambi" of each) and
''' the three events of the buttons of a detail row (uc_articoli_riga.xaml).
''' </summary>
Public Class uc_articoliBase
    Inherits UserControl

    Public Event binocoloClick(ByVal item As P_RicambiItem, ByVal dettaglio As P_RicambiDettaglio)
    Public Event lenteClick(ByVal item As P_RicambiItem, ByVal dettaglio As P_RicambiDettaglio)
    Public Event carrelloClick(ByVal item As P_RicambiItem, ByVal dettaglio As P_RicambiDettaglio)

    ''' <summary>
    ''' The articles shown.
    ''' </summary>
    Public ReadOnly Property ricambi As P_Ricambi
        Get
            Return CType(Resources("ricambi"), P_Ricambi)
        End Get
    End Property

    ''' <summary>
    ''' Every Button.Click in the control: the buttons of a detail row are told apart by their Tag;
    ''' the other buttons (expanders, combo boxes) have no row behind them.
    ''' </summary>
    Protected Sub bRiga_Click(sender As Object, e As RoutedEventArgs)
        Dim b As FrameworkElement = e.OriginalSource
        Dim d As P_RicambiDettaglio = TryCast(b.DataContext, P_RicambiDettaglio)
        If d Is Nothing Then Return
        Dim r As P_RicambiItem = ricambi.RicambiList.First(Function(i) i.RicambiItemList.Contains(d))
        Select Case CStr(b.Tag)
            Case "binocolo"
                RaiseEvent binocoloClick(r, d)
            Case "lente"
                RaiseEvent lenteClick(r, d)
            Case "carrello"
                RaiseEvent carrelloClick(r, d)
        End Select
        e.Handled = True
    End Sub

End Class
