Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

    ''' <summary>
    ''' Every node linked to the chosen vehicle, filled by LoadFullSeachParts.
    ''' </summary>
    Dim _fullSearchParts As New List(Of A4Library.A4ChildNodesPattern)

#Region "Ricerca veicolo"
    ''' <summary>
    ''' Empties the models (dg1) and trims (dg2) grids.
    ''' </summary>
    Private Sub SvuotaGrid()
        CType(dg1.GetBindingExpression(ItemsControl.ItemsSourceProperty).DataItem, P_Modello).SvuotaColllection()
        CType(dg2.GetBindingExpression(ItemsControl.ItemsSourceProperty).DataItem, P_Allestimento).SvuotaColllection()
    End Sub

    ''' <summary>
    ''' A new brand or model is being chosen: the vehicle chosen before is dropped, with its parts
    ''' tabs and its button. The brand and model fields are left to the caller.
    ''' </summary>
    Private Sub darnovRicerca()
        sCarID = "" : sCarID_Speciale = ""
        tVeicoloSel.Text = "" : iMarca.Source = Nothing
        sCarName = "" : sMotorCodes = "" : sPotenza = ""
        dDaData = Date.MinValue : dAData = Date.MinValue
        _fullSearchParts.Clear()
        tiAlbero.Visibility = Visibility.Collapsed
        tiArticoli.Visibility = Visibility.Collapsed
        bVeicoloSelezionato.Visibility = Visibility.Collapsed
        controllaTagliandiTempariRichiami()
    End Sub

    ''' <summary>
    ''' Back to the start: no brand, model or vehicle chosen, the brand list of the current vehicle
    ''' type reloaded and the vehicle search shown. The section is switched first, since coming back
    ''' from the article search restores the tabs' visibilities that darnovRicerca then sets.
    ''' </summary>
    Private Sub ripristinaInizio()
        tcSuperior.SelectedItem = tiRicercaVeicoli
        darnovRicerca()
        sManuID = "" : sModId = ""
        sManuName = "" : sModName = ""
        tcPrinc.SelectedItem = tiVeicolo
        tcMarche.SelectedItem = tiElencoMarche
        lbMarche.UnselectAll()
        valorizzaMarche()
    End Sub

    Private Sub bRipristinaMain_Click(sender As Object, e As RoutedEventArgs) Handles bRipristinaMain.Click
        ripristinaInizio()
        e.Handled = True
    End Sub

    Private Sub bTechData_Click(sender As Object, e As RoutedEventArgs) Handles bTechData.Click
        dettagliVeicolo(sCarID)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' "Cerca" beside Tdata_dg2 and "Cerca modelli": shows only the trims that match the text.
    ''' </summary>
    Private Sub searchAllestimentoFiltrato(sender As Object, e As RoutedEventArgs)
        CType(dg2.GetBindingExpression(ItemsControl.ItemsSourceProperty).DataItem, P_Allestimento).Filtra(Tdata_dg2.Text)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The compare tip of a model row opens only when there are at least two models.
    ''' </summary>
    Private Sub dg1_ToolTipOpening(sender As Object, e As ToolTipEventArgs)
        If dg1.Items.Count < 2 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Pointing at the compare icon makes its row the grid's current row; the selection, and with it
    ''' the trims, stays as it is.
    ''' </summary>
    Private Sub PreviewComparativeRow_ToolTipOpening(sender As Object, e As MouseEventArgs)
        dg1.CurrentItem = CType(sender, FrameworkElement).DataContext
    End Sub
#End Region

#Region "Targa"
    ''' <summary>
    ''' Looks up the vehicle of a plate through GoPlateNumber_Click; spaces are dropped and letters
    ''' made upper case, as PopTarga does.
    ''' </summary>
    Private Sub cercaTarga(ByVal sTarga As String)
        VehiclePlateNumber = sTarga.Trim.ToUpper.Replace(" ", "")
        GoPlateNumber_Click(Nothing, Nothing)
    End Sub

    Private Sub GoButton_Click(sender As Object, e As RoutedEventArgs)
        cercaTarga(itPlate.Text)
        e.Handled = True
    End Sub

    Private Sub GoButtonConp_Click(sender As Object, e As RoutedEventArgs)
        cercaTarga(itCompactPlate.Text)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter in the plate box looks the plate up. Every key is marked handled so that Me_KeyUp does
    ''' not take the typed characters as list jumps.
    ''' </summary>
    Private Sub myMaskedKey(sender As Object, e As KeyEventArgs)
        If CF.controllaKey(e.Key) = "invio" Then cercaTarga(itPlate.Text)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' "RICERCA TARGA" asks the plate in PopTarga and looks it up; "EMULA A4" goes to the search by
    ''' brand, model and trim.
    ''' </summary>
    Private Sub BTN_PlateOrA4_Click(sender As Object, e As RoutedEventArgs)
        If sender Is AdaptPlate Then
            Dim pt As New PopTarga
            pt.Owner = Me
            GridPrincipale.Opacity = 0.5
            Dim bOk As Boolean? = pt.ShowDialog()
            GridPrincipale.Opacity = 1
            If bOk Then cercaTarga(pt.targa)
        Else
            tcSuperior.SelectedItem = tiRicercaVeicoli
            tcPrinc.SelectedItem = tiVeicolo
        End If
        e.Handled = True
    End Sub
#End Region

#Region "Sezioni"
    ''' <summary>
    ''' Switches between the vehicle section and the article section (the search by code on tab 6).
    ''' Leaving the vehicle section stores which of its tabs and buttons were shown and hides them;
    ''' coming back shows them as they were and reopens the tab that was open. The schedule,
    ''' labour-time and recall buttons are tab controls of their own: they show as unselected while
    ''' a section of tcSuperior is chosen. Selections inside the pages bubble up here and are left
    ''' alone.
    ''' </summary>
    Private Sub tcSuperior_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tcSuperior.SelectionChanged
        If e.OriginalSource Is tcSuperior AndAlso tcSuperior.SelectedItem IsNot Nothing Then
            tcTagliandi.SelectedItem = tiTagliandiHidden
            tcTempari.SelectedItem = tiTempariHidden
            tcRichiami.SelectedItem = tiRichiamiHidden
            If tcSuperior.SelectedItem Is tiRicercaArticolo AndAlso tiLastSel IsNot tiRicercaArticolo Then
                visAlbero = tiAlbero.Visibility
                visArticoli = tiArticoli.Visibility
                visRichiami = tiRichiami.Visibility
                visTcTagliandi = tcTagliandi.Visibility
                visTcTempari = tcTempari.Visibility
                visTcRichiami = tcRichiami.Visibility
                tcPrinc.SelectedIndex = 6
                tiAlbero.Visibility = Visibility.Collapsed
                tiArticoli.Visibility = Visibility.Collapsed
                tiRichiami.Visibility = Visibility.Collapsed
                tcTagliandi.Visibility = Visibility.Collapsed
                tcTempari.Visibility = Visibility.Collapsed
                tcRichiami.Visibility = Visibility.Collapsed
            ElseIf tcSuperior.SelectedItem Is tiRicercaVeicoli AndAlso tiLastSel Is tiRicercaArticolo Then
                tiAlbero.Visibility = visAlbero
                tiArticoli.Visibility = visArticoli
                tiRichiami.Visibility = visRichiami
                tcTagliandi.Visibility = visTcTagliandi
                tcTempari.Visibility = visTcTempari
                tcRichiami.Visibility = visTcRichiami
                tcPrinc.SelectedItem = If(tiUltimoSelezionato, tiVeicolo)
            End If
            tiLastSel = tcSuperior.SelectedItem
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Remembers the tab open in the vehicle section, for tcSuperior to reopen. Selections inside
    ''' the pages bubble up here and are left alone.
    ''' </summary>
    Private Sub tcPrinc_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tcPrinc.SelectionChanged
        If e.OriginalSource Is tcPrinc AndAlso tcSuperior.SelectedItem Is tiRicercaVeicoli Then
            tiUltimoSelezionato = tcPrinc.SelectedItem
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' CONFRONTA: the trims of the models selected in dg1 together in dg2, where their technical
    ''' columns stand side by side; each row carries its model. They are loaded as
    ''' dg1_SelectionChanged loads one model's.
    ''' </summary>
    Private Sub cercaComparative(sender As Object, e As RoutedEventArgs)
        Me.Cursor = CP_Const.curClock
        Try
            Dim modelli As List(Of P_ModelloItem) = dg1.SelectedItems.OfType(Of P_ModelloItem).ToList
            If modelli.Count > 0 Then
                Dim btemp As P_Allestimento = dg2.GetBindingExpression(ItemsControl.ItemsSourceProperty).DataItem
                If isSoloOriginali Then
                    btemp.GetData_A4VehicleSemplifiedAI(sManuID, modelli)
                Else
                    Dim ltemp As New List(Of A4Library.A4VehiclesByIds)
                    For Each m As P_ModelloItem In modelli
                        ltemp.AddRange(veicoliDelModello(m.ModId))
                    Next
                    btemp.GetData_A4VehicleIdsByMotor2(ltemp)
                End If
            End If
        Catch ex As Exception
        End Try
        Me.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub
