Imports System.Windows.Controls

''' <summary>
''' The labour-time (and, in PopCarrelloLibera, price) box of the cart rows. Every change of its
''' text goes to all the listeners with the box itself, as TextBoxQuantitaText does.
''' </summary>
Public Class TextBoxTemparioText
    Inherits TextBox

    Public Shared Event temparioChanged(ByVal s As String, ByVal source As TextBox)

    Protected Overrides Sub OnTextChanged(ByVal e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        RaiseEvent temparioChanged(Text, Me)
    End Sub

End Class
