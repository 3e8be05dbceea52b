Imports System.Windows.Controls

''' <summary>
''' The quantity box of the cart rows. Every change of its text goes to all the listeners (the cart
''' of the main window, PopCarrello, PopCarrelloLibera) with the box itself, so that each listener
''' can tell its own boxes and rows from the others.
''' </summary>
Public Class TextBoxQuantitaText
    Inherits TextBox

    Public Shared Event quantitaChanged(ByVal s As String, ByVal source As TextBox)

    Protected Overrides Sub OnTextChanged(ByVal e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        RaiseEvent quantitaChanged(Text, Me)
    End Sub

End Class
