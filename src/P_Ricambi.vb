' Keeps the observable list of spare-part entries that the UI binds to, and fills it in two ways.
' RefreshData replaces the list with items the caller supplies, after turning off the cart flag on
' every detail row that the CF helper reports as already selected. AddData clears the list and
' sends the distinct generic article IDs of the manufacturer articles, with the code array, to the
' repair-times lookup. It merges and disambiguates the returned part rows into one item per
' generic article, each with filter criteria, and then appends one placeholder item per
' manufacturer article unless only originals are requested. AddData and the trova predicate share
' the field _GenericArticleIdToFind, so that field must be set right before each List.Find call
' that uses trova.
Imports System.Windows

Public Class P_Ricambi


    ''' <summary>
    ''' Backing store for RicambiList. This class only clears it and appends to it, and never
    ''' reassigns it, so anything bound to the property keeps receiving the collection-changed
    ''' notifications.
    ''' </summary>
    Private _RicambiList As New ObjectModel.ObservableCollection(Of Clerk_Parts.P_RicambiItem)
    Public ReadOnly Property RicambiList As System.Collections.ObjectModel.ObservableCollection(Of Clerk_Parts.P_RicambiItem)
        Get
            Return _RicambiList
        End Get
    End Property
    ''' <summary>
    ''' Search key read by trova. AddData writes it just before each l.Find(AddressOf trova),
    ''' because a Predicate delegate cannot take an extra argument.
    ''' </summary>
    Dim _GenericArticleIdToFind As Long = 0
    ''' <summary>
    ''' Swaps the whole displayed list for RicambiListPass. Before the swap it marks detail rows
    ''' whose part is already selected, so they show with the cart disabled.
    ''' </summary>
    Public Sub RefreshData(ByVal RicambiListPass As List(Of P_RicambiItem))
        ' When nothing is selected, the marking pass is skipped and the items keep their
        ' carrelloAbilitato values unchanged.
        If CF.SelectedSpareParts IsNot Nothing AndAlso CF.SelectedSpareParts.Count > 0 Then
            For Each rParts As P_RicambiItem In RicambiListPass
                If rParts.RicambiItemList IsNot Nothing AndAlso rParts.RicambiItemList.Count > 0 Then
                    For Each ric In rParts.RicambiItemList
                        ' The selection key is the brand name followed directly by the article
                        ' number, so brand "AB" with article "123" is looked up as "AB123".
                        If CF.IsSparePartSelected(rParts.BrandName & ric.articleNumber) Then
                            ric.carrelloAbilitato = False
                        End If
                    Next
                End If
            Next
        End If
        ' Takes a snapshot of the incoming items first; the displayed collection is then rebuilt
        ' from that snapshot, one Add at a time.
        Dim l As New List(Of P_RicambiItem)
        l.AddRange(RicambiListPass)
        ' ObservableCollection.Clear raises a single Reset notification, and each following Add
        ' raises its own Add notification.
        _RicambiList.Clear()
        For Each i In l
            _RicambiList.Add(i)
        Next
    End Sub
    ''' <summary>
    ''' Builds the displayed list from manufacturer articles l and the codes in enc. The item
    ''' heading uses sManuID for the brand image and sManuName as the brand name. When enc is empty
    ''' or Nothing, only the placeholder section at the end runs. Any exception ends the method with
    ''' a message box.
    ''' </summary>
    Public Sub AddData(ByVal l As List(Of A4GenericArticlesByManufacturer6D), ByVal sCarId As String, ByVal sManuID As String, ByVal sManuName As String, ByVal enc() As net.telvodorsrl.functions.EurotaxNationalCodes)
        Try
            ' The list is emptied up front, so if an exception occurs later, the user sees only
            ' the items added before the failure.
            _RicambiList.Clear()
            ' The inner join keeps only articles whose BrandNo appears in CP_Const.ourBrands, in
            ' the order of ourBrands; a brand listed twice there would yield its articles twice.
            Dim orderedBrands = From n In CP_Const.ourBrands Join a In l On n Equals a.BrandNo Select a
            Dim newList As New List(Of A4GenericArticlesByManufacturer6D)
            ' If none of the articles belong to those brands, newList falls back to every article
            ' in l. Count() runs the join query once here, and AddRange runs it again.
            If orderedBrands.Count() = 0 Then
                newList.AddRange(l)
            Else
                newList.AddRange(orderedBrands)
            End If
            ' The grouping runs over the full list l, not over newList. That way the lookup covers
            ' every generic article, and later l.Find always finds the article behind each ID.
            Dim groupedArticles = l.GroupBy(Function(a) a.GenericArticleId, Function(a)
                                                                                Return a
                                                                            End Function, Function(k, a)
                                                                                              Return New With {.k = k, .Group = a}
                                                                                          End Function)
            ' IDs holds each distinct GenericArticleId once, in order of first appearance in l;
            ' the service receives them as strings.
            Dim IDs As IEnumerable(Of Long) = (From f In groupedArticles Select f.k)
            Dim IDS_String As IEnumerable(Of String) = (From a In IDs Select s = a.ToString)
            If enc IsNot Nothing AndAlso enc.Length > 0 Then
                Dim ricambiEurotechList As New List(Of A4PartsEurotaxByTecdocD)
                Dim ricambiEurotechListFull As New List(Of A4PartsEurotaxByTecdocD)
                Dim ricambiEurotechList_ordered As New List(Of A4PartsEurotaxByTecdocD)

                Dim o As New A4Library.A4EurotaxRepairTimesParams
                o.GenericArticles = IDS_String.ToArray()
                o.IkeCodes = enc

                ' Returns part rows, each carrying a generic article, group texts, part number,
                ' price, repair time, side, type data and a principal flag.
                Dim rEurotechTempi = A4Library.A4TecdocService2.GetPartsEurotaxRepairTimes(o)

                If rEurotechTempi IsNot Nothing AndAlso rEurotechTempi.Length > 0 Then
                    For Each rEuroTempi In rEurotechTempi
                        Dim parts As New A4PartsEurotaxByTecdocD
                        ' Import start and end are read as text whose first four characters are
                        ' the year and characters 5–6 the month, trimmed, with Nothing treated as
                        ' empty.
                        Dim sDataInizio As String = (If(rEuroTempi.ImportStart Is Nothing, "", rEuroTempi.ImportStart.Trim()))
                        Dim sDataFine As String = (If(rEuroTempi.ImportEnd Is Nothing, "", rEuroTempi.ImportEnd.Trim()))
                        Dim sDataString As String = ""
                        ' For example, start "201503" becomes the text "01/03/2015", which CDate
                        ' parses with the current culture. An empty start leaves the Date at its
                        ' default value.
                        Dim dDataInizio As Date = If(sDataInizio = "", Nothing, CDate(String.Format("01/{0}/{1}", sDataInizio.Substring(4, 2), sDataInizio.Substring(0, 4))))
                        If sDataFine = "" Then
                            ' With no end date, the period is the start month alone in "MMM yy"
                            ' form (month abbreviation and two-digit year), or empty when there is
                            ' no start either. With an end date it becomes "start - end".
                            sDataString = If(sDataInizio = "", "", dDataInizio.ToString("MMM yy"))
                        Else
                            Dim dDataFine As Date = String.Format("01/{0}/{1}", sDataFine.Substring(4, 2), sDataFine.Substring(0, 4))
                            sDataString = String.Format("{0} - {1}", dDataInizio.ToString("MMM yy"), dDataFine.ToString("MMM yy"))
                        End If
                        Dim s As String = rEuroTempi.RepairTime
                        ' The repair time is read as two hour digits, a separator and two minute
                        ' digits. For example, "02:45" becomes "h:mm 2:45": CInt drops the leading
                        ' zero of the hour, and "h:mm " is kept as literal text.
                        s = String.Format("h:mm {0}:{1}", CInt(s.Substring(0, 2)).ToString(), s.Substring(3, 2))
                        parts.allestimento_OE = rEuroTempi.TypeDescription
                        parts.GenericArticle = rEuroTempi.GenericArticle
                        parts.Grouptext = rEuroTempi.Grouptext.Trim()
                        parts.Mastercode = rEuroTempi.Mastercode
                        parts.Mastertext = rEuroTempi.Mastertext.Trim()
                        parts.Partnumber = rEuroTempi.Partnumber.Trim()
                        parts.periodo_produzione_OE = sDataString
                        parts.Price = rEuroTempi.Price
                        parts.Side = rEuroTempi.Side
                        parts.SubGrouptext = rEuroTempi.SubGrouptext.Trim()
                        parts.tempario = s
                        parts.type_code_OE = rEuroTempi.TypeCode
                        ' The principal flag is converted with Convert.ToBoolean. Later, when
                        ' several generic articles compete, only rows with this flag survive.
                        parts.principale = Convert.ToBoolean(rEuroTempi.Principal)
                        ricambiEurotechListFull.Add(parts)
                    Next

                    'RAGGRUPPO PER LATO E TOLGO I DUPLICATI
                    Dim ricambiEurotechList_group = From t In ricambiEurotechListFull Group t By t.Grouptext, t.Mastertext, t.SubGrouptext, t.Partnumber Into Group Select Grouptext, Mastertext, SubGrouptext, Partnumber
                    ' Each distinct group/master/subgroup/part-number combination collects every
                    ' side it was reported for, so a part fitted on several sides ends up as one
                    ' entry instead of one per side.
                    For Each artG In ricambiEurotechList_group
                        Dim sGruppo As String = artG.Grouptext
                        Dim sMaster As String = artG.Mastertext
                        Dim sSottogruppo As String = artG.SubGrouptext
                        Dim sPartnumber As String = artG.Partnumber
                        Dim sSide As String = ""
                        ' The sides are de-duplicated and sorted, so the merged text does not
                        ' depend on the order in which the service returned the rows.
                        Dim vvSide = From t In ricambiEurotechListFull Where t.Grouptext = sGruppo AndAlso t.Mastertext = sMaster AndAlso t.SubGrouptext = sSottogruppo AndAlso t.Partnumber = sPartnumber Order By t.Side Select t.Side Distinct
                        If vvSide IsNot Nothing AndAlso vvSide.Count > 0 Then
                            If vvSide.Count = 1 Then
                                sSide = vvSide(0)
                            Else
                                ' Two or more sides are joined with " / ", and the trailing
                                ' separator is then removed; for example, "Destra" and "Sinistra"
                                ' give "Destra / Sinistra".
                                For Each SS In vvSide
                                    sSide += (SS) & " / "
                                Next
                                sSide = sSide.Remove(sSide.LastIndexOf(" / "), 3)
                            End If
                        End If
                        ' Every full row of the combination gets the merged side. This makes rows
                        ' that differed only by side identical for the slot grouping below.
                        Dim vvFulls = From t In ricambiEurotechListFull Where t.Grouptext = sGruppo AndAlso t.Mastertext = sMaster AndAlso t.SubGrouptext = sSottogruppo AndAlso t.Partnumber = sPartnumber Select t
                        For Each rrr In vvFulls
                            rrr.Side = sSide
                        Next
                    Next
                    ' ricambiEurotechList_ordered holds the same row objects as the full list,
                    ' including the merged sides just written.
                    For Each xx In ricambiEurotechListFull
                        ricambiEurotechList_ordered.Add(xx)
                    Next
                    ' A slot is a group/master/side/subgroup combination, so each slot stands for
                    ' one position on the vehicle that can be served by one or more part
                    ' candidates.
                    Dim ricambiEurotechList_groupLato = From t In ricambiEurotechList_ordered Group t By t.Grouptext, t.Mastertext, t.Side, t.SubGrouptext Into Group Select Grouptext, Mastertext, Side, SubGrouptext
                    For Each artG In ricambiEurotechList_groupLato
                        Dim sGruppo As String = artG.Grouptext
                        Dim sMaster As String = artG.Mastertext
                        Dim sLato As String = artG.Side
                        Dim sSottogruppo As String = artG.SubGrouptext
                        Dim vvArticoli = From t In ricambiEurotechList_ordered Where t.Grouptext = sGruppo AndAlso t.Mastertext = sMaster AndAlso t.Side = sLato AndAlso t.SubGrouptext = sSottogruppo Select t
                        ' Rows of the slot that agree on part number, price and repair time
                        ' collapse into one candidate. Their generic article is the greatest of
                        ' the values, compared as strings.
                        Dim ricambiEurotechList_groupNoDoubles = From t In vvArticoli Group t By t.Grouptext, t.Mastertext, t.Partnumber, t.Price, t.tempario, t.Side, t.SubGrouptext Into Group Select Grouptext, Mastertext, Partnumber, Price, tempario, Side, SubGrouptext, GenericArticle = Group.Max(Function(g)
                                                                                                                                                                                                                                                                                                          Return g.GenericArticle
                                                                                                                                                                                                                                                                                                      End Function)
                        ' With a single candidate there is nothing to tell apart, so the candidate
                        ' is kept without production period or trim, and mostra_info_aggiuntive
                        ' stays unset.
                        If ricambiEurotechList_groupNoDoubles.Count = 1 Then
                            Dim rIn As New A4PartsEurotaxByTecdocD()
                            rIn.Grouptext = ricambiEurotechList_groupNoDoubles(0).Grouptext
                            rIn.Mastertext = ricambiEurotechList_groupNoDoubles(0).Mastertext
                            rIn.Partnumber = ricambiEurotechList_groupNoDoubles(0).Partnumber
                            rIn.Price = ricambiEurotechList_groupNoDoubles(0).Price
                            rIn.tempario = ricambiEurotechList_groupNoDoubles(0).tempario
                            rIn.Side = ricambiEurotechList_groupNoDoubles(0).Side
                            rIn.SubGrouptext = ricambiEurotechList_groupNoDoubles(0).SubGrouptext
                            rIn.GenericArticle = ricambiEurotechList_groupNoDoubles(0).GenericArticle
                            ricambiEurotechList.Add(rIn)
                        Else
                            ' Several candidates compete for the slot. The code first tries to
                            ' tell them apart by production period, then by trim
                            ' (allestimento_OE), and keeps whichever attempt leaves fewer
                            ' candidates it could not tell apart.
                            Dim reset As Boolean = False
                            Dim totProntiConAllestimento As Integer = 0
                            Dim totProntiSenzaAllestimento As Integer = 0
                            ' Lists each candidate's production periods. Grouping also on
                            ' Mastercode can list the same period twice for a candidate, which
                            ' does not change the uniqueness test below.
                            Dim ricambiEurotechList_groupPeriodo = From t In vvArticoli Group t By t.Grouptext, t.Mastercode, t.Mastertext, t.Partnumber, t.Price, t.tempario, t.Side, t.SubGrouptext, t.periodo_produzione_OE Into Group Select Partnumber, Price, tempario, periodo_produzione_OE
                            Dim ricambiEurotechListAllestimenti As New List(Of A4PartsEurotaxByTecdocD)
                            For Each gp In ricambiEurotechList_groupNoDoubles
                                Dim sPart As String = gp.Partnumber
                                Dim sPrezzo As String = gp.Price
                                Dim sTempo As String = gp.tempario
                                Dim vv2 = From t In ricambiEurotechList_groupPeriodo Where t.Partnumber = sPart AndAlso t.Price = sPrezzo AndAlso t.tempario = sTempo Select t
                                Dim bTrovato As Boolean = False
                                For Each iv In vv2
                                    Dim sPeriodo As String = iv.periodo_produzione_OE
                                    ' A period identifies the candidate only if no other candidate
                                    ' of the slot shares it. The first such period is attached and
                                    ' the search stops.
                                    Dim vv3 = From t In ricambiEurotechList_groupPeriodo Where t.periodo_produzione_OE = sPeriodo AndAlso Not (t.Partnumber = sPart AndAlso t.Price = sPrezzo AndAlso t.tempario = sTempo) Select t
                                    If vv3 Is Nothing OrElse vv3.Count = 0 Then
                                        Dim pItem As New A4PartsEurotaxByTecdocD
                                        pItem.Grouptext = gp.Grouptext
                                        pItem.Mastertext = gp.Mastertext
                                        pItem.Partnumber = gp.Partnumber
                                        pItem.Price = gp.Price
                                        pItem.tempario = gp.tempario
                                        pItem.Side = gp.Side
                                        pItem.SubGrouptext = gp.SubGrouptext
                                        pItem.GenericArticle = gp.GenericArticle
                                        pItem.periodo_produzione_OE = iv.periodo_produzione_OE
                                        pItem.mostra_info_aggiuntive = True
                                        ricambiEurotechListAllestimenti.Add(pItem)
                                        bTrovato = True
                                        Exit For
                                    End If
                                Next
                                ' When every period of the candidate is shared, its first period
                                ' is attached anyway and the candidate counts as one that the
                                ' periods could not tell apart.
                                If Not bTrovato Then
                                    Dim pItem As New A4PartsEurotaxByTecdocD
                                    pItem.Grouptext = gp.Grouptext
                                    pItem.Mastertext = gp.Mastertext
                                    pItem.Partnumber = gp.Partnumber
                                    pItem.Price = gp.Price
                                    pItem.tempario = gp.tempario
                                    pItem.Side = gp.Side
                                    pItem.SubGrouptext = gp.SubGrouptext
                                    pItem.GenericArticle = gp.GenericArticle
                                    pItem.periodo_produzione_OE = vv2(0).periodo_produzione_OE
                                    pItem.mostra_info_aggiuntive = True
                                    ricambiEurotechListAllestimenti.Add(pItem)
                                    totProntiConAllestimento += 1
                                End If
                            Next
                            Dim ricambiEurotechListPronti2 As New List(Of A4PartsEurotaxByTecdocD)
                            ' If every candidate got a unique period, the period list is used and
                            ' reset skips the trim pass and the comparison below.
                            If totProntiConAllestimento = 0 Then
                                ricambiEurotechList.AddRange(ricambiEurotechListAllestimenti)
                                reset = True
                            Else
                                ' Same test as above, applied to trim text instead of period, with
                                ' its own counter of candidates that could not be told apart.
                                Dim ricambiEurotechList_groupAllest = From t In vvArticoli Group t By t.Grouptext, t.Mastercode, t.Mastertext, t.Partnumber, t.Price, t.tempario, t.Side, t.SubGrouptext, t.allestimento_OE Into Group Select Partnumber, Price, tempario, allestimento_OE
                                For Each gp In ricambiEurotechList_groupNoDoubles
                                    Dim sPart As String = gp.Partnumber
                                    Dim sPrezzo As String = gp.Price
                                    Dim sTempo As String = gp.tempario
                                    Dim vv2 = From t In ricambiEurotechList_groupAllest Where t.Partnumber = sPart AndAlso t.Price = sPrezzo AndAlso t.tempario = sTempo Select t
                                    Dim bTrovato As Boolean = False
                                    For Each iv In vv2
                                        Dim sAllestimento As String = iv.allestimento_OE
                                        Dim vv3 = From t In ricambiEurotechList_groupAllest Where t.allestimento_OE = sAllestimento AndAlso Not (t.Partnumber = sPart AndAlso t.Price = sPrezzo AndAlso t.tempario = sTempo) Select t
                                        If vv3 Is Nothing OrElse vv3.Count = 0 Then
                                            Dim pItem As New A4PartsEurotaxByTecdocD
                                            pItem.Grouptext = gp.Grouptext
                                            pItem.Mastertext = gp.Mastertext
                                            pItem.Partnumber = gp.Partnumber
                                            pItem.Price = gp.Price
                                            pItem.tempario = gp.tempario
                                            pItem.Side = gp.Side
                                            pItem.SubGrouptext = gp.SubGrouptext
                                            pItem.GenericArticle = gp.GenericArticle
                                            pItem.allestimento_OE = iv.allestimento_OE
                                            pItem.mostra_info_aggiuntive = True
                                            ricambiEurotechListPronti2.Add(pItem)
                                            bTrovato = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bTrovato Then
                                        Dim pItem As New A4PartsEurotaxByTecdocD
                                        pItem.Grouptext = gp.Grouptext
                                        pItem.Mastertext = gp.Mastertext
                                        pItem.Partnumber = gp.Partnumber
                                        pItem.Price = gp.Price
                                        pItem.tempario = gp.tempario
                                        pItem.Side = gp.Side
                                        pItem.SubGrouptext = gp.SubGrouptext
                                        pItem.GenericArticle = gp.GenericArticle
                                        pItem.allestimento_OE = vv2(0).allestimento_OE
                                        pItem.mostra_info_aggiuntive = True
                                        ricambiEurotechListPronti2.Add(pItem)
                                        totProntiSenzaAllestimento += 1
                                    End If
                                Next
                            End If
                            ' If trims separate every candidate, the trim list wins. Otherwise the
                            ' list with fewer candidates left untold apart is used. For example,
                            ' with 2 period failures and 1 trim failure the trim list wins; on a
                            ' tie the period list is kept.
                            If reset = False AndAlso totProntiSenzaAllestimento = 0 Then
                                ricambiEurotechList.AddRange(ricambiEurotechListPronti2)
                            Else
                                If reset = False Then
                                    If totProntiConAllestimento > totProntiSenzaAllestimento Then
                                        ricambiEurotechList.AddRange(ricambiEurotechListPronti2)
                                    Else
                                        ricambiEurotechList.AddRange(ricambiEurotechListAllestimenti)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    Dim lAll As New List(Of String())
                    ' Joins the original rows back to the chosen candidates on the seven
                    ' descriptive fields. This recovers each chosen row's principal flag and real
                    ' generic article.
                    Dim ricambiEurotechList_Pronto = From t1 In ricambiEurotechList_ordered Join t2 In ricambiEurotechList On t1.Grouptext Equals t2.Grouptext And t1.Mastertext Equals t2.Mastertext And t1.Partnumber Equals t2.Partnumber And t1.Price Equals t2.Price And t1.tempario Equals t2.tempario And t1.Side Equals t2.Side And t1.SubGrouptext Equals t2.SubGrouptext Select t1
                    ' Max over Boolean values is True if at least one row of the
                    ' repair-time/generic-article pair is principal.
                    Dim ricambiEurotechList_Pronto_generic = From t In ricambiEurotechList_Pronto Group t By t.tempario, t.GenericArticle Into Group Select tempario, GenericArticle, principale = Group.Max(Function(g)
                                                                                                                                                                                                          Return g.principale
                                                                                                                                                                                                      End Function)
                    If ricambiEurotechList_Pronto_generic IsNot Nothing AndAlso ricambiEurotechList_Pronto_generic.Count > 0 Then
                        ' A single pair is used even if it is not principal. With several pairs,
                        ' only the principal ones are kept, and if none is principal, no repair
                        ' time is assigned.
                        If ricambiEurotechList_Pronto_generic.Count = 1 Then
                            Dim partNum As String() = {ricambiEurotechList_Pronto_generic(0).GenericArticle, ricambiEurotechList_Pronto_generic(0).tempario}
                            lAll.Add(partNum)
                        Else
                            For Each xM In ricambiEurotechList_Pronto_generic
                                If xM.principale Then
                                    Dim partNum As String() = {xM.GenericArticle, xM.tempario}
                                    lAll.Add(partNum)
                                End If
                            Next
                        End If
                    End If
                    ' Copies the first matching repair time onto the manufacturer articles.
                    ' Because the IDs are compared as text, article 1234 matches the entry "1234".
                    For Each item In newList
                        Dim lGenericArticleId As Long = item.GenericArticleId
                        Dim sr = From d In lAll Where d(0) = lGenericArticleId.ToString Select d
                        If sr IsNot Nothing AndAlso sr.Count > 0 Then
                            item.tempario = sr(0)(1)
                        End If
                    Next
                    Dim ricambiEurotech As A4PartsEurotaxByTecdocD() = ricambiEurotechList.ToArray
                    Dim ricambiListAction As New List(Of P_RicambiItem)
                    ' DizionarioGlobale maps each generic article ID to its criteria, which are
                    ' keyed by criterion name, then by value, and hold a width.
                    Dim DizionarioGlobale As New Dictionary(Of Long, Dictionary(Of String, Dictionary(Of String, Double)))
                    If ricambiEurotech IsNot Nothing Then
                        If ricambiEurotech.Length > 0 Then
                            ' Only generic article IDs that have at least one chosen candidate
                            ' produce an item. IDs without one are left to the placeholder
                            ' section.
                            For Each genericArt In IDs
                                Dim sGenericArt As String = genericArt.ToString
                                Dim rr = From a In ricambiEurotech Where a.GenericArticle.Trim() = sGenericArt Select a
                                If rr IsNot Nothing AndAlso rr.Count > 0 Then
                                    Dim gg As New ObjectModel.ObservableCollection(Of Clerk_Parts.P_RicambiDettaglio)
                                    Dim dettagli As New List(Of P_RicambiDettaglio) 'Lista ordinata
                                    Dim dettagliSimple As New List(Of P_RicambiDettaglio) 'Lista non ordinata (verrà ordinata)
                                    Dim gg_simpleCM As New ObjectModel.ObservableCollection(Of Clerk_Parts.P_RicambiDettaglio)
                                    ' The criteria for one generic article are gathered from every
                                    ' detail row, so the filter later offers every value that
                                    ' occurs across its parts.
                                    Dim Criteri As New Dictionary(Of String, Dictionary(Of String, Double))
                                    For Each art In rr
                                        Dim descrizioneCriteri As String = ""
                                        Dim sCriterioNome As String = ""
                                        Dim sCriterioValore As String = ""
                                        sCriterioNome = "Gruppo"
                                        sCriterioValore = art.Grouptext.Trim()
                                        If sCriterioValore <> "" Then
                                            ' Each value is registered together with the width
                                            ' that CF.getWidthOfString returns for it at size 10;
                                            ' that width later sizes the filter controls.
                                            CF.aggiungiCriterio(sCriterioNome, sCriterioValore, CF.getWidthOfString(sCriterioValore, 10), Criteri, False)
                                            descrizioneCriteri = descrizioneCriteri + String.Format("{0} = {1}{2}", sCriterioNome, sCriterioValore, System.Environment.NewLine)
                                        End If
                                        sCriterioNome = "Sottogruppo"
                                        sCriterioValore = art.SubGrouptext.Trim()
                                        If sCriterioValore <> "" Then
                                            CF.aggiungiCriterio(sCriterioNome, sCriterioValore, CF.getWidthOfString(sCriterioValore, 10), Criteri, False)
                                            descrizioneCriteri = descrizioneCriteri + String.Format("{0} = {1}{2}", sCriterioNome, sCriterioValore, System.Environment.NewLine)
                                        End If
                                        sCriterioNome = "Lato montaggio"
                                        sCriterioValore = art.Side.Trim()
                                        ' The side "Centro" adds no filter criterion and no
                                        ' description line.
                                        If sCriterioValore <> "" AndAlso sCriterioValore <> "Centro" Then
                                            CF.aggiungiCriterio(sCriterioNome, sCriterioValore, CF.getWidthOfString(sCriterioValore, 10), Criteri, False)
                                            descrizioneCriteri = descrizioneCriteri + String.Format("{0} = {1}{2}", sCriterioNome, sCriterioValore, System.Environment.NewLine)
                                        End If
                                        ' Trim and period appear only on candidates that had to be
                                        ' told apart, which is when mostra_info_aggiuntive was
                                        ' set.
                                        If art.mostra_info_aggiuntive Then
                                            If art.allestimento_OE <> "" Then
                                                sCriterioNome = "Allestimento"
                                                sCriterioValore = art.allestimento_OE.Trim()
                                                If sCriterioValore <> "" Then
                                                    CF.aggiungiCriterio(sCriterioNome, sCriterioValore, CF.getWidthOfString(sCriterioValore, 10), Criteri, False)
                                                    descrizioneCriteri = descrizioneCriteri + String.Format("{0} = {1}{2}", sCriterioNome, sCriterioValore, System.Environment.NewLine)
                                                End If
                                            End If
                                            If art.periodo_produzione_OE <> "" Then
                                                sCriterioNome = "Periodo di produzione"
                                                sCriterioValore = art.periodo_produzione_OE.Trim()
                                                If sCriterioValore <> "" Then
                                                    CF.aggiungiCriterio(sCriterioNome, sCriterioValore, CF.getWidthOfString(sCriterioValore, 10), Criteri, False)
                                                    descrizioneCriteri = descrizioneCriteri + String.Format("{0} = {1}{2}", sCriterioNome, sCriterioValore, System.Environment.NewLine)
                                                End If
                                            End If
                                        End If
                                        ' Removes the trailing newline left by the last "Name =
                                        ' Value" line.
                                        descrizioneCriteri = descrizioneCriteri.Trim()

                                        ' Every detail row is created as available, with the green
                                        ' status image, the criteria description, price, repair
                                        ' time, master text and part number.
                                        Dim riga As New P_RicambiDettaglio("Disponibile", "pack://application:,,,/CP_Resources;component/Immagini/sem_verde.png",
                                           "", descrizioneCriteri, art.Price, art.tempario, art.Mastertext.Trim(), 0, 0, art.Partnumber.Trim(), "")
                                        dettagliSimple.Add(riga)
                                        gg_simpleCM.Add(riga)

                                    Next

                                    ' The combo-box list keeps the rows in arrival order, while
                                    ' the main list is sorted by articleName and then
                                    ' articleNumber.
                                    dettagli.AddRange((From r In dettagliSimple Select r Order By r.articleName, r.articleNumber))
                                    For Each d In dettagli
                                        gg.Add(d)
                                    Next

                                    ' Must run before l.Find, because trova compares each article
                                    ' with this field. Every ID came from l, so Find returns an
                                    ' article.
                                    _GenericArticleIdToFind = genericArt
                                    Dim art1 As A4GenericArticlesByManufacturer6D
                                    art1 = l.Find(AddressOf trova)
                                    ' The brand image comes from one of two CF helpers depending
                                    ' on Clerk_Parts_Main.isSoloOriginali. The item takes its name
                                    ' and repair time from the manufacturer article found above,
                                    ' and True is passed as the last argument.
                                    Dim ricAction As New P_RicambiItem(If(Clerk_Parts_Main.isSoloOriginali, CF.getImgBrandWithReturnAI(sManuID, ""), CF.getImgBrandWithReturn(sManuID, "")), art1.ArticleNormName, sManuName, "", genericArt, art1.tempario, True)
                                    ricAction.RicambiItemList = gg
                                    ricAction.RicambiItemListCB = gg_simpleCM
                                    ' Each ID occurs only once in IDs, so Dictionary.Add never
                                    ' sees a duplicate key here.
                                    DizionarioGlobale.Add(genericArt, Criteri)
                                    ricambiListAction.Add(ricAction)
                                End If
                            Next
                        End If
                    End If
                    If ricambiListAction.Count > 0 Then
                        ' Every item here carries sManuName as its brand, so in practice they are
                        ' ordered by generic article ID.
                        Dim ricambiListActionOrdered = From a In ricambiListAction Select a Order By a.BrandName, a.GenericArticleId
                        For Each r In ricambiListActionOrdered
                            Dim CriteriaNow = DizionarioGlobale(r.GenericArticleId)
                            ' The collected criteria are first narrowed by CF.soloCriteriUtili and
                            ' then extended by CF.aggiungiStandard for the item; only the result
                            ' is shown.
                            Dim CriteriaUseful = CF.soloCriteriUtili(CriteriaNow, r)
                            Dim CriteriaUsefulNow = CF.aggiungiStandard(CriteriaUseful, r)
                            Dim myMaxForEachPart As New List(Of Double)
                            For Each cr In CriteriaUsefulNow
                                For Each vc In cr.Value
                                    myMaxForEachPart.Add(vc.Value)
                                Next
                            Next
                            ' An item with no remaining criteria is still added, but without a
                            ' criteria list and with its filter left hidden.
                            If myMaxForEachPart.Count > 0 Then
                                Dim dizionarioRicambio As New System.Collections.ObjectModel.ObservableCollection(Of P_CriteriItem)
                                Dim dizionarioRicambio_SimpleWithALong As New System.Collections.ObjectModel.ObservableCollection(Of P_CriteriItem)
                                ' Every filter of the item uses the widest value width plus 105;
                                ' for example, a widest value of 80 gives 185.
                                Dim largetot As Double = myMaxForEachPart.Max() + 105

                                For Each cr In CriteriaUsefulNow
                                    Dim criteriValori As New System.Collections.ObjectModel.ObservableCollection(Of P_CriteriItemValore)
                                    ' Each criterion's value list starts with the entry "- - -",
                                    ' followed by its values in dictionary order.
                                    criteriValori.Add(New P_CriteriItemValore("- - -", cr.Key))
                                    For Each v In cr.Value
                                        criteriValori.Add(New P_CriteriItemValore(v.Key, cr.Key))
                                    Next
                                    ' The same P_CriteriItem instance goes into both collections,
                                    ' so a change made through one is visible through the other.
                                    Dim criteriItemNew As New P_CriteriItem(cr.Key, criteriValori, largetot)
                                    dizionarioRicambio.Add(criteriItemNew)
                                    dizionarioRicambio_SimpleWithALong.Add(criteriItemNew)
                                Next

                                r.RicambiCriteriList = dizionarioRicambio
                                r.RicambiCriteriListCB = dizionarioRicambio_SimpleWithALong
                                r.filtroVisible = True
                            End If
                            _RicambiList.Add(r)
                        Next
                    End If
                End If
            End If
            ' Placeholder items for the manufacturer articles are added only when originals alone
            ' are not requested. They come after the items built above.
            If Clerk_Parts_Main.isSoloOriginali = False Then
                Dim ord As System.Linq.IOrderedEnumerable(Of A4GenericArticlesByManufacturer6D) = From c In newList Order By c.BrandName, c.GenericArticleId
                ' Checks only the first article of the sorted list. If its BrandNo is zero or
                ' negative, no placeholder is added at all.
                If ord.Any AndAlso ord.ElementAtOrDefault(0).BrandNo > 0 Then
                    For Each c In ord
                        Dim rr As New ObjectModel.ObservableCollection(Of Clerk_Parts.P_RicambiDettaglio)
                        Dim rr_simpleCM As New ObjectModel.ObservableCollection(Of Clerk_Parts.P_RicambiDettaglio)
                        ' Each placeholder carries a single empty detail row in both detail lists.
                        rr.Add(New Clerk_Parts.P_RicambiDettaglio)
                        rr_simpleCM.Add(New Clerk_Parts.P_RicambiDettaglio)
                        ' Built from the article's brand image, name, brand, brand number as text,
                        ' generic article ID and repair time, with False as the last argument.
                        Dim r As New P_RicambiItem(CF.getImgPartBrand(c.BrandNo), c.ArticleNormName, c.BrandName, c.BrandNo.ToString, c.GenericArticleId, c.tempario, False)
                        r.RicambiItemList = rr
                        r.RicambiItemListCB = rr_simpleCM
                        _RicambiList.Add(r)
                    Next
                End If

            End If
        Catch ex As Exception
            ' Any exception in AddData, including those from the service call and the date or time
            ' parsing, ends up here as a generic message box.
            MessageBox.Show("Servizio temporaneamente non disponibile, contattare l'assistenza tecnica!", CP_Const.sNomeApp)
        End Try
    End Sub
    ''' <summary>
    ''' Predicate for List.Find that matches an article whose GenericArticleId equals
    ''' _GenericArticleIdToFind.
    ''' </summary>
    Private Function trova(ByVal a As A4GenericArticlesByManufacturer6D) As Boolean
        If a.GenericArticleId = _GenericArticleIdToFind Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
