Imports System.Collections.ObjectModel

''' <summary>
''' The main part groups of the chosen vehicle, shown in lbPartsMain under the four tabs of
''' tcCatParts (Meccanica, Elettronica, Carrozzeria, Accessori).
''' </summary>
Public Class P_MainParts

    ''' <summary>
    ''' The same instance is only cleared and refilled, so the binding stays attached.
    ''' </summary>
    Private _MainPartsList As New ObservableCollection(Of P_MainPartsItem)
    Private _lOE As New List(Of A4LinkedChildNodesAllLinkingTargetD)
    Private _e As net.telvodorsrl.functions.A4EurotaxTree = Nothing
    ''' <summary>
    ''' The vehicle's main groups, of every tab.
    ''' </summary>
    Private _gruppi As New List(Of A4LinkedChildNodesAllLinkingTargetD)

    Public ReadOnly Property MainPartsList As ObservableCollection(Of P_MainPartsItem)
        Get
            Return _MainPartsList
        End Get
    End Property

    ''' <summary>
    ''' Originals mode only: every node of the vehicle's original-equipment tree (main groups with
    ''' ParentNodeId 0 and the parts below them). Empty otherwise.
    ''' </summary>
    Public ReadOnly Property lOE As List(Of A4LinkedChildNodesAllLinkingTargetD)
        Get
            Return _lOE
        End Get
    End Property

    ''' <summary>
    ''' Originals mode only: the vehicle's Eurotax tree that lOE is built from. Nothing otherwise.
    ''' </summary>
    Public ReadOnly Property e As net.telvodorsrl.functions.A4EurotaxTree
        Get
            Return _e
        End Get
    End Property

    ''' <summary>
    ''' Takes the main groups of a new vehicle: the catalogue's groups l, or in originals mode (where
    ''' l is empty) the top nodes of the Eurotax tree of carId. The groups come with the vehicle, so
    ''' carType is not needed. The list on screen changes only with resetAllCat or AddData.
    ''' </summary>
    Public Sub ControllaMacroCat(l As List(Of A4LinkedChildNodesAllLinkingTargetD), carType As String, carId As String)
        _gruppi.Clear()
        _lOE.Clear()
        _e = Nothing
        If Clerk_Parts_Main.isSoloOriginali Then
            _e = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxTree(carId)
            If _e IsNot Nothing Then
                For Each n As net.telvodorsrl.functions.A4EurotaxTreeNode In _e.TreeNodes
                    _lOE.Add(New A4LinkedChildNodesAllLinkingTargetD With {.AssemblyGroupNodeId = n.NodeId,
                                                                           .ParentNodeId = n.ParentNodeId,
                                                                           .AssemblyGroupName = n.Description,
                                                                           .isOE = True,
                                                                           .Mastercode = n.Mastercode})
                Next
            End If
            _gruppi.AddRange(_lOE.Where(Function(f) f.ParentNodeId = 0))
        Else
            _gruppi.AddRange(l)
        End If
    End Sub

    ''' <summary>
    ''' Shows the groups of every tab, so the list is not empty when a tab switch reloads it.
    ''' </summary>
    Public Sub resetAllCat()
        mostra(_gruppi)
    End Sub

    ''' <summary>
    ''' Shows the groups of one tab, by the tab's name. A tab with no group of its own shows them
    ''' all: tcCatParts reloads the list only while it has items, so it must not go empty.
    ''' </summary>
    Public Sub AddData(categoria As String)
        Dim gruppi As List(Of A4LinkedChildNodesAllLinkingTargetD) = _gruppi.Where(Function(g) categoriaDi(g.AssemblyGroupName) = categoria).ToList
        mostra(If(gruppi.Count > 0, gruppi, _gruppi))
    End Sub

    Private Sub mostra(gruppi As IEnumerable(Of A4LinkedChildNodesAllLinkingTargetD))
        _MainPartsList.Clear()
        For Each g As A4LinkedChildNodesAllLinkingTargetD In gruppi.OrderBy(Function(f) f.AssemblyGroupName)
            Dim img As String = immagine(g.AssemblyGroupNodeId)
            _MainPartsList.Add(New P_MainPartsItem(img, g.AssemblyGroupName, g.AssemblyGroupNodeId.ToString, img, True))
        Next
    End Sub

    ''' <summary>
    ''' The catalogue does not say which tab a group belongs to, so the group's name decides: a name
    ''' that holds the stem of a tab's name ("elettr" also matches "Impianto elettrico") goes there,
    ''' any other group goes to Meccanica.
    ''' </summary>
    Private Shared Function categoriaDi(nome As String) As String
        Dim n As String = nome.ToLower
        If n.Contains("elettr") Then Return "Elettronica"
        If n.Contains("carrozz") Then Return "Carrozzeria"
        If n.Contains("accessor") Then Return "Accessori"
        Return "Meccanica"
    End Function

    ''' <summary>
    ''' The group's picture among the tree images of CP_Resources (imgalbero/&lt;node id&gt;.png),
    ''' else the no-logo image.
    ''' </summary>
    Private Shared Function immagine(id As Long) As String
        Dim sUri As String = CP_Const.sPathImages & "imgalbero/" & id & ".png"
        If CP_Const.sImgParts IsNot Nothing AndAlso CP_Const.sImgParts.Contains(sUri) Then Return sUri
        Return CP_Const.sPathImages & "immagini/NOLOGO.png"
    End Function

End Class
