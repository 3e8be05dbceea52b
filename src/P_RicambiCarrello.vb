Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' The cart of the main window: the chosen articles and the free rows, with their total. A host
''' receives it to print through the stampaCarrello event.
''' </summary>
Public Class P_RicambiCarrello
    Implements INotifyPropertyChanged

    Private _RicambiCarrelloList As New ObservableCollection(Of P_RicambiCarrelloItem)
    Public ReadOnly Property RicambiCarrelloList As ObservableCollection(Of P_RicambiCarrelloItem)
        Get
            Return _RicambiCarrelloList
        End Get
    End Property

    Public ReadOnly Property totale As Double
        Get
            Return _RicambiCarrelloList.Sum(Function(r) r.totale)
        End Get
    End Property

    Public Sub AddData(ByVal r As P_RicambiCarrelloItem)
        _RicambiCarrelloList.Add(r)
        OnPropertyChanged("totale")
    End Sub

    Public Sub SvuotaColllection()
        _RicambiCarrelloList.Clear()
        OnPropertyChanged("totale")
    End Sub

    ''' <summary>
    ''' Called after the quantity of a row has changed.
    ''' </summary>
    Friend Sub aggiornaTotale()
        OnPropertyChanged("totale")
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
