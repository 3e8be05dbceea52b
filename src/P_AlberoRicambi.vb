Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' One node of the parts tree (tvCatRicambi). The instance bound in the XAML is the root: its
''' AlberoRicambiList holds the first level under the chosen main group. A leaf has no list
''' (Nothing), which is how the tree's selection handler knows to load its articles.
''' </summary>
Public Class P_AlberoRicambi : Implements INotifyPropertyChanged

    Public Sub New()
        _AlberoRicambiList = New ObservableCollection(Of P_AlberoRicambi)
    End Sub

    ''' <summary>
    ''' Builds the node and, from the same flat list, all the nodes below it.
    ''' </summary>
    Private Sub New(nodo As A4LinkedChildNodesAllLinkingTargetD, nodi As List(Of A4LinkedChildNodesAllLinkingTargetD))
        _AssemblyGroupName = nodo.AssemblyGroupName
        _AssemblyGroupNodeId = nodo.AssemblyGroupNodeId
        Dim figli As List(Of P_AlberoRicambi) = figliDi(nodo.AssemblyGroupNodeId, nodi)
        If figli.Count > 0 Then _AlberoRicambiList = New ObservableCollection(Of P_AlberoRicambi)(figli)
    End Sub

    Private _AssemblyGroupName As String = String.Empty
    Private _AssemblyGroupNodeId As Long = 0
    Private _AlberoRicambiList As ObservableCollection(Of P_AlberoRicambi) = Nothing
    Private _isSelected As Boolean = False

    Public ReadOnly Property AssemblyGroupName As String
        Get
            Return _AssemblyGroupName
        End Get
    End Property

    Public ReadOnly Property AssemblyGroupNodeId As Long
        Get
            Return _AssemblyGroupNodeId
        End Get
    End Property

    Public ReadOnly Property AlberoRicambiList As ObservableCollection(Of P_AlberoRicambi)
        Get
            Return _AlberoRicambiList
        End Get
    End Property

    ''' <summary>
    ''' Bound to the tree item's selection, so setting it False lets the same leaf be chosen again.
    ''' </summary>
    Public Property isSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_isSelected, value) Then
                _isSelected = value
                OnPropertyChanged("isSelected")
            End If
        End Set
    End Property

    Public Sub SvuotaColllection()
        _AlberoRicambiList.Clear()
    End Sub

    ''' <summary>
    ''' Shows the tree under node id. figli is the catalogue's flat list of the nodes below it and oe
    ''' the original-equipment nodes; a node found in both (same node and parent) is kept once.
    ''' </summary>
    Public Sub AddData(id As Long, figli As List(Of A4LinkedChildNodesAllLinkingTargetD), oe As List(Of A4LinkedChildNodesAllLinkingTargetD))
        Dim nodi As List(Of A4LinkedChildNodesAllLinkingTargetD) = figli.Union(oe, New comparerA4LinkedChildNodesAllLinkingTargetD).ToList
        ' A new list, so its view starts on the first node: tvCatRicambi_SelectedItemChanged acts only
        ' when the current position is not before the first.
        _AlberoRicambiList = New ObservableCollection(Of P_AlberoRicambi)(figliDi(id, nodi))
        OnPropertyChanged("AlberoRicambiList")
    End Sub

    ''' <summary>
    ''' The nodes whose parent is id, sorted by name, each with its own subtree.
    ''' </summary>
    Private Shared Function figliDi(id As Long, nodi As List(Of A4LinkedChildNodesAllLinkingTargetD)) As List(Of P_AlberoRicambi)
        Return (From n In nodi Where n.ParentNodeId = id Order By n.AssemblyGroupName Select New P_AlberoRicambi(n, nodi)).ToList
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
