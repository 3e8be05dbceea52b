' Stand-in for the maker's outside library (A4Library): the clients of its remote catalogue,
' labour-time, brand and licence services. It holds only the types and members the program uses.
' Nothing here touches the network: every service call answers an empty result of its declared
' type, and the licence calls always refuse (AddClerkUser gives False and no user,
' GetLicenceExpiration gives no days left), whatever key, setting or date is passed.

Namespace A4Library

    Public Class A4TecdocService2

        Public Shared Function AddClerkUser(user As String(), pass As String(), version As String, ByRef aui As net.telvodorsrl.AbsoluteSecurity.AbsoluteUserAuthenticated) As Boolean
            aui = Nothing
            Return False
        End Function

        Public Shared Function GetLicenceExpiration(userName As String, pw As String()) As Long
            Return 0
        End Function

        Public Shared Sub LogOutServices(registrationNo As String)
        End Sub

        Public Function GetPegasusVersionInfo() As String()
            Return New String() {}
        End Function

        Public Function GetLinkedChildNodesAllLinkingTarget2(p As ParamLinkedChildNodesAllLink) As List(Of A4LinkedChildNodesAllLinkingTarget)
            Return New List(Of A4LinkedChildNodesAllLinkingTarget)
        End Function

        Public Function GetManufacturers(p As ParamVehicleManufacturers3) As Dictionary(Of Long, String)
            Return New Dictionary(Of Long, String)
        End Function

        Public Function GetVehicleModels3(p As ParamVehicleModels3) As List(Of A4VehicleModels)
            Return New List(Of A4VehicleModels)
        End Function

        Public Function GetVehicleIdsByCriteria(p As ParamVehicleIdsByCarTypeManuIdModelIdCriteria3) As List(Of A4VehicleIdsByCarTypeManuIdModelIdCriteria3)
            Return New List(Of A4VehicleIdsByCarTypeManuIdModelIdCriteria3)
        End Function

        Public Function GetVehicleByIds3(p As ParamVehicleByIds2) As List(Of A4VehiclesByIds)
            Return New List(Of A4VehiclesByIds)
        End Function

        Public Function GetGenericArticlesByManufacturer6(p As ParamGenericArticlesByManufacturer6) As List(Of A4GenericArticlesByManufacturer6)
            Return New List(Of A4GenericArticlesByManufacturer6)
        End Function

        Public Function GetArticlesByGenericArticleBrand6(p As ParamArticlesByGenericArticleBrand6) As List(Of A4Articles6)
            Return New List(Of A4Articles6)
        End Function

        Public Function GetArticlesByNumber6(p As ParamArticlesByNumber6) As List(Of A4Articles6)
            Return New List(Of A4Articles6)
        End Function

        Public Function GetMotorsByCarTypeManuIdTerm2(p As ParamMotorsByCarTypeManuIdTerm) As List(Of A4MotorsByCarTypeManuIdTerm)
            Return New List(Of A4MotorsByCarTypeManuIdTerm)
        End Function

        Public Function GetVehicleIdsByMotor2(p As ParamVehicleIdsByMotor2) As List(Of A4VehicleIdsByMotor2)
            Return New List(Of A4VehicleIdsByMotor2)
        End Function

        Public Shared Function GetPartsEurotaxRepairTimes(p As A4EurotaxRepairTimesParams) As A4PartsEurotaxRepairTime()
            Return New A4PartsEurotaxRepairTime() {}
        End Function
    End Class

    Public Class ParamLinkedChildNodesAllLink
        Public Property LinkingTargetId As Long
        Public Property ChildNodes As Boolean
        Public Property LinkingTargetType As String
        Public Property ParentNodeId As Long
    End Class

    Public Class A4LinkedChildNodesAllLinkingTarget
        Public Property AssemblyGroupName As String
        Public Property AssemblyGroupNodeId As Long
        Public Property ParentNodeId As Long
        Public Property HasChilds As Boolean
    End Class

    Public Class A4ChildNodesPattern
        Public Property AssemblyGroupName As String
        Public Property AssemblyGroupNodeId As Long
        Public Property ParentNodeId As Long
    End Class

    Public Class A4GenericArticlesByManufacturer6
        Public Property GenericArticleId As Long
        Public Property ArticleNormName As String
        Public Property BrandName As String
        Public Property BrandNo As Long
    End Class

    Public Class A4EurotaxRepairTimesParams
        Public Property GenericArticles As String()
        Public Property IkeCodes As net.telvodorsrl.functions.EurotaxNationalCodes()
    End Class

    ' One row of GetPartsEurotaxRepairTimes.
    Public Class A4PartsEurotaxRepairTime
        Public Property ImportStart As String
        Public Property ImportEnd As String
        Public Property RepairTime As String
        Public Property TypeDescription As String
        Public Property GenericArticle As String
        Public Property Grouptext As String
        Public Property Mastercode As String
        Public Property Mastertext As String
        Public Property Partnumber As String
        Public Property Price As String
        Public Property Side As String
        Public Property SubGrouptext As String
        Public Property TypeCode As String
        Public Property Principal As String
    End Class

    Public Class ParamVehicleManufacturers3
        Public Property LinkingTargetType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property EvalFavor As Boolean
        Public Property FavouredList As Integer
    End Class

    Public Class ParamVehicleModels3
        Public Property LinkingTargetType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property EvalFavor As Boolean
        Public Property FavouredList As Integer
        Public Property ManuId As Long
    End Class

    Public Class A4VehicleModels
        Public Property ModelId As Long
        Public Property ModelName As String
    End Class

    Public Class ParamVehicleIdsByCarTypeManuIdModelIdCriteria3
        Public Property LinkedTargetType As String
        Public Property manuId As Long
        Public Property modId As Long
    End Class

    Public Class A4VehicleIdsByCarTypeManuIdModelIdCriteria3
        Public Property carId As Long
    End Class

    Public Class ParamVehicleByIds2
        Public Property CarIds As Integer?()
        Public Property Axles As Boolean
        Public Property Cabs As Boolean
        Public Property CountryGroupFlag As Boolean
        Public Property CountryUserSetting As String
        Public Property MotorCodes As Boolean
        Public Property SecondaryTypes As Boolean
        Public Property VehicleDetails2 As Boolean
        Public Property VehicleTerms As Boolean
        Public Property Wheelbases As Boolean
    End Class

    Public Class A4VehiclesByIds
        Public Property CarId As Long
        Public Property VehicleDetails As A4VehicleDetails
        Public Property VehicleDetails2 As A4VehicleDetails2
        Public Property MotorCodes As String()
    End Class

    ' Type of A4VehiclesByIds.VehicleDetails.
    Public Class A4VehicleDetails
        Public Property ManuId As Long
        Public Property ModId As Long
    End Class

    ' Type of A4VehiclesByIds.VehicleDetails2; years of construction are yyyyMM numbers.
    Public Class A4VehicleDetails2
        Public Property ManuName As String
        Public Property ModelName As String
        Public Property TypeName As String
        Public Property YearOfConstructionFrom As Integer
        Public Property YearOfConstructionTo As Integer
        Public Property PowerHP As Integer
        Public Property PowerKW As Integer
        Public Property CylinderCapacityCcm As Integer
        Public Property Cylinder As Integer
        Public Property Valves As Integer
        Public Property ConstructionType As String
        Public Property ImpulsionType As String
        Public Property BrakeSystem As String
        Public Property MotorType As String
        Public Property FuelType As String
        Public Property FuelTypeProcess As String
        Public Property TypeNumber As Long
    End Class

    Public Class ParamGenericArticlesByManufacturer6
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property AssemblyGroupNodeId As Long
    End Class

    ' The articles of one brand and generic article for a vehicle.
    Public Class ParamArticlesByGenericArticleBrand6
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property GenericArticleId As Long
        Public Property BrandNo As Long
    End Class

    ' The articles whose number is ArticleNumber, in every brand; OENumber: an original (OE) number.
    Public Class ParamArticlesByNumber6
        Public Property ArticleNumber As String
        Public Property OENumber As Boolean
    End Class

    ' One article of GetArticlesByGenericArticleBrand6 and GetArticlesByNumber6. Price as the service
    ' writes it; ArticleState is a code of the program's CP_Const.articleStates.
    Public Class A4Articles6
        Public Property GenericArticleId As Long
        Public Property ArticleNormName As String
        Public Property BrandName As String
        Public Property BrandNo As Long
        Public Property ArticleNumber As String
        Public Property ArticleName As String
        Public Property Price As String
        Public Property Image As String
        Public Property ArticleState As Long
        Public Property ArticleStateName As String
        Public Property Criteria As A4ArticleCriteria()
    End Class

    Public Class A4ArticleCriteria
        Public Property CriteriaName As String
        Public Property CriteriaValue As String
    End Class

    Public Class ParamMotorsByCarTypeManuIdTerm
        Public Property CarType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property ManuId As Long
        Public Property MotorCode As String
        Public Property SearchExact As Boolean
    End Class

    Public Class A4MotorsByCarTypeManuIdTerm
        Public Property MotorId As Long
        Public Property ManuText As String
        Public Property MotorCode As String
        Public Property CylinderCapacity As Double
        Public Property PowerKW As Double
        Public Property PowerHP As Double
        Public Property Cylinder As Double
    End Class

    Public Class ParamVehicleIdsByMotor2
        Public Property CarType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property MotorId As Long
    End Class

    Public Class A4VehicleIdsByMotor2
        Public Property CarId As Long
    End Class

