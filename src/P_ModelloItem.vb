' Holds one model row in three string fields behind bindable properties. The constructor writes
' the fields directly, so it raises no event, while later assignments go through the setters and
' notify bound views through OnPropertyChanged.
Imports System.ComponentModel

''' <summary>
''' One model row of dg1. Every setter raises PropertyChanged only when the value actually changes.
''' </summary>
Public Class P_ModelloItem : Implements INotifyPropertyChanged

    ''' <summary>
    ''' P_Modello passes either the catalogue model id or the trimmed Eurotax model code as
    ''' ModIdPass.
    ''' </summary>
    Public Sub New(ModIdPass As String, ModelloPass As String, ModelloshieldPass As String)
        _ModId = ModIdPass
        _Modello = ModelloPass
        _Modelloshield = ModelloshieldPass
    End Sub

    ''' <summary>
    ''' These String.Empty defaults are overwritten by the constructor with whatever is passed,
    ''' Nothing included.
    ''' </summary>
    Dim _ModId As String = String.Empty
    Dim _Modello As String = String.Empty
    Dim _Modelloshield As String = String.Empty

    Public Property ModId As String
        Get
            Return _ModId
        End Get
        Set(value As String)
            ' Object.Equals compares strings by value, so an equal string raises nothing; Nothing
            ' against "" counts as a change.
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

    ''' <summary>
    ''' Pack URI of the brand logo shown beside the model name.
    ''' </summary>
    Public Property Modelloshield As String
        Get
            Return _Modelloshield
        End Get
        Set(value As String)
            If Not Object.Equals(_Modelloshield, value) Then
                _Modelloshield = value
                OnPropertyChanged("Modelloshield")
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Each setter passes its property name as a literal, so renaming a property means changing
    ''' that literal too.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
