Imports System.Globalization
Imports System.Threading
Imports System.Resources
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Drawing
Imports System.Windows.Threading
Imports net.telvodorsrl.functions


Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits System.Windows.Window



    ''' <summary>
    ''' Runs on Loaded, in this order. It first checks or asks for the company data unless
    ''' bApertoDaClerk is set. It then applies the car type and the brands, and lists the images of
    ''' CP_Resources.dll that CF's image functions look up. It picks the wait cursor and applies the
    ''' opening mode iTipoApertura. Last, it wires the article, cart, network and grid handlers and
    ''' runs the update check.
    ''' </summary>
    Private Sub OnInit(sender As Object, e As EventArgs) Handles Me.Loaded
        ' The ".g" resource set of the assembly holds its compiled WPF resources. Their keys are
        ' the resource paths that the loop below sorts by prefix.
        Dim asmRisorse As Assembly = Assembly.LoadFrom(CP_Const.sPathStartup & "\CP_Resources.dll")
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim resName As String = asmRisorse.GetName().Name & ".g"
        Dim rm As ResourceManager = New ResourceManager(resName, asmRisorse)
        ' The Finally releases the ResourceManager whatever happens, including the early Return of
        ' mode 2.
        Try
            ' controlliPreliminari fills sPassReturn by reference. When it passes, the service is
            ' opened behind the wait popup. Otherwise the company data are asked with bChiudi
            ' True, so cancelling that popup closes the window.
            If bApertoDaClerk = False Then
                Dim c As New Clerk_Parts.ClassCrypt
                Dim sPassReturn As String = ""
                If c.controlliPreliminari(CP_Const.sPathDati, "", sPassReturn, False) Then
                    apriServizioSpecialIntro()
                Else
                    impostaDatiAzienda(sPassReturn, c, True)
                End If
            End If

            ' In originals mode column 8 of the trims grid is headed "Body" and gets a star width
            ' of 0.9.
            If isSoloOriginali Then
                dg2.Columns.Item(8).Header = "Body"
                dg2.Columns.Item(8).Width = New System.Windows.Controls.DataGridLength(0.9, System.Windows.Controls.DataGridLengthUnitType.Star)
            End If
            ' A P_CarType set as tcTipo's DataContext replaces clCarType. Otherwise the existing
            ' clCarType is kept and is written on the next line.
            Dim clCarTypeTemp As P_CarType = tcTipo.DataContext
            If clCarTypeTemp IsNot Nothing Then
                clCarType = clCarTypeTemp
            End If

            ' Only type "1" loads its brands here. The other types load theirs when tcTipo's
            ' selection changes.
            clCarType.carType = sCarTypeIniziale
            If clCarType.carType = "1" Then
                valorizzaMarche()
            End If

            ' Each resource key goes into one list according to its prefix, stored as the full
            ' pack URI of CP_Resources. CF.immagine compares the URIs it builds with these
            ' entries, so the two forms must match exactly. For example, key "imgfornam/123.png"
            ' ends up in sImgForn.
            Dim resourceSet As ResourceSet = rm.GetResourceSet(culture, True, True)
            ' The lists are created anew at each load, so a window opened again does not add the
            ' same entries twice.
            CP_Const.sImgMarche = New List(Of String)
            CP_Const.sImgParts = New List(Of String)
            CP_Const.sImgForn = New List(Of String)
            For Each resource As DictionaryEntry In resourceSet
                If resource.Key.ToString().StartsWith("immagini/") Then
                    CP_Const.sImgMarche.Add("pack://application:,,,/CP_Resources;component/" & resource.Key.ToString())
                ElseIf resource.Key.ToString().StartsWith("imgalbero/") Then
                    CP_Const.sImgParts.Add("pack://application:,,,/CP_Resources;component/" & resource.Key.ToString())
                ElseIf resource.Key.ToString().StartsWith("imgfornam/") Then
                    CP_Const.sImgForn.Add("pack://application:,,,/CP_Resources;component/" & resource.Key.ToString())
                End If
            Next

            ' The third-party logo is set only when the resource assembly lists it, so a missing
            ' logo leaves the image empty and raises no error.
            Dim sLogoTP As String = "pack://application:,,,/CP_Resources;component/immagini/logo.png"
            If CP_Const.sImgMarche.Contains(sLogoTP) Then
                Dim bitmap As New System.Windows.Media.Imaging.BitmapImage()
                bitmap.BeginInit()
                bitmap.UriSource = New Uri(sLogoTP, UriKind.Absolute)
                bitmap.EndInit()
                imgLogoTerzeParti.Source = bitmap
                bitmap = Nothing
            End If

            ' An animated cursor file in the startup folder is used as the wait cursor when
            ' present. Otherwise the standard Wait cursor is used.
            If System.IO.File.Exists(CP_Const.sPathStartup & "\curClock.ani") = True Then
                CP_Const.curClock = New System.Windows.Input.Cursor(CP_Const.sPathStartup & "\curClock.ani")
            Else
                CP_Const.curClock = System.Windows.Input.Cursors.Wait
            End If

            ' Mode 2 shows the chosen vehicle, swaps recall printing for recall importing,
            ' restores the recalls and returns. In that mode the handlers, the cart reset, the
            ' update check and the headers set below are not reached.
            If iTipoApertura = 2 Then 'Chiamata Dai Richiami
                mostraButtonVeicolo()
                bStampaRichiami.Visibility = Visibility.Hidden
                bImportaRichiami.Visibility = Visibility.Visible

                ripristinaRichiami()
                Return
            End If

            ' Mode 3 goes straight to the parts tree. Modes 4 and 5 first show the vehicle and
            ' restore the recalls.
            If iTipoApertura = 3 Then
                gotoTree()
            ElseIf iTipoApertura = 4 OrElse iTipoApertura = 5 Then
                mostraButtonVeicolo()

                ripristinaRichiami()
                gotoTree()
            End If

            ' Both article controls, articoli and ricercaArt, raise their row events with the
            ' article and its detail row, so each event has a single handler shared by both.
            AddHandler articoli.binocoloClick, AddressOf apriWinBinocolo
            AddHandler ricercaArt.binocoloClick, AddressOf apriWinBinocolo

            AddHandler articoli.lenteClick, AddressOf apriWinLente
            AddHandler ricercaArt.lenteClick, AddressOf apriWinLente

            AddHandler articoli.carrelloClick, AddressOf valorizzaCarrello
            AddHandler ricercaArt.carrelloClick, AddressOf valorizzaCarrello

            ' Every quantity and labour-time box raises these events, cart popups included. The
            ' handlers ignore a box that has no cart row as its DataContext.
            AddHandler TextBoxQuantitaText.quantitaChanged, AddressOf aggiornaCarrelloQuantita
            AddHandler TextBoxTemparioText.temparioChanged, AddressOf aggiornaCarrelloTempo

            ' The article controls ask the window to mark the cart buttons again, for articoli and
            ' ricercaArt respectively.
            AddHandler uc_articoli.controllaCarrelloTV, AddressOf controllaSeInCarrelloTV
            AddHandler uc_articoli_dg.controllaCarrelloDG, AddressOf controllaSeInCarrelloDG

            ' Both the local network event, raised on the UI thread, and the remote one lead to
            ' lineaCaduta.
            AddHandler Application.handleStatusLine, AddressOf lineaCaduta
            AddHandler handleStatusLineRemoteMod.handleStatusLineRemoteEvent, AddressOf lineaCaduta

            ' The P_Modello and P_Allestimento behind the ItemsSource bindings of dg1 and dg2 are
            ' the same objects that the selection handlers fill. Their change event scrolls the
            ' grid back to its first row.
            AddHandler CType(dg1.GetBindingExpression(ItemsControl.ItemsSourceProperty).DataItem, P_Modello).collezioneCambiata, AddressOf collectionChangedInDG1
            AddHandler CType(dg2.GetBindingExpression(ItemsControl.ItemsSourceProperty).DataItem, P_Allestimento).collezioneCambiata, AddressOf collectionChangedInDG2
            Try
                ' The chosen articles are forgotten at each load. The cart property itself is not
                ' emptied here.
                If CF.SelectedSpareParts IsNot Nothing Then
                    CF.SelectedSpareParts.Clear()
                Else
                    CF.SelectedSpareParts = New Dictionary(Of String, SelectedSparePart)
                End If
            Catch ex As Exception
            End Try

            ' Update check: when the summary file ends with "....", the updater is downloaded in
            ' the background into the startup folder. The final "...." is then removed from the
            ' file, so the next load does not start the download again. The file is rewritten
            ' without waiting for the download to finish.
            If System.IO.File.Exists(CP_Const.sPathStartup & "\RiepilogoAggiornamenti.txt") = True Then
                Dim _File As New System.IO.FileInfo(CP_Const.sPathStartup & "\RiepilogoAggiornamenti.txt")
                Dim oRead As System.IO.StreamReader = _File.OpenText()
                Dim sCont As String = oRead.ReadToEnd.Trim
                oRead.Close()
                If sCont.EndsWith("....") = True Then
                    Dim address As New Uri("https://updates.example/upgradeAbsolute/UpAbsolute.exe")

                    ' Create a new WebClient instance.
                    Dim myWebClient As New System.Net.WebClient()

                    Dim myCache As New System.Net.CredentialCache()
                    myCache.Add(address, "Basic", New System.Net.NetworkCredential("updateuser", "PASSWORD_PLACEHOLDER"))

                    ' Assign the network credentials to the WebClient object.
                    myWebClient.Credentials = myCache

                    myWebClient.DownloadFileAsync(address, CP_Const.sPathStartup & "\UpAbsolute.exe")

                    ' LastIndexOf finds the final "....", and Remove drops its four characters:
                    ' "notes...." becomes "notes". The text was trimmed when read, so the
                    ' rewritten file also loses its outer blanks.
                    sCont = sCont.Remove(sCont.LastIndexOf("...."), 4)
                    Dim oWrite As System.IO.StreamWriter
                    oWrite = System.IO.File.CreateText(CP_Const.sPathStartup & "\RiepilogoAggiornamenti.txt")
                    oWrite.Write(sCont)
                    oWrite.Flush()
                    oWrite.Close()
                End If
            End If

            ' In mode 5 the window was opened from the quote, so the cart tab is headed
            ' "Preventivo".
            If iTipoApertura = 5 Then
                tiCarrello.Header = "Preventivo"
            End If

            ' The recalls group is collapsed when the application name is "Catalogo Ricambi".
            If CP_Const.sNomeApp = "Catalogo Ricambi" Then
                gNascondiRichiami.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            ' Any failure of the steps above is shown with the exception's own message.
            MessageBox.Show(ex.Message, CP_Const.sNomeApp)
        Finally
            rm.ReleaseAllResources()
            rm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the chosen vehicle in the header button as brand, model and trim, with two spaces on
    ''' each side of the model. The brand image comes from the Eurotax make code ("ai_" image) in
    ''' originals mode and from the catalogue manufacturer id otherwise. Both fall back to NOLOGO
    ''' through CF.
    ''' </summary>
    Private Sub mostraButtonVeicolo()
        tVeicoloSel.Text = sManuName & String.Format("  {0}  ", sModName) & sCarName
        Dim bitmap As New System.Windows.Media.Imaging.BitmapImage()
        bitmap.BeginInit()
        If isSoloOriginali Then
            bitmap.UriSource = New Uri(CF.getImgBrandWithReturnAI(sManuID, ""), UriKind.RelativeOrAbsolute)
        Else
            bitmap.UriSource = New Uri(CF.getImgBrand(sManuID), UriKind.RelativeOrAbsolute)
        End If
        bitmap.EndInit()
        iMarca.Source = bitmap
        bVeicoloSelezionato.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' apriServizioSpecial is called before the popup is shown. ShowDialog then blocks until the
    ''' popup is closed. The wait cursor set here is not reset in this method.
    ''' </summary>
    Private Sub apriServizioSpecialIntro()
        Me.Cursor = CP_Const.curClock
        wPopWait = New PopWait(False, False)
        wPopWait.Owner = Me
        apriServizioSpecial()
        wPopWait.ShowDialog()
    End Sub

    ''' <summary>
    ''' sPassReturn is passed by reference to the check and to the password popup. After OK, a
    ''' passing check opens the service only when tds does not exist yet; a failing check asks for
    ''' the password. Cancelling closes the window only when bChiudi is True.
    ''' </summary>
    Private Sub impostaDatiAzienda(ByRef sPassReturn As String, c As ClassCrypt, bChiudi As Boolean)
        Dim popDati As New PopDatiAzienda()
        popDati.Owner = Me
        GridPrincipale.Opacity = 0.50
        popDati.ShowDialog()

        ' On OK the preliminary check is run again on the data just entered.
        If popDati.DialogResult = True Then
            If c.controlliPreliminari(CP_Const.sPathDati, "", sPassReturn, False) Then
                If tds Is Nothing Then apriServizioSpecialIntro()
            Else
                impostaPassword(False, sPassReturn)
            End If
        Else
            If bChiudi = True Then
                Me.Close()
                Exit Sub
            End If
        End If

        GridPrincipale.Opacity = 1
        popDati = Nothing
    End Sub

    ''' <summary>
    ''' The password popup receives the data folder, sPassReturn and the opening mode. OK opens the
    ''' service; any other result closes the window and returns. bOpacizza dims the grid only when
    ''' the caller has not already dimmed it.
    ''' </summary>
    Private Sub impostaPassword(ByVal bOpacizza As Boolean, ByRef sPassReturn As String)
        Dim popPassw As New PopClerkParts_Main(CP_Const.sPathDati, sPassReturn, False, iTipoApertura)
        popPassw.Owner = Me
        popPassw.WindowStartupLocation = WindowStartupLocation.CenterOwner
        If bOpacizza = True Then GridPrincipale.Opacity = 0.5
        popPassw.ShowDialog()
        If popPassw.DialogResult = True Then
            apriServizioSpecialIntro()
        Else
            Me.Close()
            Exit Sub
        End If
        If bOpacizza = True Then GridPrincipale.Opacity = 1
        popPassw = Nothing
    End Sub

#Region "Rintracciamento Veicoli"

    ''' <summary>
    ''' Switches the brands list between its two states. The state is read from the toggle's image:
    ''' NOLOGO means the short list is shown. The short list is then replaced by the complete one
    ''' (the Eurotax collection in originals mode, all the service's manufacturers otherwise), and
    ''' the image becomes Accept. Otherwise the list goes back to the DB one and the image to
    ''' NOLOGO. Either way the grids are emptied.
    ''' </summary>
    Private Sub bElCompleto_Click(sender As Object, e As RoutedEventArgs) Handles bElCompleto.Click
        Try
            Me.Cursor = CP_Const.curClock

            Dim sUri As String = iElCompleto.Source.ToString
            Dim binding As BindingExpression = lbMarche.GetBindingExpression(ItemsControl.ItemsSourceProperty)
            Dim btemp As P_MarcheBase = binding.DataItem
            ' EndsWith is case-sensitive. The "Immagini/NOLOGO.png" set by valorizzaMarche ends
            ' with "NOLOGO.png", so it matches.
            If sUri.EndsWith("NOLOGO.png") Then
                sUri = "pack://application:,,,/CP_Resources;component/Immagini/Accept.png"
                If isSoloOriginali Then
                    btemp.GetDataFromCollection_AI()
                Else
                    Dim selMar As New A4Library.ParamVehicleManufacturers3
                    selMar.LinkingTargetType = clCarType.LinkedTargetType
                    selMar.CountriesCarSelection = CP_Const.CountriesCarSelection
                    selMar.CountryGroupFlag = CP_Const.CountryGroupFlag
                    selMar.EvalFavor = CP_Const.EvalFavor
                    selMar.FavouredList = Convert.ToInt32(CP_Const.FavouredList)
                    CF.setExternalIP()
                    Dim toRet As Dictionary(Of Long, String) = tds.GetManufacturers(selMar)
                    btemp.GetDataFromCollection(toRet)
                End If
            Else
                sUri = "pack://application:,,,/CP_Resources;component/Immagini/NOLOGO.png"
                If isSoloOriginali Then
                    btemp.GetDataFromDB_AI()
                Else
                    btemp.GetDataFromDB()
                End If
            End If
            Dim bitmap As New System.Windows.Media.Imaging.BitmapImage()
            bitmap.BeginInit()
            bitmap.UriSource = New Uri(sUri, UriKind.Absolute)
            bitmap.EndInit()
            iElCompleto.Source = bitmap
            bitmap = Nothing

            ' The models and trims of the previous list no longer match the brands shown, so the
            ' grids are emptied.
            SvuotaGrid()
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The type tab's zero-based index becomes the one-based carType: the first tab gives "1". The
    ''' handler does nothing until clCarType exists.
    ''' </summary>
    Private Sub tcTipo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tcTipo.SelectionChanged

        If sender IsNot Nothing Then
            If clCarType IsNot Nothing Then
                Dim tcTipo As TabControl = sender
                clCarType.carType = (tcTipo.SelectedIndex + 1).ToString()
                valorizzaMarche()
            End If
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Fills the brands list for the mode and the car type. Originals mode hides the catalogue
    ''' controls, disables the comparatives search, moves the brands panel up and loads the Eurotax
    ''' brands. Type "1" shows the complete-list toggle reset to the short list and loads the DB
    ''' list. Type "2" hides the toggle and loads all the service's manufacturers. Any other type
    ''' reloads no brands but still empties the grids. Nothing at all happens while lbMarche is
    ''' Nothing.
    ''' </summary>
    Private Sub valorizzaMarche()
        Try
            If lbMarche IsNot Nothing Then
                Me.Cursor = CP_Const.curClock
                Dim binding As BindingExpression = lbMarche.GetBindingExpression(ItemsControl.ItemsSourceProperty)
                Dim btemp As P_MarcheBase = binding.DataItem
                If isSoloOriginali Then
                    bdTecdoc.Visibility = Visibility.Hidden
                    iTecdoc.Visibility = Visibility.Hidden
                    cbCercaComparative.IsEnabled = False
                    tDescrizioneComparative.Text = "Inserito un codice Originale (OE) restituirà il prezzo"
                    tcTipo.Visibility = Visibility.Hidden
                    rTipo.Visibility = Visibility.Hidden

                    ' Only the top margins change, plus gMarche's bottom one. The other sides keep
                    ' their values from the layout.
                    bdMarche.Margin = New Thickness(bdMarche.Margin.Left, 15, bdMarche.Margin.Right, bdMarche.Margin.Bottom)
                    gMarche.Margin = New Thickness(gMarche.Margin.Left, 22, gMarche.Margin.Right, -35)

                    tcMarche.Visibility = Visibility.Hidden
                    iElCompleto.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CP_Resources;component/Immagini/NOLOGO.png", UriKind.Absolute))

                    btemp.GetDataFromDB_AI()
                Else
                    If clCarType.carType = "1" Then
                        bElCompleto.Visibility = Visibility.Visible
                        iElCompleto.Visibility = Visibility.Visible
                        lbMarche.Margin = New Thickness(0, 49, 0, lbMarche.Margin.Bottom)

                        Dim bitmap As New System.Windows.Media.Imaging.BitmapImage()
                        bitmap.BeginInit()
                        bitmap.UriSource = New Uri("pack://application:,,,/CP_Resources;component/Immagini/NOLOGO.png", UriKind.Absolute)
                        bitmap.EndInit()
                        iElCompleto.Source = bitmap
                        bitmap = Nothing

                        btemp.GetDataFromDB()
                    ElseIf clCarType.carType = "2" Then
                        bElCompleto.Visibility = Visibility.Hidden
                        iElCompleto.Visibility = Visibility.Hidden
                        lbMarche.Margin = New Thickness(0, 5, 0, lbMarche.Margin.Bottom)
                        Dim slectNew As New A4Library.ParamVehicleManufacturers3
                        slectNew.LinkingTargetType = clCarType.LinkedTargetType
                        slectNew.CountriesCarSelection = CP_Const.CountriesCarSelection
                        slectNew.CountryGroupFlag = CP_Const.CountryGroupFlag
                        slectNew.EvalFavor = CP_Const.EvalFavor
                        slectNew.FavouredList = Convert.ToInt32(CP_Const.FavouredList)
                        CF.setExternalIP()
                        Dim toRet As Dictionary(Of Long, String) = tds.GetManufacturers(slectNew)
                        btemp.GetDataFromCollection(toRet)
                    End If
                End If
                ' The models and trims of the previous brands are cleared in every branch.
                SvuotaGrid()
            End If
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' A new brand resets the search and stores sManuID and sManuName from the list's current item.
    ''' Unless the engine-code panel is shown, it then reloads the brand's models, from Eurotax in
    ''' originals mode and from the catalogue otherwise, and empties the trims.
    ''' </summary>
    Private Sub lbMarche_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbMarche.SelectionChanged
        Me.Cursor = CP_Const.curClock
        Try
            ' CurrentPosition is -1 when the list has no current item, as after it is cleared, and
            ' then nothing is done.
            If lbMarche.Items.CurrentPosition >= 0 Then
                darnovRicerca()


                Dim bCurr As P_MarcaBase
                bCurr = lbMarche.Items.CurrentItem
                sManuID = bCurr.manuID.Trim
                sManuName = bCurr.nomeMarca.Trim
                lbMarche.Cursor = CP_Const.curClock
                If SpCodMotore.Visibility = Visibility.Hidden Then
                    Dim binding As BindingExpression = dg1.GetBindingExpression(ItemsControl.ItemsSourceProperty)
                    Dim btemp As P_Modello = binding.DataItem
                    If isSoloOriginali Then
                        btemp.GetDataFromCollectionAI(sManuID)
                    Else
                        Dim selModels As New A4Library.ParamVehicleModels3
                        selModels.LinkingTargetType = clCarType.LinkedTargetType
                        selModels.CountriesCarSelection = CP_Const.CountriesCarSelection
                        selModels.CountryGroupFlag = CP_Const.CountryGroupFlag
                        selModels.EvalFavor = CP_Const.EvalFavor
                        selModels.FavouredList = Convert.ToInt32(CP_Const.FavouredList)
                        selModels.ManuId = sManuID
                        CF.setExternalIP()
                        Dim models As List(Of A4Library.A4VehicleModels) = tds.GetVehicleModels3(selModels)

                        btemp.GetDataFromCollection(models)
                    End If

                    Dim binding2 As BindingExpression = dg2.GetBindingExpression(ItemsControl.ItemsSourceProperty)
                    Dim btemp2 As P_Allestimento = binding2.DataItem
                    btemp2.SvuotaColllection()
                End If
                lbMarche.Cursor = Cursors.Arrow
            End If
        Catch ex As Exception
            lbMarche.Cursor = Cursors.Arrow
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub

    Private Sub collectionChangedInDG1()
        If dg1.Items.Count > 0 Then
            ' UpdateLayout makes the grid build its rows for the new items before ScrollIntoView
            ' looks for the first one.
            dg1.UpdateLayout()
            dg1.ScrollIntoView(dg1.Items.Item(0))
        End If
    End Sub

    ''' <summary>
    ''' The model comes from the selection change itself. Originals mode loads the model's Eurotax
    ''' types into dg2. The catalogue loads the model's vehicles, and an empty result leaves dg2 as
    ''' it was.
    ''' </summary>
    Private Sub dg1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg1.SelectionChanged
        Me.Cursor = CP_Const.curClock
        Try
            If dg1.Items.CurrentPosition >= 0 Then
                Dim bCurr As P_ModelloItem
                ' A change with no added item makes Item(0) throw; the Catch below shows the
                ' service message.
                bCurr = e.AddedItems.Item(0)
                If bCurr Is Nothing = False Then
                    darnovRicerca()

                    sModId = bCurr.ModId
                    sModName = bCurr.Modello
                    Dim binding As BindingExpression = dg2.GetBindingExpression(ItemsControl.ItemsSourceProperty)
                    Dim btemp As P_Allestimento = binding.DataItem
                    If isSoloOriginali Then
                        btemp.GetData_A4VehicleSemplifiedAI(sManuID, sModId)
                    Else
                        Dim ltemp As List(Of A4Library.A4VehiclesByIds) = veicoliDelModello(sModId)
                        If ltemp.Count > 0 Then
                            btemp.GetData_A4VehiclesByIds(ltemp)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The catalogue's trims of model modId of the brand sManuID for the car type, asked 25 at a time.
    ''' </summary>
    Private Function veicoliDelModello(modId As String) As List(Of A4Library.A4VehiclesByIds)
        Dim ltemp As New List(Of A4Library.A4VehiclesByIds)
        Dim vic As New A4Library.ParamVehicleIdsByCarTypeManuIdModelIdCriteria3
        vic.LinkedTargetType = clCarType.LinkedTargetType
        vic.manuId = sManuID
        vic.modId = modId
        CF.setExternalIP()
        Dim cic As List(Of A4Library.A4VehicleIdsByCarTypeManuIdModelIdCriteria3) = tds.GetVehicleIdsByCriteria(vic)
        If cic IsNot Nothing AndAlso cic.Count > 0 Then
            ' Integer division gives the number of requests minus one. For example, 60 ids give 60
            ' \ 25 = 2, so indexes 0 to 2 send 25, 25 and 10 ids.
            For IndexRichieste As Integer = 0 To cic.Count \ 25
                ltemp.AddRange(get25vehicles(cic.Select(Function(f) CType(f.carId, Integer?)).Skip(IndexRichieste * 25).Take(25).ToArray))
            Next
        End If
        Return ltemp
    End Function

    ''' <summary>
    ''' Asks the trims of up to 25 catalogue ids with their engine codes and details. A failure or
    ''' an empty answer yields an empty list, so that batch is left out without any message.
    ''' </summary>
    Private Function get25vehicles(l As Integer?()) As List(Of A4Library.A4VehiclesByIds)
        Dim toRet As New List(Of A4Library.A4VehiclesByIds)
        Try
            Dim selParam As New A4Library.ParamVehicleByIds2
            selParam.CarIds = l
            selParam.MotorCodes = True
            selParam.VehicleDetails2 = True
            CF.setExternalIP()
            Dim s1 As List(Of A4Library.A4VehiclesByIds) = tds.GetVehicleByIds3(selParam)
            If s1 IsNot Nothing AndAlso s1.Count > 0 Then
                toRet.AddRange(s1)
            End If
        Catch ex As Exception

        End Try
        Return toRet
    End Function

    Private Sub collectionChangedInDG2()
        If dg2.Items.Count > 0 Then
            dg2.UpdateLayout()
            dg2.ScrollIntoView(dg2.Items.Item(0))
        End If
    End Sub

    ''' <summary>
    ''' The lens of a trims row walks up from the clicked element to its DataGridRow. It then reads
    ''' the vehicle id from the cell at index 1, which must contain a TextBlock.
    ''' </summary>
    Private Sub lenteDettagli_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim grid1 As Grid = sender
        Dim dgr As System.Windows.Controls.DataGridRow = CF.FindVisualParent(Of System.Windows.Controls.DataGridRow)(grid1)
        If dgr IsNot Nothing Then
            Dim cellsPresnter As System.Windows.Controls.Primitives.DataGridCellsPresenter = CF.FindVisualChild(Of System.Windows.Controls.Primitives.DataGridCellsPresenter)(dgr)
            ' ContainerFromIndex counts from zero, so index 1 is the row's second cell.
            Dim dgCell As System.Windows.Controls.DataGridCell = cellsPresnter.ItemContainerGenerator.ContainerFromIndex(1)

            Dim cpTemp As TextBlock = dgCell.Content
            Dim sIdVeicolo As String = cpTemp.Text.Trim
            ' A compared trim carries its own model, which the originals look-up needs.
            Dim riga As P_AllestimentoItem = TryCast(dgr.Item, P_AllestimentoItem)
            dettagliVeicolo(sIdVeicolo, If(riga Is Nothing, "", riga.ModId))
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The header button shows the details of the chosen vehicle with the current model sModId.
    ''' </summary>
    Private Sub bVeicoloSelezionato_Click(sender As Object, e As RoutedEventArgs)
        dettagliVeicolo(sCarID)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Originals mode looks up the Eurotax types of the make and model (modId, or sModId when it is
    ''' empty) and shows the type whose trimmed national code equals id. After the popup it also
    ''' sets sCarName and sMotorCodes (the body) from that type, even when reached from a row's
    ''' lens. The catalogue path asks the vehicle by its numeric id and shows the first answer.
    ''' </summary>
    Private Sub dettagliVeicolo(id As String, Optional modId As String = "")
        Me.Cursor = CP_Const.curClock
        Try
            If isSoloOriginali Then
                Dim pe As New A4Library.Originals.Eurotax.ParamEurotaxByMakeAndModel
                pe.MakeCode = sManuID
                pe.ModelCode = If(modId = "", sModId, modId)

                Dim itemsT As net.telvodorsrl.functions.A4EurotaxModelType() = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxModelTypesByMakeModels(pe)
                If itemsT IsNot Nothing AndAlso itemsT.Count > 0 Then
                    ' SingleOrDefault throws when two types share the code; the Catch then shows
                    ' the service message.
                    Dim selVei As net.telvodorsrl.functions.A4EurotaxModelType = itemsT.SingleOrDefault(Function(o) o.NationalVehicleCode.Trim = id)
                    If selVei IsNot Nothing Then
                        Dim b1 As P_AllestimentoItem = P_Allestimento.getVeicolo(selVei)

                        GridPrincipale.Opacity = 0.5
                        Dim pd As New PopDettagli(Nothing, CF.getImgBrandWithReturnAI(sManuID, ""), b1, New String() {sManuName, sModName, If(selVei.TypeDescription Is Nothing, "", selVei.TypeDescription.Trim), id})
                        pd.Owner = Me
                        pd.ShowDialog()
                        GridPrincipale.Opacity = 1
                        pd = Nothing

                        sCarName = If(selVei.TypeDescription Is Nothing, "", selVei.TypeDescription.Trim)
                        sMotorCodes = If(selVei.Body Is Nothing, "", selVei.Body.Trim)
                    End If
                End If
            Else
                ' A non-numeric id fails in the conversion and is reported through the same
                ' service message.
                Dim arrInt As Integer?() = {CType(id, Integer?)}
                Dim s1 As New A4Library.ParamVehicleByIds2
                s1.Axles = False
                s1.Cabs = False
                s1.CarIds = arrInt
                s1.CountryGroupFlag = CP_Const.CountryGroupFlag
                s1.CountryUserSetting = CP_Const.CountryUserSetting
                s1.MotorCodes = True
                s1.SecondaryTypes = False
                s1.VehicleDetails2 = True
                s1.VehicleTerms = False
                s1.Wheelbases = False
                CF.setExternalIP()
                Dim vs1 As List(Of A4Library.A4VehiclesByIds) = tds.GetVehicleByIds3(s1)
                If vs1 IsNot Nothing AndAlso vs1.Count > 0 Then
                    Dim b1 As A4Library.A4VehiclesByIds = vs1(0)

                    GridPrincipale.Opacity = 0.5
                    Dim pD As New PopDettagli(b1, CF.getImgBrand(sManuID), Nothing, Nothing)
                    pD.Owner = Me
                    pD.ShowDialog()
                    GridPrincipale.Opacity = 1
                    pD = Nothing
                End If
            End If


        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        Me.Cursor = Cursors.Arrow
    End Sub

#End Region

End Class
