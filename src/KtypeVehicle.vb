' Holds one vehicle's display data (brand, model, type name, production period and power in kW)
' and tells bound listeners when a value changes. Each property setter stores its backing field
' and then calls RaisePropertyChanged with the property's own name. RaisePropertyChanged raises
' PropertyChanged only when a handler is attached.
Imports System.ComponentModel

Public Class KtypeVehicle
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every value except ktype goes through the property setters. No handler can be attached yet,
    ''' so no event reaches anyone here.
    ''' </summary>
    Public Sub New(ktype As String, brand As String, model As String, name As String, periodFrom As DateTime, periodTo As DateTime, kw As Integer)
        Me.Ktype = ktype
        Me.Brand = brand
        Me.Model = model
        Me.Name = name
        Me.PeriodFrom = periodFrom
        Me.PeriodTo = periodTo
        Me.KW = kw
    End Sub

    Private _brand As String
    Public Property Brand As String
        Get
            Return _brand
        End Get
        Set(value As String)
            _brand = value
            RaisePropertyChanged("Brand")
        End Set
    End Property

    Private _model As String
    Public Property Model As String
        Get
            Return _model
        End Get
        Set(value As String)
            _model = value
            RaisePropertyChanged("Model")
        End Set
    End Property

    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Private _periodFrom As DateTime
    Public Property PeriodFrom As DateTime
        Get
            Return _periodFrom
        End Get
        Set(value As DateTime)
            _periodFrom = value
            RaisePropertyChanged("PeriodFrom")
        End Set
    End Property

    Private _periodTo As DateTime
    Public Property PeriodTo As DateTime
        Get
            Return _periodTo
        End Get
        Set(value As DateTime)
            _periodTo = value
            RaisePropertyChanged("PeriodTo")
        End Set
    End Property

    Private _kw As Integer
    Public Property KW As Integer
        Get
            Return _kw
        End Get
        Set(value As Integer)
            _kw = value
            RaisePropertyChanged("KW")
        End Set
    End Property

    ''' <summary>
    ''' Ktype is assigned only in the constructor. As a field, it raises no change notification.
    ''' </summary>
    Public ReadOnly Ktype As String

    Sub RaisePropertyChanged(propertyName As String)
        ' PropertyChangedEvent is the delegate field VB declares behind the event. It stays
        ' Nothing until a handler subscribes.
        If PropertyChangedEvent IsNot Nothing Then
            ' Names passed in must match the property names exactly, or bound targets will not
            ' refresh.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

End Class
