Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

    ''' <summary>
    ''' The recalls of the vehicle, built from rx by ripristinaRichiami; the recall page (tiRichiami)
    ''' shows them.
    ''' </summary>
    Dim lRichiami As New ObservableCollection(Of P_Richiami)

#Region "Tagliandi"
    ''' <summary>
    ''' The maintenance schedules of the vehicle: the schedule types are chosen in PopTagliandi, then
    ''' ValorizzaTagliandiPrimoStep fills the trees. Only a click on the tab's header starts it.
    ''' </summary>
    Private Sub tcTagliandi_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles tcTagliandi.PreviewMouseDown
        If Not tiRicercaTagliandi.IsMouseOver Then Return
        e.Handled = True
        tcTagliandi.SelectedItem = tiRicercaTagliandi
        tcTempari.SelectedItem = tiTempariHidden
        tcRichiami.SelectedItem = tiRichiamiHidden
        If scegliTipiTagliandi() Then ValorizzaTagliandiPrimoStep(sTipoTagliandi)
    End Sub

    ''' <summary>
    ''' Finds the catalogue car of the vehicle (asked in PopClerkParts when there are several) and its
    ''' schedule types, lets the user pick them in PopTagliandi when a kind has more than one, and
    ''' fills tipiTagliandi (one entry per type chosen, PTG first, then TGE) and sTipoTagliandi (the
    ''' first one). False when there is no vehicle, car or type, or the choice is cancelled.
    ''' </summary>
    Private Function scegliTipiTagliandi() As Boolean
        If nessunVeicolo() Then Return False
        Dim bOk As Boolean = False
        Dim bAnnullato As Boolean = False
        Try
            Cursor = curClock
            xeCars = XElement.Parse(ClassCrypt.APICall($"ktype/{sCarID_Speciale}/cars.ado")).Descendants(XName.Get("row"))
            Dim carId As String = ""
            If xeCars.Count = 1 Then
                carId = xeCars.First.@ID
            ElseIf xeCars.Count > 1 Then
                Cursor = Cursors.Arrow
                Dim frm As New PopClerkParts(xeCars, False)
                frm.Owner = Me
                GridPrincipale.Opacity = 0.5
                If frm.ShowDialog().GetValueOrDefault Then carId = frm.autodataCarId Else bAnnullato = True
                GridPrincipale.Opacity = 1
            End If

            If carId <> "" Then
                Cursor = curClock
                ' Each row of the car's schedule document belongs to one schedule type (MODELLO) of
                ' a kind (TIPO).
                Dim lTipi As List(Of P_TipoTagliandiWDB) = (From r In XElement.Parse(ClassCrypt.APICall($"car/{carId}/doctag.ado")).Descendants(XName.Get("row"))
                                                           Select tipo = r.@TIPO, id = r.@MODELLO Distinct).
                                                           Select(Function(t) New P_TipoTagliandiWDB(t.tipo, t.id)).ToList
                Cursor = Cursors.Arrow
                Dim pt As New PopTagliandi(lTipi)
                pt.Owner = Me
                ' PopTagliandi takes a kind with one type by itself: it is shown only when a kind
                ' has more than one.
                If lTipi.GroupBy(Function(f) f.tipo).Any(Function(g) g.Count > 1 AndAlso (g.Key = "PTG" OrElse g.Key = "TGE")) Then
                    bAnnullato = Not pt.ShowDialog().GetValueOrDefault
                Else
                    pt.Close()
                End If
                If Not bAnnullato Then
                    Dim lTt As New List(Of net.telvodorsrl.ServiceScheduled.AutoDataScheduledOperationsTypes)
                    If pt.id01 <> "" Then lTt.Add(New net.telvodorsrl.ServiceScheduled.AutoDataScheduledOperationsTypes With {.AutodataCarID = carId, .LINKID = pt.id01, .Description = "PTG"})
                    If pt.id02 <> "" Then lTt.Add(New net.telvodorsrl.ServiceScheduled.AutoDataScheduledOperationsTypes With {.AutodataCarID = carId, .LINKID = pt.id02, .Description = "TGE"})
                    If lTt.Count > 0 Then
                        tipiTagliandi = lTt.ToArray
                        sTipoTagliandi = tipiTagliandi(0).LINKID
                        bOk = True
                    End If
                End If
            End If
            Cursor = Cursors.Arrow
            If Not bOk AndAlso Not bAnnullato Then MessageBox.Show("Nessun tagliando trovato per questo veicolo!", sNomeApp)
        Catch ex As Exception
        End Try
        Cursor = Cursors.Arrow
        Return bOk
    End Function

    ''' <summary>
    ''' With no vehicle chosen, shows the warning in the schedule panel and gives its focus box the
    ''' focus, so that a key hides the warning again.
    ''' </summary>
    Private Function nessunVeicolo() As Boolean
        If sCarID_Speciale <> "" Then Return False
        lAvvisiTagliandi.Visibility = Visibility.Visible
        tFocusTagliandi.Focus()
        Return True
    End Function

    Private Sub tFocusTagliandi_KeyDown(sender As Object, e As KeyEventArgs)
        lAvvisiTagliandi.Visibility = Visibility.Collapsed
        e.Handled = True
    End Sub

    ''' <summary>
    ''' What the schedule tree mbk holds: "nessuno" (no schedules in its first description header),
    ''' "solo il primo" (schedules in the first header only) or "entrambi".
    ''' </summary>
    Private Function controllaMbk() As String
        If mbk Is Nothing OrElse mbk.ScheduledNodeByOperationTypes Is Nothing OrElse mbk.ScheduledNodeByOperationTypes.Length = 0 Then Return "nessuno"
        Dim h = mbk.ScheduledNodeByOperationTypes(0).ScheduledDescriptionHeader
        If h Is Nothing OrElse h.Length = 0 OrElse h(0).ScheduledParentNodes Is Nothing OrElse h(0).ScheduledParentNodes.Length = 0 Then Return "nessuno"
        If h.Length = 1 OrElse h(1).ScheduledParentNodes Is Nothing OrElse h(1).ScheduledParentNodes.Length = 0 Then Return "solo il primo"
        Return "entrambi"
    End Function

    ''' <summary>
    ''' One schedule of the model row r of the catalogue's schedule document: OrdTag is its ORDINE,
    ''' Tagliando its description as the catalogue data carry it (Revisioni_Riviste_Vicino of its
    ''' TAGDATA rows, ORDTAG = ORDINE; the ORDINE itself when it has none), RifIDTagliando the
    ''' RIFIDTAGLIANDO of its parts (rifIdTagliando) or else its ORDINE, HaRicambi whether it has parts.
    ''' </summary>
    Private Function CreateTagliandiFromScheduledModels(r As XElement, rifIdTagliando As String) As TagliandoModello
        Dim dOrdine As Decimal = CDec(r.Attribute("ORDINE").Value)
        Dim sDesc As String = (From x In xeTagAllData
                               Where x.@ORDTAG <> "" AndAlso x.<Revisioni_Riviste_Vicino>.Value <> "" AndAlso CDec(x.@ORDTAG) = dOrdine
                               Select x.<Revisioni_Riviste_Vicino>.Value).FirstOrDefault
        Return New TagliandoModello With {.OrdTag = dOrdine,
                                          .Tagliando = If(sDesc, r.@ORDINE),
                                          .RifIDTagliando = If(rifIdTagliando, r.@ORDINE),
                                          .HaRicambi = rifIdTagliando IsNot Nothing}
    End Function

    ''' <summary>
    ''' The oils of the vehicle from the catalogue data just read (xeTagAllData): its operations whose
    ''' control is an oil, one entry per control and check, in the order of the data.
    ''' </summary>
    Private Sub nuovaGestioneOli()
        lAllOli.Clear()
        ' A failure here leaves the vehicle without oils, not without schedules.
        Try
            Dim lOli As New List(Of olioTemp)
            For Each xa As XElement In xeTagAllData.Where(Function(f) f.HasElements)
                Dim controllo As XElement = ClassCrypt.xeControlli.FirstOrDefault(Function(c) c.<KLDOpSeq>.Value = xa.<Autodata_Ctrl_ID>.Value)
                If controllo IsNot Nothing AndAlso controllo.<Description>.Value.ToLower.Contains("olio") Then
                    Dim verifica As XElement = ClassCrypt.xeVerifiche.FirstOrDefault(Function(v) v.<KLDOpSeq>.Value = xa.<Autodata_Verifiche_Pref>.Value)
                    lOli.Add(New olioTemp With {.ID = xa.@TAGID,
                                                .Desc = controllo.<Description>.Value,
                                                .Valore = If(verifica Is Nothing, "", verifica.<Description>.Value),
                                                .Ordine = lOli.Count})
                End If
            Next
            For Each o As olioTemp In lOli.GroupBy(Function(f) f.Desc & " - " & f.Valore).Select(Function(g) g.OrderBy(Function(f) f.Ordine).First)
                lAllOli.Add(New P_RicambiSpecialiItem(o.ID, If(o.Valore = "", o.Desc, o.Desc & " - " & o.Valore)))
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the details of the schedule node: 0 its checks, 1 its parts (or labour times), 2 nothing
    ''' (the details are hidden).
    ''' </summary>
    Private Sub mostraNascondiTreeViewTagliandi(ByVal i As Integer)
        Dim v As Visibility = If(i = 2, Visibility.Collapsed, Visibility.Visible)
        gTagliandiTempario.Visibility = v
        tvTagliandi3.Visibility = v
        lTagliandi3.Visibility = v
        If i = 0 Then
            lTagliandi3.Content = "Operazioni di manutenzione - Controlli:"
        ElseIf i = 1 Then
            lTagliandi3.Content = "Operazioni di manutenzione - Ricambi:"
        End If
    End Sub

    ''' <summary>
    ''' Empties and hides the details of the schedule node (rows and labour time).
    ''' </summary>
    Private Sub svuotaTreeViewDettagli()
        CType(gTagliandiTempario.DataContext, P_TagliandiTV_1).SvuotaColllection()
        lTagliandi3.Content = ""
        mostraNascondiTreeViewTagliandi(2)
    End Sub

    ''' <summary>
    ''' The oils of a row of the details: the saved oils for the "Olio Motore" row of the catalogue
    ''' data, otherwise the service's oils of the row's operation. The oil chosen goes to the cart.
    ''' </summary>
    Private Sub tvTagliandi3_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles tvTagliandi3.SelectedItemChanged
        Dim riga As P_TagliandiTV_2 = TryCast(e.NewValue, P_TagliandiTV_2)
        If riga Is Nothing Then Return
        Dim w As P_TagliandiTV_1 = CType(gTagliandiTempario.DataContext, P_TagliandiTV_1)
        Dim pop As PopRicambiSpeciali = Nothing
        If bTagliandiWDB AndAlso riga.descrizione.StartsWith("Olio Motore") AndAlso lAllOli.Count > 0 Then
            pop = New PopRicambiSpeciali(lAllOli, riga.opRef, riga.descrizione, carrello)
        ElseIf w.oli IsNot Nothing AndAlso w.oli.Any(Function(o) o.Opref = riga.opRef) Then
            pop = New PopRicambiSpeciali(w.oli, riga.opRef, riga.descrizione, carrello)
        End If
        If pop Is Nothing Then Return
        AddHandler pop.carrelloOil, AddressOf aggiungiOlioCarrello
        pop.Owner = Me
        pop.ShowDialog()
        RemoveHandler pop.carrelloOil, AddressOf aggiungiOlioCarrello
    End Sub

    Private Sub aggiungiOlioCarrello(ByRef rs As P_RicambiSpecialiItem, ByVal sDesc As String)
        carrello.AddData(New P_RicambiCarrelloItem("", rs.id, sDesc & " " & rs.descrizione, 1, 0, ""))
    End Sub

    ''' <summary>
    ''' The schedule print: hands the rows of the details to the host program with the vehicle, the
    ''' schedule chosen and its labour time. Joined to the print button of the schedule details.
    ''' </summary>
    Private Sub bStampaTagliandi_Click(sender As Object, e As RoutedEventArgs)
        Dim w As P_TagliandiTV_1 = CType(gTagliandiTempario.DataContext, P_TagliandiTV_1)
        RaiseEvent stampaTagliandi(w.TagliandiTVList, sManuName, sModName, sCarName, descrizioneTagliando(), w.tempo)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The schedule node selected in tvTagliandi1 or tvTagliandi2, after its schedule when it is a
    ''' child ("Controlli", "Ricambi"); "" when none is selected.
    ''' </summary>
    Private Function descrizioneTagliando() As String
        For Each tv As TreeView In {tvTagliandi1, tvTagliandi2}
            Dim t As P_Tagliandi = TryCast(tv.SelectedItem, P_Tagliandi)
            If t IsNot Nothing Then
                Dim radice As P_Tagliandi = CType(BindingOperations.GetBindingExpression(tv, ItemsControl.ItemsSourceProperty).DataItem, P_Tagliandi)
                Dim padre As P_Tagliandi = radice.TagliandiList.FirstOrDefault(Function(p) p.TagliandiList.Contains(t))
                Return If(padre Is Nothing, t.desc, padre.desc & " - " & t.desc)
            End If
        Next
        Return ""
    End Function
#End Region

#Region "Tempari"
    ''' <summary>
    ''' The labour times of the vehicle from the repair service, for the schedule type chosen (asked
    ''' as for the schedules when none is chosen yet), shown in the details. Only a click on the tab's
    ''' header starts it.
    ''' </summary>
    Private Sub tcTempari_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles tcTempari.PreviewMouseDown
        If Not tiRicercaTempari.IsMouseOver Then Return
        e.Handled = True
        tcTempari.SelectedItem = tiRicercaTempari
        tcTagliandi.SelectedItem = tiTagliandiHidden
        tcRichiami.SelectedItem = tiRichiamiHidden
        If sTipoTagliandi = "" AndAlso Not scegliTipiTagliandi() Then Return
        Try
            Cursor = curClock
            Dim as4 As New A4Library.TelvoDorServices.AbsoluteRepairAndServices
            Dim m As net.telvodorsrl.ServiceScheduledTree.SCTreeXMLNodes = as4.GetTreeNodeFormatFromServiceScheduled(sCarID_Speciale, sTipoTagliandi)
            as4 = Nothing
            Dim w As P_TagliandiTV_1 = CType(gTagliandiTempario.DataContext, P_TagliandiTV_1)
            Dim sMsg As String = w.addDataTempari(m)
            If sMsg = "" Then
                mostraNascondiTreeViewTagliandi(1)
                lTagliandi3.Content = "Tempari:"
            Else
                mostraNascondiTreeViewTagliandi(2)
                Cursor = Cursors.Arrow
                MessageBox.Show(sMsg, sNomeApp)
            End If
        Catch ex As Exception
        End Try
        Cursor = Cursors.Arrow
    End Sub
