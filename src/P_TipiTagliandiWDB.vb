Imports System.Collections.ObjectModel

''' <summary>
''' The schedule types of one kind shown in a list of PopTagliandi.
''' </summary>
Public Class P_TipiTagliandiWDB

    Private _TipiTagliandiList As ObservableCollection(Of P_TipoTagliandiWDB)
    Public ReadOnly Property TipiTagliandiList() As ObservableCollection(Of P_TipoTagliandiWDB)
        Get
            Return _TipiTagliandiList
        End Get
    End Property

    Public Sub New()
        _TipiTagliandiList = New ObservableCollection(Of P_TipoTagliandiWDB)
    End Sub

    ''' <summary>
    ''' Replaces the list with the given types, in their order.
    ''' </summary>
    Public Sub addData(ByVal l As List(Of P_TipoTagliandiWDB))
        _TipiTagliandiList.Clear()
        For Each t As P_TipoTagliandiWDB In l
            _TipiTagliandiList.Add(t)
        Next
    End Sub

End Class
