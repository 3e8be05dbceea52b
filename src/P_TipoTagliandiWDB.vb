Imports System.ComponentModel

''' <summary>
''' One maintenance-schedule type of the vehicle, as PopTagliandi offers it: tipo is the kind
''' ("PTG" or "TGE"), id the schedule the catalogue knows it by.
''' </summary>
Public Class P_TipoTagliandiWDB
    Implements INotifyPropertyChanged

    Private _tipo As String = ""
    Private _id As String = ""

    Public Sub New(ByVal tipoPass As String, ByVal idPass As String)
        _tipo = tipoPass
        _id = idPass
    End Sub

    Public Property tipo() As String
        Get
            Return Me._tipo
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._tipo, value) Then
                Me._tipo = value
                OnPropertyChanged("tipo")
            End If
        End Set
    End Property
    Public Property id() As String
        Get
            Return Me._id
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._id, value) Then
                Me._id = value
                OnPropertyChanged("id")
            End If
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
