' Holds one record as a bindable object. The constructor copies sixteen values straight into
' backing fields. Each public property wraps one field, and its setter compares the old and new
' values with Object.Equals and raises PropertyChanged only when they differ. IsSelezionata is the
' only field the constructor does not set, so every instance starts with it False. Listeners are
' notified synchronously from the setter through OnPropertyChanged.
Imports System.ComponentModel

Public Class P_AllestimentoItem : Implements INotifyPropertyChanged

    Public Sub New(A_PathImgPass As String,
                   B_CarIdPass As String,
                   C_DenominazionePass As String,
                   E_KWPass As Double,
                   F_CVPass As Double,
                   G_CCPass As Double,
                   H_Cod_MotorePass As String,
                   DaDataPass As Date,
                   ADataPass As Date,
                   AllestimentoPass As String,
                   ModIdPass As String,
                   ModelloPass As String,
                   ccaiPass As String,
                   catalyticConverterPass As String,
                   carIdsPass As Generic.List(Of String),
                   alimentazionePass As String)

        ' Fields are written directly rather than through the properties, so construction raises
        ' no PropertyChanged. The field initializers have already run, so any Nothing passed here
        ' replaces their String.Empty defaults.
        _A_PathImg = A_PathImgPass
        _B_CarId = B_CarIdPass
        _C_Denominazione = C_DenominazionePass
        _E_KW = E_KWPass
        _F_CV = F_CVPass
        _G_CC = G_CCPass
        _H_Cod_Motore = H_Cod_MotorePass
        _DaData = DaDataPass
        _AData = ADataPass
        _Allestimento = AllestimentoPass
        _ModId = ModIdPass
        _Modello = ModelloPass
        _ccai = ccaiPass
        _catalyticConverter = catalyticConverterPass
        ' The caller's list reference is stored as-is, so later changes the caller makes to that
        ' same list show through carIds without any notification.
        _carIds = carIdsPass
        _alimentazione = alimentazionePass
    End Sub

    ''' <summary>
    ''' These defaults survive only for fields the constructor leaves untouched, which here means
    ''' only _IsSelezionata.
    ''' </summary>
    Dim _A_PathImg As String = String.Empty
    Dim _B_CarId As String = String.Empty
    Dim _C_Denominazione As String = String.Empty
    Dim _E_KW As Double = 0.00
    Dim _F_CV As Double = 0.00
    Dim _G_CC As Double = 0.00
    Dim _H_Cod_Motore As String = String.Empty
    Dim _DaData As Date = Date.MinValue
    Dim _AData As Date = Date.MinValue
    Dim _ModId As String = String.Empty
    Dim _Allestimento As String = String.Empty
    Dim _Modello As String = String.Empty
    Dim _IsSelezionata As Boolean = False
    Dim _ccai As String = String.Empty

    Dim _catalyticConverter As String = String.Empty
    ''' <summary>
    ''' Starts as Nothing, unlike the strings, but the constructor always replaces it with whatever
    ''' list the caller passes, which may itself be Nothing.
    ''' </summary>
    Dim _carIds As List(Of String) = Nothing
    Dim _alimentazione As String = String.Empty

    Public Property A_PathImg As String
        Get
            Return _A_PathImg
        End Get
        Set(value As String)
            ' Object.Equals compares strings by value, so assigning an equal string held in a
            ' different instance raises no event, while Nothing versus String.Empty counts as a
            ' change.
            If Not Object.Equals(_A_PathImg, value) Then
                _A_PathImg = value
                OnPropertyChanged("A_PathImg")
            End If

        End Set
    End Property

    Public Property B_CarId As String
        Get
            Return _B_CarId
        End Get
        Set(value As String)
            If Not Object.Equals(_B_CarId, value) Then
                _B_CarId = value
                OnPropertyChanged("B_CarId")
            End If
        End Set
    End Property

    Public Property C_Denominazione As String
        Get
            Return _C_Denominazione
        End Get
        Set(value As String)
            If Not Object.Equals(_C_Denominazione, value) Then
                _C_Denominazione = value
                OnPropertyChanged("C_Denominazione")
            End If
        End Set
    End Property

    Public Property E_KW As Double
        Get
            Return _E_KW
        End Get
        Set(value As Double)
            ' Object.Equals boxes both Doubles and uses Double.Equals, so NaN assigned over NaN
            ' raises nothing, and 0.0 over -0.0 is also treated as unchanged.
            If Not Object.Equals(_E_KW, value) Then
                _E_KW = value
                OnPropertyChanged("E_KW")
            End If
        End Set
    End Property

    Public Property F_CV As Double
        Get
            Return _F_CV
        End Get
        Set(value As Double)
            If Not Object.Equals(_F_CV, value) Then
                _F_CV = value
                OnPropertyChanged("F_CV")
            End If
        End Set
    End Property

    Public Property G_CC As Double
        Get
            Return _G_CC
        End Get
        Set(value As Double)
            If Not Object.Equals(_G_CC, value) Then
                _G_CC = value
                OnPropertyChanged("G_CC")
            End If
        End Set
    End Property

    Public Property H_Cod_Motore As String
        Get
            Return _H_Cod_Motore
        End Get
        Set(value As String)
            If Not Object.Equals(_H_Cod_Motore, value) Then
                _H_Cod_Motore = value
                OnPropertyChanged("H_Cod_Motore")
            End If
        End Set
    End Property

    Public Property DaData As Date
        Get
            Return _DaData
        End Get
        Set(value As Date)
            ' Dates are compared by value. Nothing here checks that DaData comes before AData,
            ' since the two are stored independently.
            If Not Object.Equals(_DaData, value) Then
                _DaData = value
                OnPropertyChanged("DaData")
            End If
        End Set
    End Property

    Public Property AData As Date
        Get
            Return _AData
        End Get
        Set(value As Date)
            If Not Object.Equals(_AData, value) Then
                _AData = value
                OnPropertyChanged("AData")
            End If
        End Set
    End Property

    Public Property Allestimento As String
        Get
            Return _Allestimento
        End Get
        Set(value As String)
            If Not Object.Equals(_Allestimento, value) Then
                _Allestimento = value
                OnPropertyChanged("Allestimento")
            End If
        End Set
    End Property

    Public Property ModId As String
        Get
            Return _ModId
        End Get
        Set(value As String)
            If Not Object.Equals(_ModId, value) Then
                _ModId = value
                OnPropertyChanged("ModId")
            End If
        End Set
    End Property

    Public Property Modello As String
        Get
            Return _Modello
        End Get
        Set(value As String)
            If Not Object.Equals(_Modello, value) Then
                _Modello = value
                OnPropertyChanged("Modello")
            End If
        End Set
    End Property

    Public Property ccai As String
        Get
            Return _ccai
        End Get
        Set(value As String)
            If Not Object.Equals(_ccai, value) Then
                _ccai = value
                OnPropertyChanged("ccai")
            End If
        End Set
    End Property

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

    Public Property carIds As Generic.List(Of String)
        Get
            Return _carIds
        End Get
        Set(value As Generic.List(Of String))
            ' List(Of String) does not override Equals, so this is a reference comparison.
            ' Assigning a different list with identical contents raises carIds, while adding or
            ' removing items in the current list raises nothing.
            If Not Object.Equals(_carIds, value) Then
                _carIds = value
                OnPropertyChanged("carIds")
            End If
        End Set
    End Property

    Public Property IsSelezionata As Boolean
        Get
            Return _IsSelezionata
        End Get
        Set(value As Boolean)
            ' The constructor never sets this flag, so this setter is the only way it becomes
            ' True; assigning the same value again raises nothing.
            If Not Object.Equals(_IsSelezionata, value) Then
                _IsSelezionata = value
                OnPropertyChanged("IsSelezionata")
            End If
        End Set
    End Property

    Public Property catalyticConverter As String
        Get
            Return _catalyticConverter
        End Get
        Set(value As String)
            If Not Object.Equals(_catalyticConverter, value) Then
                _catalyticConverter = value
                OnPropertyChanged("catalyticConverter")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The name strings passed by the setters must match the property names exactly, or bound
    ''' listeners will not refresh after a rename.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so the setters work without
    ''' subscribers.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
