' Holds a car type code as a string, defaulting to "1", and raises PropertyChanged only when an
' assigned value differs from the current one. LinkedTargetType turns codes 1 to 3 into the
' matching entry of CP_Const.LinkedTargetTypeValues, and every other value gets the first entry,
' the same value DefaultLinkedTargetType returns.
Imports System.ComponentModel

Public Class P_CarType
    Implements INotifyPropertyChanged

    Private _carType As String = "1"
    Public Property carType As String
        Get
            Return _carType
        End Get
        Set(value As String)
            If Not Object.Equals(_carType, value) Then
                _carType = value
                OnPropertyChanged("carType")
            End If
        End Set
    End Property

    Public ReadOnly Property LinkedTargetType As String
        Get
            ' Starts from the first entry, so an unparsable or out-of-range code falls back to it.
            Dim t As String = CP_Const.LinkedTargetTypeValues(0)
            Dim CarTypeInt As Integer
            If Integer.TryParse(carType, CarTypeInt) Then
                ' Code is one-based: "3" reads entry 2, while "0", "4" or "abc" keep entry 0.
                If 1 <= CarTypeInt And CarTypeInt <= 3 Then t = CP_Const.LinkedTargetTypeValues(CarTypeInt - 1)
            End If
            Return t
        End Get
    End Property

    Public Shared ReadOnly Property DefaultLinkedTargetType As String
        Get
            Return CP_Const.LinkedTargetTypeValues(0)
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
