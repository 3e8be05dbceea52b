Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

    ''' <summary>
    ''' The cart: the articles chosen in articoli and ricercaArt and the free rows. The cart tab shows
    ''' it (RicambiCarrelloList, totale); a host prints it through stampaCarrello.
    ''' </summary>
    Public ReadOnly Property carrello As New P_RicambiCarrello

#Region "Articoli"
    ''' <summary>
    ''' Loads the articles of the chosen parts group into articoli and opens their tab. a is the chosen
    ''' leaf of tvCatRicambi, or the tree's root (node 0) when the group of lbPartsMain is loaded
    ''' directly: then the group is lAssemblyGroupNodeId. The articles come from the catalogue, or in
    ''' originals mode from the vehicle's original-equipment tree (m.e): there the vehicle's id is its
    ''' Eurotax national code, which P_Ricambi.AddData takes for the original-equipment parts. x and y
    ''' are not used.
    ''' </summary>
    Private Sub valorizzaArticoli(ByVal a As P_AlberoRicambi, ByVal m As P_MainParts, ByVal x As Object, ByVal y As Object)
        lAssemblyGroupNodeIdTree = If(a.AssemblyGroupNodeId > 0, a.AssemblyGroupNodeId, lAssemblyGroupNodeId)
        Dim l As New List(Of A4GenericArticlesByManufacturer6D)
        If Not isSoloOriginali Then
            ' The catalogue's articles of the group for the vehicle.
            Dim pa As New A4Library.ParamGenericArticlesByManufacturer6
            pa.LinkingTargetId = sCarID
            pa.LinkingTargetType = clCarType.LinkedTargetType
            pa.AssemblyGroupNodeId = lAssemblyGroupNodeIdTree
            Call CF.setExternalIP()
            l.AddRange(From g In tds.GetGenericArticlesByManufacturer6(pa) Select New A4GenericArticlesByManufacturer6D(g))
        ElseIf m.e IsNot Nothing Then
            ' The chosen node and every node below it.
            Dim nodi As New List(Of Long) From {lAssemblyGroupNodeIdTree}
            Dim i As Integer = 0
            Do While i < nodi.Count
                Dim padre As Long = nodi(i)
                nodi.AddRange(From n In m.e.TreeNodes Where n.ParentNodeId = padre Select n.NodeId)
                i += 1
            Loop
            l.AddRange((From n In m.e.TreeNodes Where n.GenericArticle > 0 AndAlso nodi.Contains(n.NodeId)
                        Select New A4GenericArticlesByManufacturer6D With {.GenericArticleId = n.GenericArticle, .ArticleNormName = n.Description, .BrandName = sManuName}).Distinct(New comparerA4GenericArticlesByManufacturer6D))
        End If
        Dim p As P_Ricambi = articoli.ricambi
        p.RicambiList.Clear()
        ' AddData needs at least one article.
        Dim enc() As net.telvodorsrl.functions.EurotaxNationalCodes = Nothing
        If isSoloOriginali Then enc = {New net.telvodorsrl.functions.EurotaxNationalCodes With {.NationalVehicleCode = sCarID}}
        If l.Count > 0 Then p.AddData(l, sCarID, sManuID, sManuName, enc)
        If p.RicambiList.Count = 0 Then
            MessageBox.Show("Nessun articolo trovato!", CP_Const.sNomeApp)
        Else
            tiArticoli.Visibility = Visibility.Visible
            tcPrinc.SelectedItem = tiArticoli
        End If
    End Sub

    ''' <summary>
    ''' A catalogue article opened in articoli with only its blank row: the catalogue's articles of its
    ''' brand and generic article for the vehicle replace that row, with the article's labour time,
    ''' and those already in the cart are marked.
    ''' </summary>
    Private Sub caricaRigheArticolo(ByVal item As P_RicambiItem) Handles articoli.articoloAperto
        Me.Cursor = CP_Const.curClock
        Try
            Dim pa As New A4Library.ParamArticlesByGenericArticleBrand6
            pa.LinkingTargetId = sCarID
            pa.LinkingTargetType = clCarType.LinkedTargetType
            pa.GenericArticleId = item.GenericArticleId
            pa.BrandNo = CLng(item.BrandNo)
            Call CF.setExternalIP()
            Dim righe As List(Of P_RicambiDettaglio) = (From a In tds.GetArticlesByGenericArticleBrand6(pa) Select rigaArticolo(a, item.tempario)).ToList
            item.RicambiItemListCB = New ObservableCollection(Of P_RicambiDettaglio)(righe)
            item.RicambiItemList.Clear()
            For Each d As P_RicambiDettaglio In righe.OrderBy(Function(r) r.articleName).ThenBy(Function(r) r.articleNumber)
                item.RicambiItemList.Add(d)
            Next
            controllaSeInCarrelloTV()
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' One catalogue article as a detail row: its traffic light from its state (CP_Const.articleStates,
    ''' none for a state not listed there), its criteria one "name = value" per line.
    ''' </summary>
    Private Shared Function rigaArticolo(ByVal a As A4Library.A4Articles6, ByVal tempario As String) As P_RicambiDettaglio
        Dim semaforo As String = If(CP_Const.articleStates.ContainsKey(a.ArticleState), CP_Const.articleStates(a.ArticleState), "")
        Dim criteri As String = ""
        If a.Criteria IsNot Nothing Then criteri = String.Join(Environment.NewLine, From c In a.Criteria Select c.CriteriaName & " = " & c.CriteriaValue)
        Return New P_RicambiDettaglio(a.ArticleStateName, semaforo, a.Image, criteri, a.Price, tempario, a.ArticleName, 0, 0, a.ArticleNumber, "")
    End Function

    ''' <summary>
    ''' The binoculars of an article row: its comparatives, the articles with the same code, through
    ''' the search by code of tab 6.
    ''' </summary>
    Private Sub apriWinBinocolo(ByVal item As P_RicambiItem, ByVal dettaglio As P_RicambiDettaglio)
        tCercaParts.Text = dettaglio.articleNumber
        tcPrinc.SelectedIndex = 6
        cercaParts()
    End Sub

    ''' <summary>
    ''' The lens of an article row: its picture in PopImmagine, which can print it.
    ''' </summary>
    Private Sub apriWinLente(ByVal item As P_RicambiItem, ByVal dettaglio As P_RicambiDettaglio)
        If dettaglio.immagine = "" Then
            MessageBox.Show("Immagine non disponibile!", CP_Const.sNomeApp)
            Return
        End If
        Dim w As New PopImmagine(dettaglio.immagine)
        w.Owner = Me
        GridPrincipale.Opacity = 0.5
        w.ShowDialog()
        GridPrincipale.Opacity = 1
    End Sub

    ''' <summary>
    ''' The cart button of an article row: PopCarrello asks the quantity, then the article goes into
    ''' the cart and into CF.SelectedSpareParts (key brand name and article number), and its button
    ''' is turned off.
    ''' </summary>
    Private Sub valorizzaCarrello(ByVal item As P_RicambiItem, ByVal dettaglio As P_RicambiDettaglio)
        Dim pc As New PopCarrello(dettaglio.articleNumber, dettaglio.articleName, item.BrandName, dettaglio.prezzo)
        pc.Owner = Me
        GridPrincipale.Opacity = 0.5
        If pc.ShowDialog() Then
            carrello.AddData(New P_RicambiCarrelloItem(item.BrandName, dettaglio.articleNumber, dettaglio.articleName, pc.quantita, dettaglio.prezzo, dettaglio.tempario))
            CF.SelectedSpareParts(item.BrandName & dettaglio.articleNumber) = New SelectedSparePart(dettaglio.articleNumber, item.BrandName)
            dettaglio.carrelloAbilitato = False
        End If
        GridPrincipale.Opacity = 1
    End Sub

    Private Sub controllaSeInCarrelloTV()
        segnaCarrello(articoli.ricambi)
    End Sub

    Private Sub controllaSeInCarrelloDG()
        segnaCarrello(ricercaArt.ricambi)
    End Sub

    ''' <summary>
    ''' The cart button of each row of p is on unless the row is in the cart (the key of
    ''' P_Ricambi.RefreshData) or has no code; the cart may have been emptied since the rows were
    ''' marked.
    ''' </summary>
    Private Shared Sub segnaCarrello(ByVal p As P_Ricambi)
        For Each r As P_RicambiItem In p.RicambiList
            For Each d As P_RicambiDettaglio In r.RicambiItemList
                d.carrelloAbilitato = d.articleNumber <> "" AndAlso Not CF.IsSparePartSelected(r.BrandName & d.articleNumber)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The cart button of a schedule's labour time is off while the cart holds a row without code
    ''' whose description is that of the labour time.
    ''' </summary>
    Private Sub controllaSeInCarrelloTA(ByVal w As P_TagliandiTV_1)
        w.carrelloAbilitato = Not carrello.RicambiCarrelloList.Any(Function(r) r.codice = "" AndAlso r.descrizione = w.descrizioneTempo)
    End Sub
