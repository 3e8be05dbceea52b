''' <summary>
''' One recently selected vehicle, as dgUltimeRicerche_SelectionChanged reads it. The names come
''' first so that they lead the grid's generated columns.
''' </summary>
Public Class P_UltimeRicercheItem
    Implements System.ComponentModel.INotifyPropertyChanged
#Region "Listeners"
    ''' <summary>
    ''' Only the property setters raise this, through OnPropertyChanged, and only when a value
    ''' actually changes.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Dichiarazioni"
    ''' <summary>
    ''' These defaults stand until the constructor overwrites every field. Date.MinValue means "no
    ''' date", the same sentinel P_UltimeRicerche maps to and from NULL.
    ''' </summary>
    Private _manuName As String = String.Empty
    Private _modName As String = String.Empty
    Private _carName As String = String.Empty
    Private _motorCodes As String = String.Empty
    Private _potenza As String = String.Empty
    Private _daData As Date = Date.MinValue
    Private _aData As Date = Date.MinValue
    Private _carType As String = String.Empty
    Private _manuId As Long = 0
    Private _modId As Long = 0
    Private _carId As Long = 0
#End Region

#Region "New"
    ''' <summary>
    ''' Fields are set directly, so building an item raises no PropertyChanged.
    ''' </summary>
    Public Sub New(manuIdPass As Long, modIdPass As Long, carIdPass As Long, manuNamePass As String, modNamePass As String, carNamePass As String, daDataPass As Date, aDataPass As Date, motorCodesPass As String, carTypePass As String, potenzaPass As String)
        ' The parameters follow the order of P_UltimeRicerche.AddData and GetData (ids, names,
        ' dates, motorCodes, carType, potenza), not the order of the fields above.
        _manuId = manuIdPass
        _modId = modIdPass
        _carId = carIdPass
        _manuName = manuNamePass
        _modName = modNamePass
        _carName = carNamePass
        _daData = daDataPass
        _aData = aDataPass
        _motorCodes = motorCodesPass
        _carType = carTypePass
        _potenza = potenzaPass
    End Sub
#End Region

#Region "GetSet"
    ''' <summary>
    ''' Each setter follows the same pattern: Object.Equals compares the old and new values, which
    ''' also works with Nothing, and the event fires only on a real change, so setting the same
    ''' value does not refresh bound screens.
    ''' </summary>
    Public Property manuName() As String
        Get
            Return _manuName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_manuName, value) Then
                _manuName = value
                Me.OnPropertyChanged("manuName")
            End If
        End Set
    End Property

    Public Property modName() As String
        Get
            Return _modName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_modName, value) Then
                _modName = value
                Me.OnPropertyChanged("modName")
            End If
        End Set
    End Property

    Public Property carName() As String
        Get
            Return _carName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_carName, value) Then
                _carName = value
                Me.OnPropertyChanged("carName")
            End If
        End Set
    End Property

    Public Property motorCodes() As String
        Get
            Return _motorCodes
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_motorCodes, value) Then
                _motorCodes = value
                Me.OnPropertyChanged("motorCodes")
            End If
        End Set
    End Property

    Public Property potenza() As String
        Get
            Return _potenza
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_potenza, value) Then
                _potenza = value
                Me.OnPropertyChanged("potenza")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The date columns can hold Date.MinValue for a missing date, and a bound grid shows that
    ''' value as it is.
    ''' </summary>
    Public Property daData() As Date
        Get
            Return _daData
        End Get
        Set(ByVal value As Date)
            ' Object.Equals boxes both Dates and compares them by value, so an unchanged date
            ' raises nothing.
            If Not Object.Equals(_daData, value) Then
                _daData = value
                Me.OnPropertyChanged("daData")
            End If
        End Set
    End Property

    Public Property aData() As Date
        Get
            Return _aData
        End Get
        Set(ByVal value As Date)
            If Not Object.Equals(_aData, value) Then
                _aData = value
                Me.OnPropertyChanged("aData")
            End If
        End Set
    End Property

    Public Property carType() As String
        Get
            Return _carType
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_carType, value) Then
                _carType = value
                Me.OnPropertyChanged("carType")
            End If
        End Set
    End Property

    Public Property manuId() As Long
        Get
            Return _manuId
        End Get
        Set(ByVal value As Long)
            ' Boxing both Longs still compares by value: setting 42 over 42 raises no event.
            If Not Object.Equals(_manuId, value) Then
                _manuId = value
                Me.OnPropertyChanged("manuId")
            End If
        End Set
    End Property

    Public Property modId() As Long
        Get
            Return _modId
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(_modId, value) Then
                _modId = value
                Me.OnPropertyChanged("modId")
            End If
        End Set
    End Property

    Public Property carId() As Long
        Get
            Return _carId
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(_carId, value) Then
                _carId = value
                Me.OnPropertyChanged("carId")
            End If
        End Set
    End Property

#End Region

#Region "Procedure Interne"
    ''' <summary>
    ''' The name passed must match the property name exactly, or bound columns miss the change.
    ''' Overridable lets a subclass act on every change.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
#End Region
End Class
