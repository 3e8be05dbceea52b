' Stand-in for the maker's outside library (A4Library): the clients of its remote
' maintenance-schedule, oil and recall services and their data types. Nothing here touches the
' network: every service call answers an empty result of its declared type.

Namespace A4Library.TelvoDorServices

    Public Class AbsoluteRepairAndServices

        Public Function GetChildNodesFromServiceScheduled(carId As String, tipo As String, linkId As String) As net.telvodorsrl.ServiceScheduled.AutoDataScheduledChildNode()
            Return New net.telvodorsrl.ServiceScheduled.AutoDataScheduledChildNode() {}
        End Function

        Public Function GetRichiami(carId As String) As net.telvodorsrl.RichiamiServices.RichiamiXML
            Return New net.telvodorsrl.RichiamiServices.RichiamiXML
        End Function

        Public Function GetNodeOilInformations(carId As String, tipo As String, linkId As String) As net.telvodorsrl.ServiceScheduled.AutoDataOilInformations()
            Return New net.telvodorsrl.ServiceScheduled.AutoDataOilInformations() {}
        End Function

        ' An empty tree: no operation types.
        Public Function GetTreeNodeFormatFromServiceScheduled(carId As String, id As String) As net.telvodorsrl.ServiceScheduledTree.SCTreeXMLNodes
            Return New net.telvodorsrl.ServiceScheduledTree.SCTreeXMLNodes With {
                .ScheduledNodeByOperationTypes = New net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledOperationsTypes() {}}
        End Function
    End Class

End Namespace

Namespace net.telvodorsrl.ServiceScheduled

    Public Class AutoDataScheduledOperationsTypes
        Public Property AutodataCarID As String
        Public Property LINKID As String
        Public Property Description As String
    End Class

    Public Class AutoDataScheduledChildNode
        Public Property Opref As String
        Public Property OpText As String
    End Class

    Public Class AutoDataCarCompatibleInfo
        Public Property Description As String
        Public Property CarID As String
    End Class

    Public Class AutoDataOilInformations
        Public Property Opref As String
        Public Property OpText As String
    End Class

End Namespace

Namespace net.telvodorsrl.ServiceScheduledTree

    Public Interface IServiceScheduledNode
        Property LINKID As String
    End Interface

    Public Class SCTreeXMLNodes
        Public Property ScheduledNodeByOperationTypes As AutoDataScheduledOperationsTypes()
    End Class

    Public Class AutoDataScheduledOperationsTypes
        Public Property ScheduledDescriptionHeader As AutoDataScheduleDescriptionNode()
    End Class

    Public Class AutoDataScheduleDescriptionNode
        Public Property Title As String
        Public Property ScheduledParentNodes As AutoDataScheduledParentNode()
    End Class

    Public Class AutoDataScheduledParentNode
        Implements IServiceScheduledNode

        Public Property LINKID As String Implements IServiceScheduledNode.LINKID
        Public Property Description As String
        Public Property OperationSeq As String
        Public Property StdTime As Double
        Public Property ScheduledChildNodes As AutoDataScheduledChildNode()

        Public Property TabHasChildData As Boolean
    End Class

    Public Class AutoDataScheduledChildNode
        Public Property LINKID As String
        Public Property OperationSeq As String
        Public Property OpText As String
    End Class

End Namespace

Namespace net.telvodorsrl.RichiamiServices

    Public Class RichiamiXML
        Public Property Intervals As New List(Of Object)
    End Class

End Namespace
