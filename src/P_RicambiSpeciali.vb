Imports System.Collections.ObjectModel

''' <summary>
''' The special parts (oils) offered by PopRicambiSpeciali for one operation. The cart and the
''' operation text come with the data: the window shows the text itself, and picking a row hands
''' it to the cart through the window's carrelloOil event.
''' </summary>
Public Class P_RicambiSpeciali

    Private _RicambiSpecialiList As ObservableCollection(Of P_RicambiSpecialiItem)
    Public ReadOnly Property RicambiSpecialiList() As ObservableCollection(Of P_RicambiSpecialiItem)
        Get
            Return _RicambiSpecialiList
        End Get
    End Property

    Public Sub New()
        _RicambiSpecialiList = New ObservableCollection(Of P_RicambiSpecialiItem)
    End Sub

    ''' <summary>
    ''' The oils of the vehicle read from the catalogue, all of them.
    ''' </summary>
    Public Sub addDataWDB(ByVal l As List(Of P_RicambiSpecialiItem), ByVal rc As P_RicambiCarrello, ByVal desc As String)
        _RicambiSpecialiList.Clear()
        For Each r As P_RicambiSpecialiItem In l
            _RicambiSpecialiList.Add(r)
        Next
    End Sub

    ''' <summary>
    ''' The oils the repair service gives for the schedule node: only those of the operation opRef.
    ''' </summary>
    Public Sub addData(ByVal oi() As net.telvodorsrl.ServiceScheduled.AutoDataOilInformations, ByVal opRef As String, ByVal rc As P_RicambiCarrello, ByVal desc As String)
        _RicambiSpecialiList.Clear()
        For Each o As net.telvodorsrl.ServiceScheduled.AutoDataOilInformations In oi
            If o.Opref = opRef Then _RicambiSpecialiList.Add(New P_RicambiSpecialiItem(o.Opref, o.OpText))
        Next
    End Sub

End Class
