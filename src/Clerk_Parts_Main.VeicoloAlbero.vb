' Selects a vehicle for the parts window, then either hands it back to the caller or opens its
' parts category tree. A row picked in dg2, a recent search chosen in PopClerkParts, or a vehicle
' passed to RiValorizzaVeicolo fills the window's shared vehicle fields (sManuID, sModId, sCarID,
' names, dates, motor codes, power). gotoTree and the return strings then read those fields. The
' engine-code search runs in three steps: bCerca_Click resolves one motor id on the UI thread,
' cercaCodMotore fetches its vehicles on a worker thread, and aggiornaUI fills dg2 back on the UI
' thread. The category tabs, the main category list and the tree then load subcategories or
' articles for the stored sCarID.
Imports A4Library
Imports System.Threading.Thread
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window


    ''' <summary>
    ''' Copies the picked row into the shared vehicle fields, logs it in the recent searches, then
    ''' acts on iTipoApertura. Modes 0, 4 and 5 build the category tree and keep the window open.
    ''' Mode 1 returns the formatted vehicle string and closes. Any other value skips both branches
    ''' and goes straight to marking the row and loading parts.
    ''' </summary>
    Private Sub dg2_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg2.SelectionChanged
        Me.Cursor = CP_Const.curClock
        ' UnselectAll below raises this event again with no added item, which is left alone.
        If dg2.Items.CurrentPosition >= 0 AndAlso e.AddedItems.Count > 0 Then
            Dim dg As System.Windows.Controls.DataGrid = sender
            ' The container is Nothing when the row has no generated DataGridRow; the handler then
            ' only resets the cursor.
            Dim dgr As System.Windows.Controls.DataGridRow = dg.ItemContainerGenerator.ContainerFromItem(e.AddedItems(0))
            If dgr IsNot Nothing Then
                Dim objAll As P_AllestimentoItem = dgr.DataContext
                ' The cell at column index 1 of this row is kept so that it can become the grid's
                ' current cell after the grid selection is cleared below.
                Dim myGridPresenter As System.Windows.Controls.Primitives.DataGridCellsPresenter = CF.FindVisualChild(Of System.Windows.Controls.Primitives.DataGridCellsPresenter)(dgr)
                'Determine the DataGridCell column
                Dim dgc As System.Windows.Controls.DataGridCell = _
                   myGridPresenter.ItemContainerGenerator.ContainerFromIndex(1)
                sCarID = objAll.B_CarId
                ' sCarID_Speciale starts equal to the car id, and only controlloVeicoliAI can
                ' replace it.
                sCarID_Speciale = sCarID
                If isSoloOriginali Then
                    'CONTROLLO VEICOLI A INTERVALLI
                    controlloVeicoliAI(objAll.carIds)
                    'FINE CONTROLLO VEICOLI
                End If
                ' A ModId that is Nothing, blank or "0" takes the car name from C_Denominazione
                ' and leaves sModId and sModName holding their earlier values. CLng throws on a
                ' non-numeric ModId.
                If objAll.ModId IsNot Nothing AndAlso objAll.ModId.Trim <> "" AndAlso CLng(objAll.ModId) > 0 Then
                    sModId = objAll.ModId
                    sModName = objAll.Modello.Trim
                    sCarName = objAll.Allestimento.Trim
                Else
                    sCarName = objAll.C_Denominazione.Trim
                End If
                dDaData = objAll.DaData
                dAData = objAll.AData
                sMotorCodes = objAll.H_Cod_Motore.Trim
                ' For example, F_CV 110 and E_KW 81 give "110 CV - 81 KW".
                sPotenza = String.Format("{0} CV - {1} KW", objAll.F_CV, objAll.E_KW)
                ' Each id field goes through Convert.ToInt64, so the ids must hold numeric text at
                ' this point.
                Call P_UltimeRicerche.AddData(Convert.ToInt64(sManuID), Convert.ToInt64(sModId), Convert.ToInt64(sCarID), sManuName, sModName, sCarName, dDaData, dAData, sMotorCodes, clCarType.carType, sPotenza)
                If iTipoApertura = 0 OrElse iTipoApertura = 4 Then
                    gotoTree()
                ElseIf iTipoApertura = 5 Then
                    gotoTree()
                ElseIf iTipoApertura = 1 Then
                    Dim lstAppo As New List(Of String)
                    ' In originals-only mode the motor-codes slot is empty. The separator ";" and
                    ' nine vehicle values are passed to CP_Const.sFormatoCodice.
                    lstAppo.Add(String.Format(CP_Const.sFormatoCodice, ";", sManuName.Trim, sModName.Trim, sCarName.Trim, _
                            If(isSoloOriginali, "", sMotorCodes), sManuID, sModId, sCarID, clCarType.carType, sPotenza))
                    _StringaReturn = lstAppo.ToArray
                    Me.DialogResult = True
                    ' The window closes here, so the clock cursor set on entry is not reset on
                    ' this path.
                    Me.Close()
                    Exit Sub
                End If
                Dim laldg As P_Allestimento = BindingOperations.GetBindingExpression(dg2, ItemsControl.ItemsSourceProperty).DataItem
                ' Every item of the filtered list gets IsSelezionata, true only where B_CarId
                ' equals the chosen car. This keeps the row marked after the grid's own selection
                ' is cleared below.
                For Each objAllf As P_AllestimentoItem In laldg.ListaAllestimentoFiltrata
                    If objAllf.B_CarId = sCarID Then
                        objAllf.IsSelezionata = True
                    Else
                        objAllf.IsSelezionata = False
                    End If
                Next
                Dim dc As System.Windows.Controls.DataGridCellInfo = New System.Windows.Controls.DataGridCellInfo(dgc)
                dg.UnselectAll()
                'Set a cell as the current cell
                dg.CurrentCell = dc
                ' LoadFullSeachParts runs after the tree in modes 0, 4 and 5, and alone in modes
                ' other than 0, 1, 4 and 5.
                LoadFullSeachParts()
            End If
        End If
        Me.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Settles the car id used for the service-schedule search in originals-only mode. No ids keep
    ''' sCarID_Speciale equal to sCarID, and exactly one id replaces it. Two or more ids leave it
    ''' unchanged and show the count in a message asking the user to contact support.
    ''' </summary>
    Private Sub controlloVeicoliAI(carIds As List(Of String))
        If carIds Is Nothing OrElse carIds.Count <= 0 Then
        ElseIf carIds.Count = 1 Then
            sCarID_Speciale = carIds.Item(0)
        Else
            Call MessageBox.Show("Impossibile identificare univocamente il veicolo per la ricerca Tagliandi." & Environment.NewLine & "Totale veicoli trovati: " & carIds.Count & Environment.NewLine & "Contattare l'assistenza tecnica.", CP_Const.sNomeApp)
        End If
    End Sub

    ''' <summary>
    ''' Builds _StringaVeicolo from the shared fields in the same format and argument order as the
    ''' return string, with motor codes untrimmed and included in every mode.
    ''' </summary>
    Private Sub setStringaVeicolo()
        _StringaVeicolo = String.Format(CP_Const.sFormatoCodice, ";", sManuName.Trim, sModName.Trim, sCarName.Trim, sMotorCodes, sManuID, sModId, sCarID, clCarType.carType, sPotenza)
    End Sub

    ''' <summary>
    ''' Prepares the parts view for the vehicle in sCarID. Outside originals-only mode it asks the
    ''' service for the vehicle's category nodes and wraps them; in originals-only mode the list
    ''' stays empty. ControllaMacroCat receives the list, the categories are reset and the Mechanics
    ''' set is loaded, the tree is emptied, and the tree tab replaces the articles tab. An exception
    ''' stops the sequence where it happened and shows sMessaggioServizio.
    ''' </summary>
    Private Sub gotoTree()
        Try
            ' The vehicle section first: coming back from the article search restores the tabs'
            ' visibilities, which the vehicle's tabs below then set.
            tcSuperior.SelectedItem = tiRicercaVeicoli
            ' The clock replaces only the arrow, so a caller already showing the clock keeps it.
            ' The arrow is restored at the end in every case, errors included.
            If Me.Cursor Is Cursors.Arrow Then
                Me.Cursor = CP_Const.curClock
            End If
            Dim lNodes As New List(Of A4LinkedChildNodesAllLinkingTargetD)
            Dim bePmain As BindingExpression = BindingOperations.GetBindingExpression(lbPartsMain, ItemsControl.ItemsSourceProperty)
            Dim omain As P_MainParts = bePmain.DataItem
            If Not isSoloOriginali Then
                Dim paramNodes3 As New ParamLinkedChildNodesAllLink
                paramNodes3.LinkingTargetId = sCarID
                paramNodes3.ChildNodes = False 'secondo livello
                paramNodes3.LinkingTargetType = clCarType.LinkedTargetType
                paramNodes3.ParentNodeId = 0
                Call CF.setExternalIP()
                Dim alNodes As List(Of A4Library.A4LinkedChildNodesAllLinkingTarget) = tds.GetLinkedChildNodesAllLinkingTarget2(paramNodes3)
                For Each aln As A4LinkedChildNodesAllLinkingTarget In alNodes
                    ' Nodes named "Veicolo a 2 ruote" are left out of the list given to
                    ' ControllaMacroCat.
                    If aln.AssemblyGroupName.Equals("Veicolo a 2 ruote") Then Continue For
                    Dim nD As New A4LinkedChildNodesAllLinkingTargetD(aln)
                    lNodes.Add(nD)
                Next
            End If
            Call omain.ControllaMacroCat(lNodes, clCarType.carType, sCarID)
            omain.resetAllCat()
            ' Selecting the tab that is already selected raises no SelectionChanged, so index 0
            ' calls AddData directly. Any other index switches tabs and lets
            ' tcCatParts_SelectionChanged load the category for the new index.
            If tcCatParts.SelectedIndex = 0 Then
                omain.AddData("Meccanica")
            Else
                Me.tcCatParts.SelectedItem = tiMeccanica
            End If
            Dim bePVeh As BindingExpression = BindingOperations.GetBindingExpression(tvCatRicambi, ItemsControl.ItemsSourceProperty)
            Dim PVeh As P_AlberoRicambi = bePVeh.DataItem
            ' Emptying the tree removes the previous vehicle's subcategories before the tree tab
            ' is shown.
            PVeh.SvuotaColllection()
            controllaTagliandiTempariRichiami()
            tiAlbero.Visibility = System.Windows.Visibility.Visible
            tiArticoli.Visibility = System.Windows.Visibility.Collapsed
            tcPrinc.SelectedItem = tiAlbero
            mostraButtonVeicolo()
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Opens the recent-searches popup over a half-transparent main grid and, on a confirmed
    ''' choice, reloads that vehicle through loadUltimoVeicolo. An empty history shows a message
    ''' instead of the popup.
    ''' </summary>
    Private Sub ultimeRicercheVeicolo(sender As Object, e As RoutedEventArgs)
        Dim frm As New PopClerkParts()
        If frm.vuota Then
            MessageBox.Show("Ancora nessun veicolo selezionato!", CP_Const.sNomeApp)
        Else
            frm.Owner = Me
            GridPrincipale.Opacity = 0.5
            frm.ShowDialog()
            ' DialogResult is a nullable Boolean, so a popup closed without a result counts as not
            ' confirmed.
            If frm.DialogResult Then
                With frm
                    Call loadUltimoVeicolo(.manuIdToPass.ToString, .modIdToPass.ToString, .carIdToPass.ToString, .manuNameToPass, .modNameToPass, .carNameToPass, .dDaDataToPass, .dADataToPass, .motorCodesToPass, .carTypeToPass, .potenzaToPass)
                End With
            End If
            GridPrincipale.Opacity = 1
        End If
        frm = Nothing
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Restores a vehicle from the recent searches: resets the window and fills the shared fields
    ''' from the arguments. Like the grid handler, it goes to the tree in modes 0, 4 and 5, but
    ''' every other mode, not only mode 1, returns the formatted string and closes.
    ''' </summary>
    Private Sub loadUltimoVeicolo(manuIdPass As String, modIdPass As String, carIdPass As String, manuNamePass As String, modNamePass As String, carNamePass As String, dDaDataPass As Date, dADataPass As Date, motorCodesPass As String, carTypePass As String, potenzaPass As String)
        Call ripristinaInizio()
        ' In originals-only mode the ids are zero-padded: manufacturer "12" becomes "012", model
        ' "7" becomes "007" and car "4567" becomes "0004567". CLng throws on non-numeric text.
        sManuID = If(isSoloOriginali, CLng(manuIdPass).ToString("000"), manuIdPass)
        sModId = If(isSoloOriginali, CLng(modIdPass).ToString("000"), modIdPass)
        sCarID = If(isSoloOriginali, CLng(carIdPass).ToString("0000000"), carIdPass)
        sCarID_Speciale = sCarID
        sManuName = manuNamePass
        sModName = modNamePass
        sCarName = carNamePass
        dDaData = dDaDataPass
        dAData = dADataPass
        sMotorCodes = motorCodesPass
        clCarType.carType = carTypePass
        sPotenza = potenzaPass
        If iTipoApertura = 0 OrElse iTipoApertura = 4 Then
            gotoTree()
        ElseIf iTipoApertura = 5 Then
            gotoTree()
        Else
            Dim lstAppo As New List(Of String)
            ' Unlike the grid handler, this path includes the motor codes in originals-only mode
            ' too.
            lstAppo.Add(String.Format(CP_Const.sFormatoCodice, ";", sManuName.Trim, sModName.Trim, sCarName.Trim, sMotorCodes.Trim, sManuID, sModId, sCarID, _
                   clCarType.carType, sPotenza))
            _StringaReturn = lstAppo.ToArray
            Me.DialogResult = True
            Me.Close()
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Switches the brand panel between plain brand browsing (index 0) and engine-code search (any
    ''' other index). Index 0 hides the engine-code panel and splits gModAll into two equal star
    ''' rows. Otherwise the first row collapses to 0 pixels, the second takes all the height, the
    ''' brand list's bottom margin grows to 58 to make room for the panel, and the search box is
    ''' cleared. In both cases the brand selection and the grid are emptied.
    ''' </summary>
    Private Sub TcMarche_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tcMarche.SelectionChanged
        If CType(sender, TabControl).SelectedIndex = 0 Then
            lbMarche.Margin = New Thickness(0, lbMarche.Margin.Top, 0, 0)
            SpCodMotore.Visibility = Visibility.Hidden
            Dim rowDef1 As New RowDefinition
            rowDef1.Height = New GridLength(0.5, GridUnitType.Star)
            Dim rowDef2 As New RowDefinition
            rowDef2.Height = New GridLength(0.5, GridUnitType.Star)
            gModAll.RowDefinitions.Clear()
            gModAll.RowDefinitions.Add(rowDef1)
            gModAll.RowDefinitions.Add(rowDef2)
        Else
            lbMarche.Margin = New Thickness(0, lbMarche.Margin.Top, 0, 58)
            SpCodMotore.Visibility = Visibility.Visible
            Dim rowDef1 As New RowDefinition
            rowDef1.Height = New GridLength(0, GridUnitType.Pixel)
            Dim rowDef2 As New RowDefinition
            rowDef2.Height = New GridLength(1, GridUnitType.Star)
            gModAll.RowDefinitions.Clear()
            gModAll.RowDefinitions.Add(rowDef1)
            gModAll.RowDefinitions.Add(rowDef2)
            tCerca.Text = ""
        End If
        lbMarche.UnselectAll()
        Call SvuotaGrid()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Validates the engine-code search and resolves it to one motor id on the UI thread. Blank
    ''' text or no selected brand gives a message without a service call. No match gives a message,
    ''' one match takes its MotorId, and several open PopClerkParts to pick one. A cancelled pick
    ''' leaves the id at 0 and the message empty, so cercaCodMotore skips the query and aggiornaUI
    ''' shows an empty warning.
    ''' </summary>
    Private Sub bCerca_Click(sender As Object, e As RoutedEventArgs) Handles bCerca.Click
        Try
            Me.Cursor = CP_Const.curClock
            Dim sCerca As String = tCerca.Text
            Dim sMess As String = ""
            Dim lMotorID As Long = 0
            If sCerca.Trim = "" Then
                sMess = "inserisci un codice motore"
            Else
                If lbMarche.SelectedItems.Count = 0 Then
                    sMess = "seleziona una marca"
                Else
                    Dim args As New ParamMotorsByCarTypeManuIdTerm
                    args.CarType = clCarType.LinkedTargetType
                    args.CountriesCarSelection = CP_Const.CountriesCarSelection
                    args.CountryGroupFlag = CP_Const.CountryGroupFlag
                    args.ManuId = CLng(sManuID)
                    args.MotorCode = sCerca
                    args.SearchExact = False
                    Call CF.setExternalIP()
                    Dim qMotor As List(Of A4Library.A4MotorsByCarTypeManuIdTerm) = tds.GetMotorsByCarTypeManuIdTerm2(args)
                    If qMotor Is Nothing OrElse qMotor.Count = 0 Then
                        sMess = "nessun risultato trovato"
                    ElseIf qMotor.Count = 1 Then
                        Dim motore As A4Library.A4MotorsByCarTypeManuIdTerm = qMotor.Item(0)
                        lMotorID = motore.MotorId
                    Else
                        GridPrincipale.Opacity = 0.5
                        Dim frm As New PopClerkParts(qMotor)
                        frm.Owner = Me
                        frm.ShowDialog()
                        If frm.DialogResult Then
                            lMotorID = frm.motorIdSelected
                        End If
                        GridPrincipale.Opacity = 1
                        frm = Nothing
                    End If
                End If
            End If
            Dim d = New dCodMotore(AddressOf cercaCodMotore)
            ' Task.Run runs cercaCodMotore on a worker thread, even when sMess
            ' already holds a validation message, so every outcome reaches the label through the
            ' same path. The clock cursor stays on until aggiornaUI resets it.
            System.Threading.Tasks.Task.Run(Sub() d.Invoke(sMess, lMotorID))
        Catch ex As Exception
            ' This resets the cursor only when a failure happens before the task starts; otherwise
            ' aggiornaUI resets it.
            Me.Cursor = Cursors.Arrow
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by bCerca_Click and ends, on success or failure, by
    ''' queuing aggiornaUI on dg2's dispatcher with a message and a vehicle list. With an empty
    ''' message and a positive motor id it fetches that motor's vehicle ids, then their details in
    ''' batches of 25 through get25vehicles. Any other input passes the message on with a Nothing
    ''' list.
    ''' </summary>
    Private Sub cercaCodMotore(sMess As String, lMotorID As Long)
        Try
            Dim l As List(Of A4Library.A4VehiclesByIds) = Nothing
            If sMess = "" AndAlso lMotorID > 0 Then
                Dim args As New ParamVehicleIdsByMotor2
                args.CarType = clCarType.LinkedTargetType
                args.CountriesCarSelection = CP_Const.CountriesCarSelection
                args.CountryGroupFlag = CP_Const.CountryGroupFlag
                args.MotorId = lMotorID
                Call CF.setExternalIP()
                Dim qVeh As List(Of A4Library.A4VehicleIdsByMotor2) = tds.GetVehicleIdsByMotor2(args)
                If qVeh Is Nothing OrElse qVeh.Count <= 0 Then
                    sMess = "nessun risultato trovato"
                Else
                    ' The array starts with one slot and grows by one after each id, so it keeps
                    ' one spare slot that the resize after the loop trims. With three vehicles it
                    ' reaches length 4 and ends at length 3.
                    Dim aVehIds(0) As Integer?
                    Dim i As Integer = 0
                    For Each o In qVeh
                        aVehIds(i) = CType(o.CarId, Integer)
                        i += 1
                        Array.Resize(aVehIds, i + 1)
                    Next
                    Array.Resize(aVehIds, i)
                    If aVehIds.Length > 0 Then
                        l = New List(Of A4Library.A4VehiclesByIds)
                        ' Integer division sets the batch count: 60 ids run n from 0 to 2, taking
                        ' 25, 25 and 10 ids.
                        For n As Integer = 0 To aVehIds.Count \ 25 Step 1
                            l.AddRange(get25vehicles(aVehIds.Skip(n * 25).Take(25).ToArray))
                        Next
                        ' If no batch returns any details, the search ends with the same no-result
                        ' message.
                        If l.Count = 0 Then
                            sMess = "nessun risultato trovato"
                        End If
                    Else
                        sMess = "nessun risultato trovato"
                    End If
                End If
            End If
            ' BeginInvoke queues the call and returns at once, so the controls are touched only
            ' inside aggiornaUI on the UI thread.
            dg2.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New dAggiornaUI(AddressOf aggiornaUI), sMess, l)
        Catch ex As Exception
            ' The failure reaches the label the same way, which also resets the cursor.
            dg2.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New dAggiornaUI(AddressOf aggiornaUI), sMessaggioServizio, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A message or a missing list is shown in lAvvisiMarche. Otherwise the vehicles go into the
    ''' P_Allestimento bound to dg2, and the grid scrolls to its first row. The cursor set by
    ''' bCerca_Click is reset in both cases.
    ''' </summary>
    Private Sub aggiornaUI(sMess As String, l As List(Of A4Library.A4VehiclesByIds))
        If sMess <> "" OrElse l Is Nothing Then
            lAvvisiMarche.Content = sMess
            ' Focus moves to tFocus so that its LostFocus handler hides the warning once focus
            ' goes elsewhere.
            tFocus.Focus()
            lAvvisiMarche.Visibility = System.Windows.Visibility.Visible
        Else
            Dim beAll As BindingExpression = BindingOperations.GetBindingExpression(dg2, ItemsControl.ItemsSourceProperty)
            Dim omain As P_Allestimento = beAll.DataItem
            Call omain.GetData_A4VehicleIdsByMotor2(l)
            If dg2.Items.Count > 0 Then
                ' The layout is updated before ScrollIntoView so the grid reflects the newly
                ' loaded items.
                dg2.UpdateLayout()
                dg2.ScrollIntoView(dg2.Items.Item(0))
            End If
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub tFocus_LostFocus(sender As Object, e As RoutedEventArgs) Handles tFocus.LostFocus
        lAvvisiMarche.Visibility = System.Windows.Visibility.Hidden
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Acts only when the window was opened in mode 5. It resets the window, selects the
    ''' vehicle-search and tree tabs, lets valorizzaVeicolo read the passed string and then builds
    ''' the tree. In any other mode it only sets the arrow cursor.
    ''' </summary>
    Public Sub RiValorizzaVeicolo(sVeicoloPass As String)
        Try
            If iTipoApertura = 5 Then
                Me.Cursor = CP_Const.curClock
                Call ripristinaInizio()
                tcSuperior.SelectedItem = tiRicercaVeicoli
                tcPrinc.SelectedItem = tiAlbero

                Call valorizzaVeicolo(sVeicoloPass, iTipoApertura)
                Call gotoTree()
            End If
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Loads the selected tab's category set into P_MainParts: 0 Mechanics, 1 Electronics, 2
    ''' Bodywork, 3 Accessories. Any other index loads nothing.
    ''' </summary>
    Private Sub tcCatParts_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tcCatParts.SelectionChanged
        'altrimenti da errore quando si sceglie un marchio del filtro prima di avere caricato i dati
        If lbPartsMain IsNot Nothing AndAlso lbPartsMain.Items.Count > 0 Then
            Dim bePmain As BindingExpression = BindingOperations.GetBindingExpression(lbPartsMain, ItemsControl.ItemsSourceProperty)
            Dim omain As P_MainParts = bePmain.DataItem
            Dim ti As TabControl = CType(sender, TabControl)
            Select Case ti.SelectedIndex
                Case 0
                    omain.AddData("Meccanica")
                Case 1
                    omain.AddData("Elettronica")
                Case 2
                    omain.AddData("Carrozzeria")
                Case 3
                    omain.AddData("Accessori")
            End Select
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Fills the tree with the subcategories of the main category picked in lbPartsMain or, when
    ''' there are none, loads its articles directly. The node id is read from the
    ''' tAssemblyGroupNodeId text block inside the item's data template and kept in
    ''' lAssemblyGroupNodeId.
    ''' </summary>
    Private Sub lbPartsMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            Me.Cursor = CP_Const.curClock
            If lbPartsMain.Items.CurrentPosition >= 0 Then
                Dim bePmain As BindingExpression = BindingOperations.GetBindingExpression(lbPartsMain, ItemsControl.ItemsSourceProperty)
                Dim omain As P_MainParts = bePmain.DataItem
                Dim lOE As List(Of A4LinkedChildNodesAllLinkingTargetD) = omain.lOE
                Dim olbi As System.Windows.Controls.ListBoxItem = CType(lbPartsMain.ItemContainerGenerator.ContainerFromItem(lbPartsMain.Items.CurrentItem), System.Windows.Controls.ListBoxItem)
                Dim presn As System.Windows.Controls.ContentPresenter = CF.FindVisualChild(Of System.Windows.Controls.ContentPresenter)(olbi)
                Dim dtemplatepr As DataTemplate = presn.ContentTemplate

                Dim b As TextBlock = dtemplatepr.FindName("tAssemblyGroupNodeId", presn)
                ' Convert.ToInt64 throws on non-numeric text, and the Catch turns that into the
                ' service message.
                lAssemblyGroupNodeId = Convert.ToInt64(b.Text)


                'prelevo la lista di tutte le categorie principali
                Dim beAll As BindingExpression = BindingOperations.GetBindingExpression(tvCatRicambi, ItemsControl.ItemsSourceProperty)
                Dim oAll As P_AlberoRicambi = beAll.DataItem
                Dim lFigli As New List(Of A4LinkedChildNodesAllLinkingTargetD)

                ' esiste is true when any node in the original-parts list lOE has the chosen id as
                ' its parent.
                Dim esiste As Boolean = lOE.Exists(Function(f) f.ParentNodeId = lAssemblyGroupNodeId)
                If (Not isSoloOriginali) Then
                    'prelevo la lista di tutte le sotto categorie della scelta fatta
                    Dim paramNodes As New ParamLinkedChildNodesAllLink
                    paramNodes.LinkingTargetId = sCarID
                    paramNodes.ChildNodes = True 'terzo livello
                    paramNodes.LinkingTargetType = clCarType.LinkedTargetType
                    paramNodes.ParentNodeId = lAssemblyGroupNodeId
                    Call CF.setExternalIP()
                    Dim alNodes As List(Of A4Library.A4LinkedChildNodesAllLinkingTarget) = tds.GetLinkedChildNodesAllLinkingTarget2(paramNodes)
                    If alNodes IsNot Nothing AndAlso alNodes.Count > 0 Then
                        For Each aln As A4LinkedChildNodesAllLinkingTarget In alNodes
                            Dim nD As New A4LinkedChildNodesAllLinkingTargetD(aln)
                            lFigli.Add(nD)
                        Next
                    End If
                End If

                ' Articles load at once in two cases: in originals-only mode when lOE has a child
                ' of the chosen node, and otherwise when the service returned no subcategories. In
                ' the remaining cases the tree gets lFigli together with lOE, and lFigli is always
                ' empty in originals-only mode.
                If (isSoloOriginali AndAlso esiste) OrElse (Not isSoloOriginali AndAlso lFigli.Count = 0) Then
                    oAll.SvuotaColllection()
                    Call valorizzaArticoli(oAll, omain, Nothing, Nothing)
                Else
                    Call oAll.AddData(lAssemblyGroupNodeId, lFigli, lOE)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only a selected node with no child list loads articles; selecting a node that has one does
    ''' nothing here.
    ''' </summary>
    Private Sub tvCatRicambi_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
        If tvCatRicambi.Items.CurrentPosition >= 0 Then
            Dim nodo As P_AlberoRicambi = e.NewValue
            If nodo IsNot Nothing AndAlso nodo.AlberoRicambiList Is Nothing Then
                Dim be As BindingExpression = BindingOperations.GetBindingExpression(lbPartsMain, ItemsControl.ItemsSourceProperty)
                Dim omain As P_MainParts = be.DataItem
                Call valorizzaArticoli(nodo, omain, Nothing, Nothing)
                nodo.isSelected = False
            End If
        End If
        e.Handled = True
    End Sub

End Class