#End Region

#Region "Finestra"
    ''' <summary>
    ''' Shows (True) or hides (False) the second schedule tree, the engine-oil panel spOliMot.
    ''' </summary>
    Private Sub mostraNascondiInfoAggiuntive(Optional b As Boolean = True)
        spOliMot.Visibility = If(b, Visibility.Visible, Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' The connection went (False) or came back (True), as the Application or a host reports it.
    ''' Every search needs the services, so without it the window is dimmed and locked. A report that
    ''' changes nothing is ignored, so the message comes once.
    ''' </summary>
    Private Sub lineaCaduta(ByVal bOk As Boolean)
        If GridPrincipale.IsEnabled = bOk Then Return
        GridPrincipale.IsEnabled = bOk
        GridPrincipale.Opacity = If(bOk, 1, 0.5)
        If Not bOk Then MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
    End Sub

    ''' <summary>
    ''' The cart's articles for the host, one "code;brand;" string each, built before the cart is
    ''' emptied on closing.
    ''' </summary>
    Private Sub setStringheSelezione()
        Dim l As New List(Of String)
        For Each p As SelectedSparePart In CF.SelectedSpareParts.Values
            l.Add(String.Format("{1}{0}{2}{0}", ";", p.Code, p.Brand))
        Next
        _StringheSelezione = l.ToArray
    End Sub

    ''' <summary>
    ''' Opened on its own (not by a host), this window is the program: closing it ends it.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs)
        If Not bApertoDaClerk Then Application.Current.Shutdown()
    End Sub

    Private Sub CommandBinding_CanExecuteClearMemory(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Frees the memory of the objects no longer in use, such as the lists left by earlier searches.
    ''' </summary>
    Private Sub CommandBinding_ExecutedClearMemory(sender As Object, e As ExecutedRoutedEventArgs)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        e.Handled = True
    End Sub
#End Region

#Region "Anagrafiche"
    ''' <summary>
    ''' Opening the "Anagrafiche e ordine" tab shows the company data. Selections inside the pages
    ''' bubble up here and are left alone.
    ''' </summary>
    Private Sub tcMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If e.OriginalSource Is tcMain AndAlso tcMain.SelectedItem Is TIDati Then mostraAnagrafiche()
    End Sub

    ''' <summary>
    ''' Keys typed in the data tab are marked handled, so that Me_KeyUp does not take them as list
    ''' jumps.
    ''' </summary>
    Private Sub TIDati_KeyUp(sender As Object, e As KeyEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Opens the company data (PopDatiAzienda) to change them; impostaDatiAzienda saves them and runs the
    ''' registration check again. Cancelling leaves the window open.
    ''' </summary>
    Private Sub btnAnagraficheAggiorna_Click(sender As Object, e As RoutedEventArgs) Handles bDatiAzienda.Click
        Dim sPassReturn As String = ""
        impostaDatiAzienda(sPassReturn, New ClassCrypt, False)
        mostraAnagrafiche()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Name, address, postcode, city and province, and VAT number of the company, one per line.
    ''' </summary>
    Private Sub mostraAnagrafiche()
        TbAnagrafiche_Content.Content = String.Format("{1}{0}{2}{0}{3} {4} {5}{0}P. Iva {6}", Environment.NewLine, Global_DatiAnag.COMPANY_NAME, Global_DatiAnag.COMPANY_ADDRESS, Global_DatiAnag.COMPANY_CAP, Global_DatiAnag.COMPANY_CITY, Global_DatiAnag.COMPANY_PROV, Global_DatiAnag.COMPANY_PIVA)
    End Sub
#End Region

End Class
