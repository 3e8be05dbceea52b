Imports System.ComponentModel

''' <summary>
''' One special part, such as an oil, as PopRicambiSpeciali lists it: its reference and its text.
''' </summary>
Public Class P_RicambiSpecialiItem
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Both defaults are overwritten by the constructor with the values passed, so Nothing can be
    ''' stored.
    ''' </summary>
    Private _id As String = ""
    Private _descrizione As String = ""

    ''' <summary>
    ''' Setting the fields directly raises no PropertyChanged; P_RicambiSpeciali.addData builds each
    ''' item from an oil's Opref and OpText.
    ''' </summary>
    Public Sub New(ByVal idPass As String, ByVal descrizionePass As String)
        _id = idPass
        _descrizione = descrizionePass
    End Sub

    Public Property id() As String
        Get
            Return Me._id
        End Get
        Set(ByVal value As String)
            ' Notifies only when Object.Equals finds the new text different, so assigning the same
            ' id twice raises one event at most.
            If Not Object.Equals(Me._id, value) Then
                Me._id = value
                OnPropertyChanged("id")
            End If
        End Set
    End Property
    Public Property descrizione() As String
        Get
            Return Me._descrizione
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._descrizione, value) Then
                Me._descrizione = value
                OnPropertyChanged("descrizione")
            End If
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
