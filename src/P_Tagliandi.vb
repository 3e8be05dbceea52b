Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' A node of a schedule tree (tvTagliandi1/2) and, as the trees' data source, the holder of their
''' first-level nodes. desc is the text, linkId and opSeq the node's LINKID and OperationSeq in the
''' service tree. id "#" marks a catalogue schedule whose children ("Controlli", "Ricambi") are
''' added when it is first selected.
''' </summary>
Public Class P_Tagliandi
    Implements INotifyPropertyChanged

    Private _id As String = ""
    Private _desc As String = ""
    Private _linkId As String = ""
    Private _opSeq As String = ""
    Private _isSelected As Boolean = False
    Private _isExpanded As Boolean = False

    Private _TagliandiList As ObservableCollection(Of P_Tagliandi)
    Public ReadOnly Property TagliandiList() As ObservableCollection(Of P_Tagliandi)
        Get
            Return _TagliandiList
        End Get
    End Property

    Public Sub New()
        _TagliandiList = New ObservableCollection(Of P_Tagliandi)
    End Sub

    ''' <summary>
    ''' Replaces the nodes with the schedules of description header i of m. With catalogue data a
    ''' schedule that has parts comes with the "+" child node, and gets id "#"; any other schedule
    ''' takes its own text as id, as the children of a "#" schedule do.
    ''' </summary>
    Public Sub addData(ByVal m As net.telvodorsrl.ServiceScheduledTree.SCTreeXMLNodes, ByVal i As Integer)
        _TagliandiList.Clear()
        For Each p As net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledParentNode In m.ScheduledNodeByOperationTypes(0).ScheduledDescriptionHeader(i).ScheduledParentNodes
            Dim bFigli As Boolean = Clerk_Parts_Main.bTagliandiWDB AndAlso p.ScheduledChildNodes IsNot Nothing AndAlso p.ScheduledChildNodes.Length > 0
            _TagliandiList.Add(New P_Tagliandi With {.id = If(bFigli, "#", p.Description),
                                                     .desc = p.Description,
                                                     .linkId = p.LINKID,
                                                     .opSeq = p.OperationSeq})
        Next
    End Sub

    ''' <summary>
    ''' Clears the selection and collapses every node below this one.
    ''' </summary>
    Public Sub deselezionaECollassa()
        For Each t As P_Tagliandi In _TagliandiList
            t.isSelected = False
            t.isExpanded = False
            t.deselezionaECollassa()
        Next
    End Sub

    Public Property id() As String
        Get
            Return Me._id
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._id, value) Then
                Me._id = value
                OnPropertyChanged("id")
            End If
        End Set
    End Property
    Public Property desc() As String
        Get
            Return Me._desc
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._desc, value) Then
                Me._desc = value
                OnPropertyChanged("desc")
            End If
        End Set
    End Property
    Public Property linkId() As String
        Get
            Return Me._linkId
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._linkId, value) Then
                Me._linkId = value
                OnPropertyChanged("linkId")
            End If
        End Set
    End Property
    Public Property opSeq() As String
        Get
            Return Me._opSeq
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me._opSeq, value) Then
                Me._opSeq = value
                OnPropertyChanged("opSeq")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Bound two-way to the IsSelected of the node's TreeViewItem.
    ''' </summary>
    Public Property isSelected() As Boolean
        Get
            Return Me._isSelected
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(Me._isSelected, value) Then
                Me._isSelected = value
                OnPropertyChanged("isSelected")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Bound two-way to the IsExpanded of the node's TreeViewItem.
    ''' </summary>
    Public Property isExpanded() As Boolean
        Get
            Return Me._isExpanded
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(Me._isExpanded, value) Then
                Me._isExpanded = value
                OnPropertyChanged("isExpanded")
            End If
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
