' Loads the assembly-group nodes linked to the selected vehicle into _fullSearchParts and provides
' predicates that match a brand or a model against the current selection. The loader appends to
' the list without clearing it first.
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports A4Library

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits System.Windows.Window

#Region "Ricerca Full Paths"
    ' Carica tutti i nodi collegati al veicolo selezionato
    Private Sub LoadFullSeachParts()
        Dim carId As Long
        ' If sCarID is not a valid Long, nothing is requested and the list stays unchanged.
        If Long.TryParse(sCarID, carId) Then
            Dim ParamIn As New ParamLinkedChildNodesAllLink
            ParamIn.LinkingTargetId = carId
            ParamIn.ChildNodes = True
            ParamIn.LinkingTargetType = clCarType.LinkedTargetType
            ParamIn.ParentNodeId = 0
            CF.setExternalIP()
            Dim nodi As List(Of A4LinkedChildNodesAllLinkingTarget) = tds.GetLinkedChildNodesAllLinkingTarget2(ParamIn)
            For Each item As A4LinkedChildNodesAllLinkingTarget In nodi
                ' Each pattern keeps only the node's name, its id and its parent id.
                _fullSearchParts.Add(New A4ChildNodesPattern With {.AssemblyGroupName = item.AssemblyGroupName, .AssemblyGroupNodeId = item.AssemblyGroupNodeId, .ParentNodeId = item.ParentNodeId})
            Next
            Debug.WriteLine("GetLinkedChildNodesAllLinkingTarget2.Counet = " & _fullSearchParts.Count)
        End If
    End Sub
#End Region

#Region "Marche e Modelli"
    Private Function FiltroMarca(p As P_MarcaBase) As Boolean
        Return p.nomeMarca = sManuName
    End Function

    Private Function FiltroModello(p As P_ModelloItem) As Boolean
        ' Both the id and the name must match, so a model with the right id but another name is
        ' rejected.
        Return p.ModId = sModId AndAlso p.Modello = sModName
    End Function
#End Region

End Class
