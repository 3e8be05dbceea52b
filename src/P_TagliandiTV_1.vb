Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports net.telvodorsrl.ServiceScheduled

''' <summary>
''' The details of the schedule node chosen in tvTagliandi1/2: its checks or its parts, shown in
''' tvTagliandi3, and its labour time, shown in gTagliandiTempario (whose DataContext this is). Each
''' addData replaces the rows.
''' </summary>
Public Class P_TagliandiTV_1
    Implements INotifyPropertyChanged

    Private _TagliandiTVList As ObservableCollection(Of P_TagliandiTV_2)
    Public ReadOnly Property TagliandiTVList() As ObservableCollection(Of P_TagliandiTV_2)
        Get
            Return _TagliandiTVList
        End Get
    End Property

    Private _tempo As String = ""
    Private _descrizioneTempo As String = ""
    Private _carrelloAbilitato As Boolean = True

    ''' <summary>
    ''' The oils the repair service gives for the node whose parts are shown.
    ''' </summary>
    Public Property oli As AutoDataOilInformations() = Nothing

    Public Sub New()
        _TagliandiTVList = New ObservableCollection(Of P_TagliandiTV_2)
    End Sub

    ''' <summary>
    ''' The standard time of the operation as the service gives it; empty when it has none.
    ''' </summary>
    Public ReadOnly Property tempo() As String
        Get
            Return _tempo
        End Get
    End Property
    Public ReadOnly Property descrizioneTempo() As String
        Get
            Return _descrizioneTempo
        End Get
    End Property
    Public ReadOnly Property haTempario() As Boolean
        Get
            Return _tempo <> ""
        End Get
    End Property
    ''' <summary>
    ''' False once the labour time is in the cart.
    ''' </summary>
    Public Property carrelloAbilitato() As Boolean
        Get
            Return _carrelloAbilitato
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_carrelloAbilitato, value) Then
                _carrelloAbilitato = value
                OnPropertyChanged("carrelloAbilitato")
            End If
        End Set
    End Property

    Public Sub SvuotaColllection()
        _TagliandiTVList.Clear()
        impostaTempo("", "")
    End Sub

    ''' <summary>
    ''' The checks: each group of ata (a control type) followed by the checks of atd that carry its
    ''' Opref. Returns "" when there is at least one row, otherwise the message for the user.
    ''' </summary>
    Public Function addDataControlli(ByVal atd() As AutoDataScheduledChildNode, ByVal ata() As AutoDataScheduledChildNode) As String
        SvuotaColllection()
        For Each g As AutoDataScheduledChildNode In ata
            _TagliandiTVList.Add(New P_TagliandiTV_2(g.OpText, g.Opref, Nothing))
            For Each c As AutoDataScheduledChildNode In atd.Where(Function(f) f.Opref = g.Opref)
                _TagliandiTVList.Add(New P_TagliandiTV_2(c.OpText, c.Opref, Nothing))
            Next
        Next
        Return If(_TagliandiTVList.Count > 0, "", "Nessun risultato trovato!")
    End Function

    ''' <summary>
    ''' The parts from the catalogue: one row per control and check ({control, check}), with the
    ''' generic articles of its parts. Catalogue data carry no labour time.
    ''' </summary>
    Public Sub addDataRicambiWDB(ByVal d As Dictionary(Of String(), List(Of Integer?)), ByVal carIdPass As String)
        SvuotaColllection()
        For Each kv As KeyValuePair(Of String(), List(Of Integer?)) In d
            _TagliandiTVList.Add(New P_TagliandiTV_2(kv.Key(0) & " - " & kv.Key(1), "", kv.Value))
        Next
    End Sub

    ''' <summary>
    ''' The labour time of the operation desc; tempo "" means it has none.
    ''' </summary>
    Public Sub addDataRicambiTempario(ByVal tempoPass As String, ByVal desc As String)
        impostaTempo(tempoPass, desc)
    End Sub

    ''' <summary>
    ''' The parts from the repair service, with its oils and the generic articles (g) their articles
    ''' are looked for in. The labour time set just before by addDataRicambiTempario stays.
    ''' </summary>
    Public Sub addDataRicambi(ByVal l As List(Of net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledChildNode), ByVal oliPass() As AutoDataOilInformations, ByVal g As List(Of Integer?))
        _TagliandiTVList.Clear()
        oli = oliPass
        For Each n As net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledChildNode In l
            _TagliandiTVList.Add(New P_TagliandiTV_2(n.OpText, n.OperationSeq, g))
        Next
    End Sub

    ''' <summary>
    ''' The labour times of the vehicle: each group of the service tree (its title) followed by its
    ''' operations that have a standard time, as "operation - time". Returns "" when there is at
    ''' least one operation, otherwise the message for the user.
    ''' </summary>
    Public Function addDataTempari(ByVal m As net.telvodorsrl.ServiceScheduledTree.SCTreeXMLNodes) As String
        SvuotaColllection()
        Dim iOperazioni As Integer = 0
        For Each t As net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledOperationsTypes In m.ScheduledNodeByOperationTypes
            For Each h As net.telvodorsrl.ServiceScheduledTree.AutoDataScheduleDescriptionNode In t.ScheduledDescriptionHeader
                Dim lConTempo = h.ScheduledParentNodes.Where(Function(p) p.StdTime > 0).ToList
                If lConTempo.Count > 0 Then
                    _TagliandiTVList.Add(New P_TagliandiTV_2(h.Title, "", Nothing))
                    For Each p As net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledParentNode In lConTempo
                        _TagliandiTVList.Add(New P_TagliandiTV_2(p.Description & " - " & CStr(p.StdTime), p.OperationSeq, Nothing))
                        iOperazioni += 1
                    Next
                End If
            Next
        Next
        Return If(iOperazioni > 0, "", "Nessun risultato trovato!")
    End Function

    Private Sub impostaTempo(ByVal tempoPass As String, ByVal desc As String)
        _tempo = tempoPass
        _descrizioneTempo = desc
        carrelloAbilitato = True
        OnPropertyChanged("tempo")
        OnPropertyChanged("descrizioneTempo")
        OnPropertyChanged("haTempario")
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
