Imports System.ComponentModel

''' <summary>
''' One row of the schedule details (tvTagliandi3): a check, a part to replace or a labour time.
''' stampaTagliandi hands these rows to the host program for printing.
''' </summary>
Public Class P_TagliandiTV_2
    Implements INotifyPropertyChanged

    Private _descrizione As String = ""
    Private _opRef As String = ""
    Private _gruppi As List(Of Integer?) = Nothing

    ''' <summary>
    ''' opRef is the operation the row belongs to; gruppi the generic articles (GA) of its parts,
    ''' Nothing for a row without parts.
    ''' </summary>
    Public Sub New(ByVal descrizionePass As String, ByVal opRefPass As String, ByVal gruppiPass As List(Of Integer?))
        _descrizione = descrizionePass
        _opRef = opRefPass
        _gruppi = gruppiPass
    End Sub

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
    Public Property opRef() As String
        Get
            Return Me._opRef
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._opRef, value) Then
                Me._opRef = value
                OnPropertyChanged("opRef")
            End If
        End Set
    End Property
    Public Property gruppi() As List(Of Integer?)
        Get
            Return Me._gruppi
        End Get
        Set(ByVal value As List(Of Integer?))
            If Not Object.Equals(Me._gruppi, value) Then
                Me._gruppi = value
                OnPropertyChanged("gruppi")
            End If
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
