' Builds the parts search window, prepares the data path and opens the catalog service client,
' then sets the visible tabs and buttons for an opening mode and loads the vehicle passed as a
' comma-separated string. The client is kept in tds. valorizzaVeicolo and operazioniPreliminari2
' both call it, so the client must be created before either runs. The constructor that takes a
' mode creates the client on the UI thread, showing a dialog first when the preliminary checks
' fail. apriServizioSpecial creates it on a BackgroundWorker instead, and updateTecdocService
' stores it and finishes setup once the worker completes.
Imports net.telvodorsrl
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel
Imports net.telvodorsrl.ServiceScheduledTree
Imports net.telvodorsrl.functions
Imports A4Library

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

#Region "Dichiarazioni"
    ''' <summary>
    ''' Service client, Nothing until apriServizio or updateTecdocService assigns it; any call
    ''' through it before then fails.
    ''' </summary>
    Dim tds As A4TecdocService2 = Nothing
    Dim clCarType As New P_CarType
    ''' <summary>
    ''' Defaults to "1" and is replaced by the fourth field of the vehicle string when that field is
    ''' present.
    ''' </summary>
    Dim sCarTypeIniziale As String = "1"
    Dim sPotenza As String = ""
    Dim sManuName As String = ""
    Dim sModName As String = ""
    Dim sCarName As String = ""
    Dim dDaData As Date = Date.MinValue
    Dim dAData As Date = Date.MinValue
    Dim sMotorCodes As String = ""
    Dim sManuID As String = ""
    Dim sModId As String = ""
    Dim sCarID As String = ""
    ''' <summary>
    ''' Set to the same value as sCarID whenever valorizzaVeicolo splits a vehicle string.
    ''' </summary>
    Dim sCarID_Speciale As String = ""
    Dim lAssemblyGroupNodeId As Long = 0
    Dim lAssemblyGroupNodeIdTree As Long = 0

    Dim tiLastSel As TabItem = Nothing
    Dim bApertoDaClerk As Boolean = False
    Dim tipiTagliandiDatiMeccanici As net.telvodorsrl.ServiceScheduled.AutoDataScheduledOperationsTypes() = Nothing
    Dim rx As net.telvodorsrl.RichiamiServices.RichiamiXML = Nothing
    Dim sTipoTagliandi As String = ""

    Public Event stampaCarrello As stampaCarrelloEventHandler
    Public Event stampaTagliandi As stampaTagliandiEventHandler
    Public Event stampaRichiami As stampaRichiamiEventHandler
    Public Event insRigaPreventivo As insRigaPreventivoEventHandler

    ''' <summary>
    ''' Opening mode set by operazioniPreliminari0: 1 and 2 hide the upper tabs, 3 and 5 hide the
    ''' vehicle tab, 4 keeps the layout, and 0 applies no changes.
    ''' </summary>
    Dim iTipoApertura As Integer = 0

    Dim _StringaReturn() As String = Nothing
    Dim _StringaVeicolo As String = ""
    Dim _StringheSelezione() As String = Nothing
    ''' <summary>
    ''' Set when mode 2 finds no recalls, just before the window closes, so the caller can read the
    ''' reason through Messaggio.
    ''' </summary>
    Dim _Messaggio As String = ""
    Dim _tipoPreventivo As Boolean = False
    Dim visAlbero As Visibility = Visibility.Collapsed
    Dim visArticoli As Visibility = Visibility.Collapsed
    Dim visTagliandi As Visibility = Visibility.Collapsed
    Dim visTempari As Visibility = Visibility.Collapsed
    Dim visRichiami As Visibility = Visibility.Collapsed
    Dim visCarrello As Visibility = Visibility.Collapsed
    Dim visTcTagliandi As Visibility = Visibility.Collapsed
    Dim visTcTempari As Visibility = Visibility.Collapsed
    Dim visTcRichiami As Visibility = Visibility.Collapsed
    Dim tiUltimoSelezionato As TabItem = Nothing
    Dim bw As BackgroundWorker = Nothing

    Dim wPopWait As PopWait = Nothing
    Dim sMessaggioServizio As String = "Servizio attualmente non disponibile, riprovare più tardi!"
    Friend Shared bTagliandiWDB As Boolean = True

    Dim lAllOli As New List(Of P_RicambiSpecialiItem)

    Dim xeTagListD As IEnumerable(Of XElement) = Nothing

    Dim xeCars As IEnumerable(Of XElement) = Nothing
    Dim xeCar As XElement = Nothing
    Dim xeCarsForClient As IEnumerable(Of XElement) = Nothing
    Dim xeCarForClient As XElement = Nothing

    Dim _vehiclePlateNumber As String = ""

    ''' <summary>
    ''' Shared flags, so a value set here applies to every instance of the window; isSoloOriginali
    ''' selects the lookup branch in valorizzaVeicolo.
    ''' </summary>
    Friend Shared Property isIxrovia As Boolean = False
    Friend Shared Property isAsconauto As Boolean = False
    Friend Shared Property isSoloOriginali As Boolean = False
#End Region


    Public Property VehiclePlateNumber As String
        Get
            Return _vehiclePlateNumber
        End Get
        Set(value As String)
            _vehiclePlateNumber = value
        End Set
    End Property

    Public ReadOnly Property StringaReturn As String()
        Get
            Return _StringaReturn
        End Get
    End Property

    Public ReadOnly Property Messaggio As String
        Get
            Return _Messaggio
        End Get
    End Property

    Public ReadOnly Property StringaVeicolo As String
        Get
            Return _StringaVeicolo
        End Get
    End Property

    Public ReadOnly Property StringheSelezione As String()
        Get
            Return _StringheSelezione
        End Get
    End Property

    Public ReadOnly Property tipoPreventivo As Boolean
        Get
            Return _tipoPreventivo
        End Get
    End Property

    ''' <summary>
    ''' Host-facing constructor. The application name is read through FindResource before
    ''' InitializeComponent, so it resolves from application-level resources rather than from this
    ''' window's XAML.
    ''' </summary>
    Public Sub New(ByVal iTipoAperturaPass As Integer, ByVal sVeicolo As String)
        bApertoDaClerk = True

        CF.ensureApplicationResources()
        CP_Const.sNomeApp = Me.FindResource("resAppName").ToString
        ' Bindings format numbers in the current culture, as the cart parses what is typed.
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)

        InitializeComponent()

        Try
            operazioniPreliminari1()

            'check e visualizzazione PopClerkParts_Main
            Dim cc As New ClassCrypt
            If tds Is Nothing Then
                Dim sMess As String = ""

                ' When the checks pass, the service opens directly. Otherwise the window is dimmed
                ' and a modal dialog decides: acceptance opens the service, and anything else
                ' closes the window and returns, skipping the rest of setup.
                If cc.controlliPreliminari(CP_Const.sPathDati, "", sMess, False) Then
                    apriServizio()
                    operazioniPreliminari0(iTipoAperturaPass, sVeicolo)
                Else
                    GridPrincipale.Opacity = 0.5

                    Dim PopClerkParts As New PopClerkParts_Main(CP_Const.sPathDati, sMess, True, iTipoAperturaPass)
                    PopClerkParts.ShowDialog()
                    ' DialogResult is a nullable Boolean; a dialog closed without setting it
                    ' yields Nothing, which the If treats as False, so the window closes.
                    If PopClerkParts.DialogResult Then
                        Me.Cursor = Cursors.Wait
                        apriServizio()
                        operazioniPreliminari0(iTipoAperturaPass, sVeicolo)
                        Me.Cursor = Cursors.Arrow
                    Else
                        Me.Close()
                        Return
                    End If
                    PopClerkParts = Nothing
                    GridPrincipale.Opacity = 1
                End If
            End If

            ' Runs after either branch that opened the service, because it reads version
            ' information through tds.
            operazioniPreliminari2()

            ' Only modes 4 and 5 keep the cart and recall print buttons; every mode loses the
            ' three conversion and company-data buttons below.
            If iTipoAperturaPass = 4 Then
                ''da chiusura del servizio
            ElseIf iTipoAperturaPass = 5 Then

            Else
                bStampaCarrello.Visibility = Visibility.Collapsed
                bStampaRichiami.Visibility = Visibility.Collapsed
            End If

            bTrasformaCarrelloInPreventivo.Visibility = Visibility.Collapsed
            bTrasformaCarrelloInOrdineFornitore.Visibility = Visibility.Collapsed
            bDatiAzienda.Visibility = Visibility.Collapsed

        Catch ex As Exception
            MessageBox.Show("Servizio temporaneamente non disponibile!", CP_Const.sNomeApp)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' A mode of 4 with a blank vehicle becomes 0, so no layout branch runs: for example (4, " ")
    ''' gives 0, while (4, "10,20,30") stays 4 and loads that vehicle. sVeicoloPass must not be
    ''' Nothing in mode 4, since Trim is called on it.
    ''' </summary>
    Private Sub operazioniPreliminari0(ByVal iTipoAperturaPass As Integer, ByVal sVeicoloPass As String)

        If iTipoAperturaPass = 4 AndAlso sVeicoloPass.Trim = "" Then
            iTipoApertura = 0 'da chiusura del servizio'
        Else
            iTipoApertura = iTipoAperturaPass
        End If

        bApertoDaClerk = True

        ' Modes 1 and 2 replace the upper tab strip with a title label. Mode 1 loads no vehicle
        ' and moves the recent-searches button into row 0.
        If iTipoApertura > 0 AndAlso iTipoApertura < 3 Then
            tcSuperior.Visibility = Visibility.Hidden
            spSuperior.Visibility = Visibility.Hidden
            bRipristinaMain.Visibility = Visibility.Hidden

            lSuperior.Visibility = Visibility.Visible

            If iTipoApertura = 1 Then
                lSuperior.Content = CP_Const.sNomeApp.ToUpper + " - " + "RICERCA VEICOLO"
                Grid.SetRow(bUltimeRicercheVeicoli, 0)
                bUltimeRicercheVeicoli.Margin = New Thickness(0, 8, 8, 0)

            ElseIf iTipoApertura = 2 Then
                valorizzaVeicolo(sVeicoloPass, iTipoApertura)
                lSuperior.Content = CP_Const.sNomeApp.ToUpper + " - " + "RICERCA RICHIAMI"
                ' An empty ControlTemplate makes the tab header render nothing, while the
                ' TabControl still shows the selected tab's content.
                tiRichiami.Template = New ControlTemplate
            End If

            tiVeicolo.Template = New ControlTemplate
            ' The negative top margin moves tcPrinc up into the space left by the hidden headers.
            tcPrinc.Margin = New Thickness(0, -25, 0, 6)

        ElseIf iTipoApertura = 3 Then
            bRipristinaMain.Visibility = Visibility.Hidden

            valorizzaVeicolo(sVeicoloPass, iTipoApertura)
            tiVeicolo.Template = New ControlTemplate
            tiVeicolo.Visibility = Visibility.Collapsed

        ElseIf iTipoApertura = 4 Then

            valorizzaVeicolo(sVeicoloPass, iTipoApertura)

        ElseIf iTipoApertura = 5 Then
            bRipristinaMain.Visibility = Visibility.Hidden

            valorizzaVeicolo(sVeicoloPass, iTipoApertura)
            tiVeicolo.Template = New ControlTemplate
            tiVeicolo.Width = 0

        End If

    End Sub

    ''' <summary>
    ''' Expects "manufacturer,model,car[,type]", for example "12,345,6789,2", which gives sManuID
    ''' "12", sModId "345", sCarID "6789" and sCarTypeIniziale "2". Fewer than three fields raises
    ''' an index error, which the Catch turns into the service message.
    ''' </summary>
    Private Sub valorizzaVeicolo(ByVal s As String, ByVal i As Integer)
        Try
            Dim sVeic() As String = s.Split(","c)
            sManuID = sVeic(0).Trim
            sModId = sVeic(1).Trim
            sCarID = sVeic(2).Trim : sCarID_Speciale = sCarID
            LoadFullSeachParts()
            If sVeic.Length > 3 Then sCarTypeIniziale = sVeic(3)

            ' In originals-only mode, names come from the brand, model and type lists, each
            ' matched on trimmed codes. A code with no match leaves that name unchanged.
            ' SingleOrDefault throws when a code matches twice, which ends in the Catch.
            If Clerk_Parts_Main.isSoloOriginali Then
                Dim brands() As A4EurotaxBrand = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxBrands
                If Not brands Is Nothing AndAlso brands.Count > 0 Then
                    Dim singleBrand = brands.SingleOrDefault(Function(b) b.MakeCode.Trim = sManuID)
                    If Not singleBrand Is Nothing Then
                        sManuName = If(singleBrand.MakeDescription Is Nothing, "", singleBrand.MakeDescription.Trim)
                        Dim mod_param As New A4Library.Originals.Eurotax.ParamEurotaxModels
                        mod_param.MakeCode = sManuID
                        Dim models() As net.telvodorsrl.functions.A4EurotaxModel = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxModels(mod_param)
                        If Not models Is Nothing AndAlso models.Count > 0 Then
                            Dim singleMod = models.SingleOrDefault(Function(m) m.ModelCode.Trim = sModId)
                            ' The manufacturer code, when present, is appended in brackets;
                            ' description "Golf" with code "1K" becomes "Golf  [1K]".
                            If singleMod IsNot Nothing Then sModName = If(singleMod.ModelDescription Is Nothing, "", singleMod.ModelDescription.Trim) & If(singleMod.ManufacturerCode IsNot Nothing AndAlso singleMod.ManufacturerCode.Trim <> "", "  [" & singleMod.ManufacturerCode.Trim & "]", "")
                            Dim mmt_param As New A4Library.Originals.Eurotax.ParamEurotaxByMakeAndModel
                            mmt_param.MakeCode = sManuID
                            mmt_param.ModelCode = sModId
                            Dim modelTypes() As net.telvodorsrl.functions.A4EurotaxModelType = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxModelTypesByMakeModels(mmt_param)
                            If Not modelTypes Is Nothing AndAlso modelTypes.Count > 0 Then
                                Dim singleType = modelTypes.SingleOrDefault(Function(mt) mt.NationalVehicleCode.Trim = sCarID)
                                If Not singleType Is Nothing Then
                                    sCarName = If(singleType.TypeDescription Is Nothing, "", singleType.TypeDescription.Trim)
                                    sMotorCodes = If(singleType.Body Is Nothing, "", singleType.Body.Trim)
                                End If
                            End If
                        End If
                    End If
                End If

            Else
                ' Otherwise sCarID must parse as an Integer, because CInt throws on non-numeric
                ' text. The request asks only for vehicle details and motor codes.
                Dim carIds() As Integer? = {CInt(sCarID)}
                '// set parameter
                Dim pv As New A4Library.ParamVehicleByIds2
                pv.Axles = False
                pv.Cabs = False
                pv.CarIds = carIds
                pv.CountryGroupFlag = CP_Const.CountryGroupFlag
                pv.CountryUserSetting = CP_Const.CountryUserSetting
                pv.MotorCodes = True
                pv.SecondaryTypes = False
                pv.VehicleDetails2 = True
                pv.VehicleTerms = False
                pv.Wheelbases = False
                '// fine parametri

                '// utilizzo il servizio restituendo la lista dei dati sul veicolo
                CF.setExternalIP()
                Dim vici = tds.GetVehicleByIds3(pv)
                If Not vici Is Nothing Then
                    ' Mode 2 fills recall data first. If rx.Intervals is empty, the method sets
                    ' the message, closes the window and returns before any name is assigned.
                    If i = 2 Then
                        Dim raa As New A4Library.TelvoDorServices.AbsoluteRepairAndServices
                        valorizzaRichiami(raa)
                        raa = Nothing
                        If rx.Intervals.Count = 0 Then
                            _Messaggio = "Nessun richiamo per questo veicolo!"
                            Me.Close()
                            Return
                        End If
                    End If

                    ' Names are taken from the first returned vehicle only.
                    sManuName = vici(0).VehicleDetails2.ManuName
                    sModName = vici(0).VehicleDetails2.ModelName
                    sCarName = vici(0).VehicleDetails2.TypeName

                    sMotorCodes = CF.getMotorCode(vici(0).MotorCodes)

                End If

            End If

        Catch ex As Exception
            ' A failure keeps whatever fields were already assigned before the exception.
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the client synchronously on the calling thread, so the UI blocks until the service
    ''' answers.
    ''' </summary>
    Private Sub apriServizio()
        CF.setExternalIP()
        tds = New A4TecdocService2
    End Sub


    ''' <summary>
    ''' Parameterless constructor. It does not create tds, leaves iTipoApertura at 0, and closes at
    ''' once when no network interface is available.
    ''' </summary>
    Public Sub New()

        Try
            Language = System.Windows.Markup.XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
            InitializeComponent()
            CP_Const.sNomeApp = Me.FindResource("resAppName").ToString

            If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() = False Then
                MessageBox.Show("Occorre avere la connessione ad internet!", CP_Const.sNomeApp)
                Me.Close()
                Return
            End If

            operazioniPreliminari1()

            ShowInTaskbar = True

            bStampaCarrello.Visibility = Visibility.Collapsed
            bTrasformaCarrelloInPreventivo.Visibility = Visibility.Collapsed
            bTrasformaCarrelloInOrdineFornitore.Visibility = Visibility.Collapsed

        Catch ex As Exception
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The local tds hides the field, so the field is assigned only in
    ''' the completion handler on the UI thread. On failure, the result carries the message and a
    ''' Nothing client.
    ''' </summary>
    Private Sub startTecdocService(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim tds As A4TecdocService2 = Nothing
        Dim msg As String = ""

        Try

            CF.setExternalIP()
            tds = New A4TecdocService2

        Catch ex As Exception
            msg = sMessaggioServizio
        End Try

        e.Result = New bgwObjects With {.sMess = msg, .tdsAsinc = tds}

    End Sub

    ''' <summary>
    ''' The worker was started from the UI thread, so this handler runs there and may touch
    ''' controls. Only an empty message counts as success: the client is stored, the handlers are
    ''' detached, the worker is disposed, setup finishes, and the wait popup is closed if one was
    ''' open.
    ''' </summary>
    Private Sub updateTecdocService(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Dim rs As bgwObjects = DirectCast(e.Result, bgwObjects)

        If rs.sMess = "" Then
            tds = rs.tdsAsinc
            RemoveHandler bw.DoWork, AddressOf startTecdocService
            RemoveHandler bw.RunWorkerCompleted, AddressOf updateTecdocService
            bw.Dispose()

            operazioniPreliminari2()

            If Not wPopWait Is Nothing Then
                wPopWait.Close()
                wPopWait = Nothing
            End If

            Me.Cursor = Cursors.Arrow
        Else
            MessageBox.Show(rs.sMess, CP_Const.sNomeApp)
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The handlers are attached before RunWorkerAsync so the completion event cannot be missed.
    ''' </summary>
    Private Sub apriServizioSpecial()

        bw = New BackgroundWorker
        AddHandler bw.DoWork, AddressOf startTecdocService
        AddHandler bw.RunWorkerCompleted, AddressOf updateTecdocService
        bw.RunWorkerAsync()

    End Sub

    Private Sub operazioniPreliminari1()

        ' Prepares the data path that the preliminary checks and the dialog read through
        ' CP_Const.sPathDati.
        CP_Const.valorizzaPath("", True)

    End Sub

    ''' <summary>
    ''' The version array must hold at least five elements, because indices 2 to 4 form the tooltip:
    ''' {"a","b","3","1","7"} gives "Service Version: 3.1.7". Every exception is swallowed, and
    ''' spLoghi is already visible if the failure comes only from the formatting.
    ''' </summary>
    Private Sub operazioniPreliminari2()

        Try
            CF.setExternalIP()
            Dim aVersione() As String = tds.GetPegasusVersionInfo
            spLoghi.Visibility = Visibility.Visible
            iTecdoc.ToolTip = String.Format("Service Version: {0}.{1}.{2}", aVersione(2), aVersione(3), aVersione(4))
        Catch ex As Exception

        End Try

    End Sub

End Class
