Imports System.ComponentModel

''' <summary>
''' One row of the cart: brand ("" for a free row), code, description, quantity, unit price and
''' labour time. The quantity and the time are changed in the cart tab.
''' </summary>
Public Class P_RicambiCarrelloItem
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Setting _quantita and _tempo directly means building a row raises no PropertyChanged; the
    ''' four read-only properties can only be set here.
    ''' </summary>
    Public Sub New(ByVal marcaPass As String, ByVal codicePass As String, ByVal descrizionePass As String, ByVal quantitaPass As Double, ByVal prezzoPass As Double, ByVal tempoPass As String)
        marca = marcaPass
        codice = codicePass
        descrizione = descrizionePass
        _quantita = quantitaPass
        prezzo = prezzoPass
        _tempo = tempoPass
    End Sub

    Public ReadOnly Property marca As String
    Public ReadOnly Property codice As String
    Public ReadOnly Property descrizione As String
    Public ReadOnly Property prezzo As Double

    Private _quantita As Double
    Public Property quantita As Double
        Get
            Return _quantita
        End Get
        Set(ByVal value As Double)
            ' Object.Equals compares the boxed Doubles by value, so setting 2 over 2 raises
            ' nothing, and 3 over 2 raises quantita and then totale; the cart's total is refreshed
            ' separately through its aggiornaTotale.
            If Not Object.Equals(_quantita, value) Then
                _quantita = value
                OnPropertyChanged("quantita")
                OnPropertyChanged("totale")
            End If
        End Set
    End Property

    ''' <summary>
    ''' tempo is free text and takes no part in totale.
    ''' </summary>
    Private _tempo As String
    Public Property tempo As String
        Get
            Return _tempo
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_tempo, value) Then
                _tempo = value
                OnPropertyChanged("tempo")
            End If
        End Set
    End Property

    ''' <summary>
    ''' totale has no field and is computed on each read, e.g. prezzo 12.5 and quantita 3 give 37.5;
    ''' since prezzo is read-only, only the quantita setter needs to notify it.
    ''' </summary>
    Public ReadOnly Property totale As Double
        Get
            Return prezzo * _quantita
        End Get
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