#End Region

#Region "Carrello"
    ''' <summary>
    ''' A quantity typed in a row of the cart tab. The boxes of the cart popups raise the same event
    ''' and have no cart row behind them.
    ''' </summary>
    Private Sub aggiornaCarrelloQuantita(ByVal s As String, ByVal source As TextBox)
        Dim r As P_RicambiCarrelloItem = TryCast(source.DataContext, P_RicambiCarrelloItem)
        If r Is Nothing Then Return
        Dim q As Double = 0
        Double.TryParse(s, q)
        r.quantita = q
        carrello.aggiornaTotale()
    End Sub

    ''' <summary>
    ''' A labour time typed in a row of the cart tab, as aggiornaCarrelloQuantita.
    ''' </summary>
    Private Sub aggiornaCarrelloTempo(ByVal s As String, ByVal source As TextBox)
        Dim r As P_RicambiCarrelloItem = TryCast(source.DataContext, P_RicambiCarrelloItem)
        If r IsNot Nothing Then r.tempo = s
    End Sub

    ''' <summary>
    ''' Empties the cart and the chosen articles. The article controls mark their rows again when they
    ''' are shown.
    ''' </summary>
    Private Sub svuotaCarrello()
        carrello.SvuotaColllection()
        CF.SelectedSpareParts.Clear()
    End Sub

    ''' <summary>
    ''' The cart buttons of the header and of the footer open the cart tab.
    ''' </summary>
    Private Sub GoToCarrello_Click(sender As Object, e As RoutedEventArgs)
        tcPrinc.SelectedItem = tiCarrello
        e.Handled = True
    End Sub

    Private Sub GoButtonCarrello_Click(sender As Object, e As RoutedEventArgs)
        GoToCarrello_Click(sender, e)
    End Sub

    ''' <summary>
    ''' "CARRELLI RICAMBI TMP": a free row, for what the catalogue does not hold, asked in
    ''' PopCarrelloLibera, goes into the cart, which is then shown. An empty quantity is 1; the time
    ''' goes in the cart's form "h:mm 1:30", as the window shows it.
    ''' </summary>
    Private Sub BTN_ClerkPartsClient2Carrello_Click(sender As Object, e As RoutedEventArgs)
        Dim pl As New PopCarrelloLibera
        pl.Owner = Me
        GridPrincipale.Opacity = 0.5
        If pl.ShowDialog() Then
            Dim q As Double = 1
            If pl.tQuantita.Text.Trim <> "" Then Double.TryParse(pl.tQuantita.Text, q)
            Dim prezzo As Double = 0
            Double.TryParse(pl.tPrezzo.Text, prezzo)
            carrello.AddData(New P_RicambiCarrelloItem("", pl.tCodice.Text.Trim, pl.tDescrizione.Text.Trim, q, prezzo, pl.tTempoSessantesimi.Text))
        End If
        GridPrincipale.Opacity = 1
        GoToCarrello_Click(sender, e)
    End Sub

    Private Sub bStampaCarrello_Click(sender As Object, e As RoutedEventArgs) Handles bStampaCarrello.Click
        RaiseEvent stampaCarrello(carrello, sManuName, sModName, sCarName)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Hands the cart rows to the host's quote, one CP_Const.sFormatoArticolo string each: code,
    ''' brand and description, quantity, unit price, labour time. bDaConsultazione is False only in
    ''' mode 5, where the window was opened from the quote itself.
    ''' </summary>
    Private Sub bTrasformaCarrelloInPreventivo_Click(sender As Object, e As RoutedEventArgs) Handles bTrasformaCarrelloInPreventivo.Click
        Dim righe() As String = (From r In carrello.RicambiCarrelloList
                                 Select String.Format(CP_Const.sFormatoArticolo, ";", r.codice, (r.marca & " " & r.descrizione).Trim, r.quantita, r.prezzo, r.tempo)).ToArray
        RaiseEvent insRigaPreventivo(iTipoApertura <> 5, righe)
        e.Handled = True
    End Sub
