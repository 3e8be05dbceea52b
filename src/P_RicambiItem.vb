Imports System.Collections.ObjectModel

''' <summary>
''' One generic article of one brand in the article lists (uc_articoli, uc_articoli_dg): the brand
''' node with its detail rows and, when the rows differ, the criteria to filter them.
''' </summary>
Public Class P_RicambiItem

    ''' <summary>
    ''' img: the brand's logo; BrandNo is "" for original-equipment parts (isOE True), whose
    ''' brand is the vehicle's maker.
    ''' </summary>
    Public Sub New(ByVal imgPass As String, ByVal articleNormNamePass As String, ByVal brandNamePass As String, ByVal brandNoPass As String, ByVal genericArticleIdPass As Long, ByVal temparioPass As String, ByVal isOEPass As Boolean)
        img = imgPass
        ArticleNormName = articleNormNamePass
        BrandName = brandNamePass
        BrandNo = brandNoPass
        GenericArticleId = genericArticleIdPass
        tempario = temparioPass
        isOE = isOEPass
    End Sub

    Public ReadOnly Property img As String
    Public ReadOnly Property ArticleNormName As String
    Public ReadOnly Property BrandName As String
    Public ReadOnly Property BrandNo As String
    Public ReadOnly Property GenericArticleId As Long
    Public ReadOnly Property tempario As String
    Public ReadOnly Property isOE As Boolean

    ''' <summary>
    ''' The rows shown, sorted by name and number.
    ''' </summary>
    Public Property RicambiItemList As ObservableCollection(Of P_RicambiDettaglio)
    ''' <summary>
    ''' The same rows in the order the service gave them.
    ''' </summary>
    Public Property RicambiItemListCB As ObservableCollection(Of P_RicambiDettaglio)
    Public Property RicambiCriteriList As ObservableCollection(Of P_CriteriItem)
    Public Property RicambiCriteriListCB As ObservableCollection(Of P_CriteriItem)
    ''' <summary>
    ''' True when the rows have criteria to filter them by.
    ''' </summary>
    Public Property filtroVisible As Boolean = False

End Class