End Namespace

Namespace A4Library.Originals.Eurotax

    Public Class EurotaxFunctions

        Public Shared Function GetEurotaxBrands() As net.telvodorsrl.functions.A4EurotaxBrand()
            Return New net.telvodorsrl.functions.A4EurotaxBrand() {}
        End Function

        Public Shared Function GetEurotaxModels(p As ParamEurotaxModels) As net.telvodorsrl.functions.A4EurotaxModel()
            Return New net.telvodorsrl.functions.A4EurotaxModel() {}
        End Function

        Public Shared Function GetEurotaxModelTypesByMakeModels(p As ParamEurotaxByMakeAndModel) As net.telvodorsrl.functions.A4EurotaxModelType()
            Return New net.telvodorsrl.functions.A4EurotaxModelType() {}
        End Function

        Public Shared Function GetEurotaxTree(nationalVehicleCode As String) As net.telvodorsrl.functions.A4EurotaxTree
            Return New net.telvodorsrl.functions.A4EurotaxTree
        End Function

        Public Shared Function GetGAListFromWDBCode(s As String) As net.telvodorsrl.functions.A4WdbCrossGA()
            Return New net.telvodorsrl.functions.A4WdbCrossGA() {}
        End Function
    End Class

    Public Class ParamEurotaxModels
        Public Property MakeCode As String
    End Class

    Public Class ParamEurotaxByMakeAndModel
        Public Property MakeCode As String
        Public Property ModelCode As String
    End Class

