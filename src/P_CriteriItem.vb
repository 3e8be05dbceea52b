Imports System.Collections.ObjectModel

''' <summary>
''' One criterion of an article's filter: its name, its values ("- - -", meaning any, first) and
''' the width every filter of the article shares.
''' </summary>
Public Class P_CriteriItem

    Public Sub New(ByVal nomePass As String, ByVal valoriPass As ObservableCollection(Of P_CriteriItemValore), ByVal larghezzaPass As Double)
        nome = nomePass
        valori = valoriPass
        larghezza = larghezzaPass
        selezionato = valoriPass(0)
    End Sub

    Public ReadOnly Property nome As String
    Public ReadOnly Property valori As ObservableCollection(Of P_CriteriItemValore)
    Public ReadOnly Property larghezza As Double
    ''' <summary>
    ''' The value chosen in the filter.
    ''' </summary>
    Public Property selezionato As P_CriteriItemValore

End Class