#End Region

#Region "Richiami"
    ''' <summary>
    ''' The recalls of the vehicle from the recall service, shown in the recall page. Only a click on
    ''' the tab's header starts it.
    ''' </summary>
    Private Sub tcRichiami_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles tcRichiami.PreviewMouseDown
        If Not tiRicercaRichiami.IsMouseOver Then Return
        e.Handled = True
        tcRichiami.SelectedItem = tiRicercaRichiami
        tcTagliandi.SelectedItem = tiTagliandiHidden
        tcTempari.SelectedItem = tiTempariHidden
        If nessunVeicolo() Then Return
        Try
            Cursor = curClock
            Dim raa As New A4Library.TelvoDorServices.AbsoluteRepairAndServices
            valorizzaRichiami(raa)
            raa = Nothing
            ripristinaRichiami()
            Cursor = Cursors.Arrow
            If lRichiami.Count = 0 Then MessageBox.Show("Nessun richiamo per questo veicolo!", sNomeApp)
        Catch ex As Exception
        End Try
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Reads the recalls of the vehicle (sCarID_Speciale) from the recall service into rx.
    ''' </summary>
    Private Sub valorizzaRichiami(ByVal raa As A4Library.TelvoDorServices.AbsoluteRepairAndServices)
        rx = raa.GetRichiami(sCarID_Speciale)
    End Sub

    ''' <summary>
    ''' Brings the recall page in line with rx: each element of rx.Intervals is a frame-number range
    ''' of a recall, with the recall's data; the ranges of one recall (same id) make one P_Richiami.
    ''' The page shows when there is a recall, and opens; with none (or rx Nothing) it is hidden.
    ''' </summary>
    Private Sub ripristinaRichiami()
        lRichiami.Clear()
        If rx IsNot Nothing Then
            For Each g As IGrouping(Of String, Object) In rx.Intervals.GroupBy(Function(i) CStr(i.id))
                Dim f As Object = g.First
                Dim r As New P_Richiami(g.Key, f.Costruttore, f.Marca, f.Riferimento, f.Veicoli, f.Modello, f.NoteAggiuntive, f.Difetto, f.Azione, f.PeriodoProduzione)
                For Each t As Object In g
                    r.Richiami_2List.Add(New P_RichiamiIntervalliTelaio(g.Key, t.DaIntervalloTelai, t.AIntervalloTelai))
                Next
                lRichiami.Add(r)
            Next
        End If
        tiRichiami.DataContext = lRichiami
        If lRichiami.Count > 0 Then
            tiRichiami.Visibility = Visibility.Visible
            tcPrinc.SelectedItem = tiRichiami
        Else
            tiRichiami.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Prints the recalls shown: a host program prints them through stampaRichiami; with no host
    ''' listening, stampaRichiamiMethod prints each one. The letterhead logo is the company's logo of
    ''' CP_Resources, or the vehicle brand's when there is none.
    ''' </summary>
    Private Sub bStampaRichiami_Click(sender As Object, e As RoutedEventArgs) Handles bStampaRichiami.Click
        Dim sLogo As String = "pack://application:,,,/CP_Resources;component/immagini/logo.png"
        If CP_Const.sImgMarche Is Nothing OrElse Not CP_Const.sImgMarche.Contains(sLogo) Then sLogo = CF.getImgBrand(sManuID)
        For Each r As P_Richiami In lRichiami
            If stampaRichiamiEvent Is Nothing Then
                stampaRichiamiMethod(r, sLogo)
            Else
                RaiseEvent stampaRichiami(r, sLogo)
            End If
        Next
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Opened for recalls (mode 2): hands the recalls of the vehicle to the host program in
    ''' StringaReturn, one "id;manufacturer;brand;reference;vehicles;model;notes;defect;action;period;"
    ''' string each, and closes.
    ''' </summary>
    Private Sub bImportaRichiami_Click(sender As Object, e As RoutedEventArgs) Handles bImportaRichiami.Click
        _StringaReturn = (From r In lRichiami
                          Select String.Join(";", {r.id, r.Costruttore, r.Marca, r.Riferimento, r.Veicoli, r.Modello, r.NoteAggiuntive, r.Difetto, r.Azione, r.PeriodoProduzione}) & ";").ToArray
        e.Handled = True
        Me.DialogResult = True
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' A vehicle has just been chosen: the schedules, labour times and recalls of the previous one
    ''' are dropped, and the buttons that load them for the new one are shown, unselected.
    ''' </summary>
    Private Sub controllaTagliandiTempariRichiami()
        tipiTagliandi = Nothing
        sTipoTagliandi = ""
        mbk = Nothing
        xeTagAllData = Nothing
        xeTagDataRicambi = Nothing
        lAllOli.Clear()
        rx = Nothing
        ' A failure here must not stop gotoTree, which calls this before showing the parts tree.
        Try
            Dim v As Visibility = If(sCarID_Speciale = "", Visibility.Collapsed, Visibility.Visible)
            tcTagliandi.Visibility = v
            tcTempari.Visibility = v
            tcRichiami.Visibility = v
            tcTagliandi.SelectedItem = tiTagliandiHidden
            tcTempari.SelectedItem = tiTempariHidden
            tcRichiami.SelectedItem = tiRichiamiHidden
            lAvvisiTagliandi.Visibility = Visibility.Collapsed

            CType(BindingOperations.GetBindingExpression(tvTagliandi1, ItemsControl.ItemsSourceProperty).DataItem, P_Tagliandi).TagliandiList.Clear()
            CType(BindingOperations.GetBindingExpression(tvTagliandi2, ItemsControl.ItemsSourceProperty).DataItem, P_Tagliandi).TagliandiList.Clear()
            svuotaTreeViewDettagli()
            ripristinaRichiami()
        Catch ex As Exception
        End Try
    End Sub

End Class

''' <summary>
''' A schedule read from a model row of the catalogue, as ValorizzaTagliandiPrimoStep turns it into a
''' tree node; OrdTag orders the schedules.
''' </summary>
Friend Class TagliandoModello
    Friend Property OrdTag As Decimal
    Friend Property Tagliando As String
    Friend Property RifIDTagliando As String
    Friend Property HaRicambi As Boolean
End Class
