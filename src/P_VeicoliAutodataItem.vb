' A bindable pair of an id and a description: each setter stores the new value and raises
' PropertyChanged with its property's name only when the value differs, so WPF bindings refresh
' just that field.
Imports System.ComponentModel
Public Class P_VeicoliAutodataItem
    Implements INotifyPropertyChanged

    Private _id As String = ""
    Private _desc As String = ""

    ''' <summary>
    ''' Fills the fields directly, so construction raises no PropertyChanged; no handler can be
    ''' attached before it returns anyway.
    ''' </summary>
    Public Sub New(ByVal idPass As String, ByVal descPass As String)
        _id = idPass
        _desc = descPass
    End Sub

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
    Public Property desc() As String
        Get
            Return Me._desc
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._desc, value) Then
                Me._desc = value
                OnPropertyChanged("desc")
            End If
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