End Namespace

Namespace net.telvodorsrl.functions

    Public Class EurotaxNationalCodes
        Public Property NationalVehicleCode As String
    End Class

    Public Class A4EurotaxBrand
        Public Property MakeCode As String
        Public Property MakeDescription As String
    End Class

    Public Class A4EurotaxModel
        Public Property ModelCode As String
        Public Property ModelDescription As String
        Public Property ManufacturerCode As String
    End Class

    Public Class A4EurotaxModelType
        Public Property TypeDescription As String
        Public Property Body As String
        Public Property NationalVehicleCode As String
        Public Property PowerKw As Double
        Public Property PowerHp As Double
        Public Property Capacity As Double
        Public Property TechnicalCapacity As String
        Public Property CatalyticConverter As String
        Public Property FuelType As String
        Public Property DateFrom As Date
        Public Property DateTo As Date
    End Class

    Public Class A4EurotaxTree
        Public Property TreeNodes As New List(Of A4EurotaxTreeNode)
    End Class

    Public Class A4EurotaxTreeNode
        Public Property NodeId As Long
        Public Property ParentNodeId As Long
        Public Property Description As String
        Public Property GenericArticle As Long
        Public Property Mastercode As String
    End Class

    Public Class A4WdbCrossGA
        Public Property WDBCode As String
        Public Property GA As Long
    End Class

    Public Class A4PartsEurotaxByTecdoc
        Public Property GenericArticle As String
        Public Property Grouptext As String
        Public Property Mastercode As String
        Public Property Mastertext As String
        Public Property Partnumber As String
        Public Property Price As String
        Public Property Side As String
        Public Property SubGrouptext As String
    End Class

    Public Class AbsoluteFunctions
        Public Function GetAbsoluteBrands() As AbsoluteBrandInfo()
            Return New AbsoluteBrandInfo() {}
        End Function
    End Class

    Public Class AbsoluteBrandInfo
        Public Property Id As String
    End Class

End Namespace

Namespace net.telvodorsrl.AbsoluteSecurity

    ' The licence calls never give one out (see A4TecdocService2.AddClerkUser).
    Public Class AbsoluteUserAuthenticated
        Public Property RemoveUser As Boolean
        Public Property AsconautoOnly As Boolean
        Public Property OEOnly As Boolean
        Public Property RegistrationNo As String
    End Class

End Namespace
