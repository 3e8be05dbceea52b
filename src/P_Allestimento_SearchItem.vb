' Holds one motor search result as a bindable object. The constructor copies seven values into
' backing fields without notification, and each setter compares the old and new values with
' Object.Equals, raising PropertyChanged only when they differ. P_Allestimento_Search creates
' these items and holds them in its ObservableCollection, whose notifications cover adds and
' clears, while these per-item events cover later edits to a single entry.
Imports System.ComponentModel

Public Class P_Allestimento_SearchItem : Implements INotifyPropertyChanged

    Public Sub New(MotorCodePass As String,
                   ManuTextPass As String,
                   CylinderCapacityPass As Double,
                   PowerKWPass As Double,
                   PowerHPPass As Double,
                   CylinderPass As Double,
                   MotorIdPass As Double)

        _MotorCode = MotorCodePass
        _ManuText = ManuTextPass
        _CylinderCapacity = CylinderCapacityPass
        _PowerKW = PowerKWPass
        _PowerHP = PowerHPPass
        _Cylinder = CylinderPass
        _MotorId = MotorIdPass

    End Sub

    ''' <summary>
    ''' These initializers are always overwritten, because the constructor assigns every field. A
    ''' Nothing string passed to the constructor replaces the String.Empty default here.
    ''' </summary>
    Dim _MotorCode As String = String.Empty
    Dim _ManuText As String = String.Empty
    Dim _CylinderCapacity As Double = 0.00
    Dim _PowerKW As Double = 0.00
    Dim _PowerHP As Double = 0.00
    Dim _Cylinder As Double = 0.00
    Dim _MotorId As Double = 0.00


    Public Property MotorCode As String
        Get
            Return _MotorCode
        End Get
        Set(value As String)
            If Not Object.Equals(_MotorCode, value) Then
                _MotorCode = value
                OnPropertyChanged("MotorCode")
            End If
        End Set
    End Property

    Public Property ManuText As String
        Get
            Return _ManuText
        End Get
        Set(value As String)
            If Not Object.Equals(_ManuText, value) Then
                _ManuText = value
                OnPropertyChanged("ManuText")
            End If
        End Set
    End Property

    Public Property CylinderCapacity As Double
        Get
            Return _CylinderCapacity
        End Get
        Set(value As Double)
            ' This is a boxed Double comparison: NaN assigned over NaN is treated as unchanged,
            ' and so is 0.0 over -0.0.
            If Not Object.Equals(_CylinderCapacity, value) Then
                _CylinderCapacity = value
                OnPropertyChanged("CylinderCapacity")
            End If
        End Set
    End Property

    Public Property PowerKW As Double
        Get
            Return _PowerKW
        End Get
        Set(value As Double)
            If Not Object.Equals(_PowerKW, value) Then
                _PowerKW = value
                OnPropertyChanged("PowerKW")
            End If
        End Set
    End Property

    Public Property PowerHP As Double
        Get
            Return _PowerHP
        End Get
        Set(value As Double)
            If Not Object.Equals(_PowerHP, value) Then
                _PowerHP = value
                OnPropertyChanged("PowerHP")
            End If
        End Set
    End Property

    Public Property Cylinder As Double
        Get
            Return _Cylinder
        End Get
        Set(value As Double)
            If Not Object.Equals(_Cylinder, value) Then
                _Cylinder = value
                OnPropertyChanged("Cylinder")
            End If
        End Set
    End Property

    Public Property MotorId As Double
        Get
            Return _MotorId
        End Get
        Set(value As Double)
            If Not Object.Equals(_MotorId, value) Then
                _MotorId = value
                OnPropertyChanged("MotorId")
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Handlers run synchronously inside the setter, after the field already holds the new value,
    ''' so a handler that reads the property sees the update.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