#End Region

#Region "Ricerca per codice"
    Private Sub bCercaParts_Click(sender As Object, e As RoutedEventArgs) Handles bCercaParts.Click
        cercaParts()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter searches. Every key is marked handled, so that Me_KeyUp does not take the typed
    ''' characters as list jumps.
    ''' </summary>
    Private Sub tCercaParts_KeyUp(sender As Object, e As KeyEventArgs) Handles tCercaParts.KeyUp
        If CF.controllaKey(e.Key) = "invio" Then cercaParts()
        e.Handled = True
    End Sub

    Private Sub tCercaParts_GotFocus(sender As Object, e As RoutedEventArgs) Handles tCercaParts.GotFocus
        tCercaParts.SelectAll()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Leaving the code box, or the hidden box that takes the focus with a warning, hides the warning.
    ''' </summary>
    Private Sub tCercaParts_LostFocus(sender As Object, e As RoutedEventArgs) Handles tCercaParts.LostFocus, tFocusParts.LostFocus
        lAvvisiParts.Visibility = Visibility.Hidden
        e.Handled = True
    End Sub

    Private Sub bCancelParts_Click(sender As Object, e As RoutedEventArgs) Handles bCancelParts.Click
        tCercaParts.Text = ""
        ricercaArt.ricambi.RicambiList.Clear()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shows in ricercaArt the catalogue's articles whose number is the one in tCercaParts, letters and
    ''' digits only ("0 986-452" asks "0986452"), in every brand and whatever the vehicle: a row per
    ''' brand and generic article with its detail rows, built as those of caricaRigheArticolo. In
    ''' originals mode the number is an original (OE) one. A missing code or no result is told in
    ''' lAvvisiParts, as bCerca_Click does.
    ''' </summary>
    Private Sub cercaParts()
        Dim sCodice As String = soloLettereCifre(tCercaParts.Text)
        Dim trovati As New List(Of P_RicambiItem)
        If sCodice <> "" Then
            Me.Cursor = CP_Const.curClock
            Try
                Dim pa As New A4Library.ParamArticlesByNumber6
                pa.ArticleNumber = sCodice
                pa.OENumber = isSoloOriginali
                Call CF.setExternalIP()
                For Each g As IGrouping(Of String, A4Library.A4Articles6) In tds.GetArticlesByNumber6(pa).GroupBy(Function(a) a.BrandNo & "/" & a.GenericArticleId)
                    Dim a0 As A4Library.A4Articles6 = g.First
                    Dim t As New P_RicambiItem(CF.getImgPartBrand(a0.BrandNo), a0.ArticleNormName, a0.BrandName, a0.BrandNo.ToString, a0.GenericArticleId, "", isSoloOriginali)
                    t.RicambiItemList = New ObservableCollection(Of P_RicambiDettaglio)(From a In g Select d = rigaArticolo(a, "") Order By d.articleName, d.articleNumber)
                    trovati.Add(t)
                Next
            Catch ex As Exception
                MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
            End Try
            Me.Cursor = Cursors.Arrow
        End If
        ricercaArt.ricambi.RefreshData(trovati)
        If trovati.Count = 0 Then
            lAvvisiParts.Content = If(sCodice = "", "inserisci un codice articolo", "nessun risultato trovato")
            tFocusParts.Focus()
            lAvvisiParts.Visibility = Visibility.Visible
        End If
    End Sub

    Private Shared Function soloLettereCifre(ByVal s As String) As String
        Return New String(s.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray).ToUpper
    End Function
#End Region

End Class
