''' <summary>
''' One line of an order from a quote: article code, description, quantity and price, all as
''' strings formatted by the host program.
''' </summary>
Public Class P_OrdAIItem
    Implements System.ComponentModel.INotifyPropertyChanged
#Region "Listeners"
    ''' <summary>
    ''' Raised only through OnPropertyChanged with the name of the one property that changed, so a
    ''' bound view refreshes just that value.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Dichiarazioni"

    ''' <summary>
    ''' These defaults are overwritten by the constructor with whatever it is passed, so a field can
    ''' still hold Nothing.
    ''' </summary>
    Private _Codice As String = String.Empty
    Private _Descrizione As String = String.Empty
    Private _Quantita As String = String.Empty
    Private _Prezzo As String = String.Empty

#End Region

#Region "New"

    ''' <summary>
    ''' Fields are set directly, so building an item raises no PropertyChanged.
    ''' </summary>
    Public Sub New(CodicePass As String, DescrizionePass As String, QuantitaPass As String, PrezzoPass As String)

        ' No argument is checked, trimmed or parsed; each string is stored exactly as the host
        ' gives it.
        _Codice = CodicePass
        _Descrizione = DescrizionePass
        _Quantita = QuantitaPass
        _Prezzo = PrezzoPass

    End Sub

#End Region

#Region "GetSet"

    Public Property Codice() As String
        Get
            Return _Codice
        End Get
        Set(ByVal value As String)
            ' Object.Equals compares the strings by value and accepts Nothing on either side, so
            ' setting "A1" over "A1" raises nothing, while Nothing over "" counts as a change and
            ' notifies.
            If Not Object.Equals(_Codice, value) Then
                _Codice = value
                Me.OnPropertyChanged("Codice")
            End If
        End Set
    End Property

    Public Property Descrizione() As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_Descrizione, value) Then
                _Descrizione = value
                Me.OnPropertyChanged("Descrizione")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The quantity is text, not a number, so "2" and "2,00" are different values here, and setting
    ''' one over the other raises PropertyChanged.
    ''' </summary>
    Public Property Quantita() As String
        Get
            Return _Quantita
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_Quantita, value) Then
                _Quantita = value
                Me.OnPropertyChanged("Quantita")
            End If
        End Set
    End Property

    Public Property Prezzo() As String
        Get
            Return _Prezzo
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_Prezzo, value) Then
                _Prezzo = value
                Me.OnPropertyChanged("Prezzo")
            End If
        End Set
    End Property

#End Region

#Region "Procedure Interne"

    ''' <summary>
    ''' Every setter notifies through this method, so a derived row can override it to observe or
    ''' extend all notifications.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

#End Region
End Class
