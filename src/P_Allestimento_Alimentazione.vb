' Wraps one text value and two Boolean flags as a bindable object. Each setter raises
' PropertyChanged only when Object.Equals finds the value actually changed. The constructor sets
' alimentazione and abilitato directly, without notification, and leaves flaggato at False.
Imports System.ComponentModel

Public Class P_Allestimento_Alimentazione : Implements INotifyPropertyChanged

    Public Sub New(alimentazionePass As String, abilitatoPass As Boolean)
        _alimentazione = alimentazionePass
        _abilitato = abilitatoPass
    End Sub

    Dim _alimentazione As String = String.Empty
    ''' <summary>
    ''' This flag can only be changed through its property, so it is False on every new instance
    ''' until a setter call changes it and notifies listeners.
    ''' </summary>
    Dim _flaggato As Boolean = False
    Dim _abilitato As Boolean = False

    Public Property alimentazione As String
        Get
            Return _alimentazione
        End Get
        Set(value As String)
            If Not Object.Equals(_alimentazione, value) Then
                _alimentazione = value
                OnPropertyChanged("alimentazione")
            End If
        End Set
    End Property

    Public Property flaggato As Boolean
        Get
            Return _flaggato
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_flaggato, value) Then
                _flaggato = value
                OnPropertyChanged("flaggato")
            End If
        End Set
    End Property

    Public Property abilitato As Boolean
        Get
            Return _abilitato
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_abilitato, value) Then
                _abilitato = value
                OnPropertyChanged("abilitato")
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Called synchronously from each setter; with no subscribers, RaiseEvent is a no-op.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
