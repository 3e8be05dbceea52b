Imports System.Windows

''' <summary>
''' The articles found by the search by code, as a grid: a row per brand and generic article with
''' its detail rows below it. The main window gives the results through ricambi.RefreshData.
''' </summary>
Public Class uc_articoli_dg

    ''' <summary>
    ''' Raised each time the rows are shown again, so that the main window marks those already in
    ''' the cart.
    ''' </summary>
    Public Shared Event controllaCarrelloDG()

    Private Sub Me_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible Then RaiseEvent controllaCarrelloDG()
    End Sub

End Class
