Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Common functions: cart selection, brand and supplier images, visual tree, keys, local
''' database, labour times, article criteria.
''' </summary>
Module CF

#Region "Carrello"
    ''' <summary>
    ''' Articles in the cart, keyed by brand name &amp; article number.
    ''' </summary>
    Friend SelectedSpareParts As New Dictionary(Of String, SelectedSparePart)

    Friend Function IsSparePartSelected(ByVal key As String) As Boolean
        Return SelectedSpareParts IsNot Nothing AndAlso SelectedSpareParts.ContainsKey(key)
    End Function
#End Region

#Region "Servizi"
    ''' <summary>
    ''' Called before every service call. No file of the program reads a value set here, so it
    ''' sets nothing.
    ''' </summary>
    Friend Sub setExternalIP()
    End Sub
#End Region

#Region "Marche"
    ''' <summary>
    ''' Eurotax make code -> {IDMarca of table P_MarcheBase, brand name}, filled when originals mode
    ''' starts (valorizzaCrossMarcheEurotax).
    ''' </summary>
    Friend ReadOnly lCrossMarcheEurotaxTecdocAI As New Dictionary(Of String, String())

    ''' <summary>
    ''' Fills lCrossMarcheEurotaxTecdocAI from the Eurotax brands and the brands of table P_MarcheBase.
    ''' A failure leaves it empty, and originals mode without brands.
    ''' </summary>
    Friend Sub valorizzaCrossMarcheEurotax()
        Dim marche As New Dictionary(Of String, String)
        Try
            Using connection As New OleDbConnection(CP_Const.sConn)
                connection.Open()
                Using command As New OleDbCommand("SELECT IDMarca, NomeMarca FROM P_MarcheBase;", connection)
                    Using dr As OleDbDataReader = command.ExecuteReader
                        Do While dr.Read
                            marche(dr("NomeMarca").ToString.Trim.ToUpper) = dr("IDMarca").ToString.Trim
                        Loop
                    End Using
                End Using
            End Using
            incrociaMarcheEurotax(A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxBrands, marche)
        Catch ex As Exception
            lCrossMarcheEurotaxTecdocAI.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Each Eurotax brand whose name, in capitals and without outer spaces, is a key of marche (the
    ''' table's names the same way -> IDMarca) goes into lCrossMarcheEurotaxTecdocAI under its make code.
    ''' </summary>
    Friend Sub incrociaMarcheEurotax(brands() As net.telvodorsrl.functions.A4EurotaxBrand, marche As Dictionary(Of String, String))
        lCrossMarcheEurotaxTecdocAI.Clear()
        If brands Is Nothing Then Return
        For Each b As net.telvodorsrl.functions.A4EurotaxBrand In brands
            Dim nome As String = If(b.MakeDescription, "").Trim
            If marche.ContainsKey(nome.ToUpper) Then
                lCrossMarcheEurotaxTecdocAI(b.MakeCode.Trim) = {marche(nome.ToUpper), nome}
            End If
        Next
    End Sub

    ''' <summary>
    ''' Eurotax make codes enabled for Ixrovia. Nothing in the program fills it.
    ''' </summary>
    Friend ReadOnly lMarcheIxrovia As New List(Of String)
#End Region

#Region "Immagini"
    ' Images of CP_Resources, as listed by OnInit in CP_Const.sImgMarche / sImgForn (lower-case keys):
    '   immagini/<manuId>.png      brand of the catalogue (TecDoc manufacturer id)
    '   immagini/ai_<makeCode>.png brand in originals mode (Eurotax make code)
    '   imgfornam/<brandNo>.png    brand of a parts supplier
    ' An image that is not listed gives the default, and an empty default gives immagini/NOLOGO.png.

    Friend Function getImgBrand(ByVal manuId As String) As String
        Return immagine(CP_Const.sImgMarche, "immagini/" & manuId & ".png", "")
    End Function

    Friend Function getImgBrandWithReturn(ByVal manuId As String, ByVal defaultImg As String) As String
        Return immagine(CP_Const.sImgMarche, "immagini/" & manuId & ".png", defaultImg)
    End Function

    Friend Function getImgBrandWithReturnAI(ByVal manuId As String, ByVal defaultImg As String) As String
        Return immagine(CP_Const.sImgMarche, "immagini/ai_" & manuId & ".png", defaultImg)
    End Function

    Friend Function getImgPartBrand(ByVal brandNo As Long) As String
        Return immagine(CP_Const.sImgForn, "imgfornam/" & brandNo.ToString & ".png", "")
    End Function

    Private Function immagine(ByVal lista As List(Of String), ByVal percorso As String, ByVal defaultImg As String) As String
        Dim sUri As String = CP_Const.sPathImages & percorso.ToLowerInvariant
        ' The lists are filled in OnInit of the main window.
        If lista IsNot Nothing AndAlso lista.Contains(sUri) Then
            Return sUri
        End If
        If defaultImg = "" Then defaultImg = "immagini/NOLOGO.png"
        Return CP_Const.sPathImages & defaultImg
    End Function
#End Region

#Region "Albero visuale"
    Friend Function FindVisualParent(Of T As Class)(ByVal child As DependencyObject) As T
        Dim o As DependencyObject = child
        Do While o IsNot Nothing
            Dim trovato As T = TryCast(o, T)
            If trovato IsNot Nothing Then Return trovato
            o = VisualTreeHelper.GetParent(o)
        Loop
        Return Nothing
    End Function

    Friend Function FindVisualChild(Of T As Class)(ByVal parent As DependencyObject) As T
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
            Dim trovato As T = TryCast(child, T)
            If trovato Is Nothing Then trovato = FindVisualChild(Of T)(child)
            If trovato IsNot Nothing Then Return trovato
        Next
        Return Nothing
    End Function
#End Region

#Region "Tastiera"
    ''' <summary>
    ''' "invio" for Enter, the upper-case letter or the digit (also from the numeric keypad) for a
    ''' letter or digit key, "" otherwise. Upper case because the lists jumped by Me_KeyUp hold
    ''' upper-case names and StartsWith is case-sensitive.
    ''' </summary>
    Friend Function controllaKey(ByVal k As Key) As String
        Select Case k
            Case Key.Enter
                Return "invio"
            Case Key.A To Key.Z
                Return k.ToString
            Case Key.D0 To Key.D9
                Return (k - Key.D0).ToString
            Case Key.NumPad0 To Key.NumPad9
                Return (k - Key.NumPad0).ToString
            Case Else
                Return ""
        End Select
    End Function
#End Region

#Region "Veicolo"
    ''' <summary>
    ''' The engine codes of a vehicle joined by ", "; none gives "".
    ''' </summary>
    Friend Function getMotorCode(ByVal motorCodes As IEnumerable(Of String)) As String
        If motorCodes Is Nothing Then Return ""
        Return String.Join(", ", motorCodes)
    End Function
#End Region

#Region "Risorse"
    ''' <summary>
    ''' For windows opened by a host program: creates the program's Application when there is none
    ''' and merges the shared resource dictionary into it once. That Application ends only on an
    ''' explicit Shutdown, so the host can open the windows again after closing them.
    ''' </summary>
    Friend Sub ensureApplicationResources()
        If System.Windows.Application.Current Is Nothing Then
            Dim app As New Application() With {.ShutdownMode = ShutdownMode.OnExplicitShutdown}
        End If
        If System.Windows.Application.Current.TryFindResource("resAppName") Is Nothing Then
            Dim rd As New ResourceDictionary()
            rd.Source = New Uri("pack://application:,,,/Clerk_Parts;component/ClerkPartsResources.xaml", UriKind.Absolute)
            System.Windows.Application.Current.Resources.MergedDictionaries.Add(rd)
        End If
    End Sub
#End Region

#Region "Database locale"
    ''' <summary>
    ''' Brings DATI\Ricambi.mdb up to the tables the program reads: P_MarcheBase and
    ''' P_UltimeRicerche. When the file is missing (no empty template beside the program) it is
    ''' created through ADOX. Jet OLEDB runs only on Windows in a 32-bit process; any failure is
    ''' ignored, as in valorizzaPath.
    ''' </summary>
    Friend Sub aggiornaDB_Ricambi()
        Try
            If Not System.IO.File.Exists(CP_Const.sPathDati & "\Ricambi.mdb") Then
                Dim cat As Object = CreateObject("ADOX.Catalog")
                cat.Create(CP_Const.sConn)
                cat.ActiveConnection.Close()
                cat = Nothing
            End If
            Using connection As New OleDbConnection(CP_Const.sConn)
                connection.Open()
                creaTabella(connection, "P_MarcheBase", "CREATE TABLE P_MarcheBase (IDMarca TEXT(50), NomeMarca TEXT(100), ImgPath TEXT(255))")
                creaTabella(connection, "P_UltimeRicerche", "CREATE TABLE P_UltimeRicerche (ID COUNTER PRIMARY KEY, manuId DOUBLE, modId DOUBLE, carId DOUBLE, manuName TEXT(255), modName TEXT(255), carName TEXT(255), daData DATETIME, aData DATETIME, motorCodes MEMO, carType TEXT(10), potenza TEXT(50))")
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Sub creaTabella(ByVal connection As OleDbConnection, ByVal nome As String, ByVal ddl As String)
        Dim t As DataTable = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, nome, "TABLE"})
        If t.Rows.Count = 0 Then
            Using command As New OleDbCommand(ddl, connection)
                command.ExecuteNonQuery()
            End Using
        End If
    End Sub
#End Region

#Region "Tempi"
    ''' <summary>
    ''' Labour time: hours in hundredths ("1,5", current culture) in the tempario form "h:mm 1:30".
    ''' The callers pass bCentesimi True.
    ''' </summary>
    Friend Function sessantesimi(ByVal s As String, ByVal bCentesimi As Boolean) As String
        Dim minuti As Long = CLng(Math.Round(Double.Parse(s) * 60))
        Return String.Format("h:mm {0}:{1:00}", minuti \ 60, minuti Mod 60)
    End Function

    ''' <summary>
    ''' Width of s in the default text font at the given size.
    ''' </summary>
    Friend Function getWidthOfString(ByVal s As String, ByVal fontSize As Double) As Double
        Dim ft As New FormattedText(s, Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                                    New Typeface(SystemFonts.MessageFontFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal),
                                    fontSize, Brushes.Black, 1.0)
        Return ft.Width
    End Function
#End Region

#Region "Criteri articoli"
    ' criteri: criterion name -> (value -> width of the value text).

    ''' <summary>
    ''' Adds the value under the criterion, creating the criterion when missing. An existing value
    ''' keeps its first width (the callers pass bSostituisci False).
    ''' </summary>
    Friend Sub aggiungiCriterio(ByVal nome As String, ByVal valore As String, ByVal larghezza As Double, ByVal criteri As Dictionary(Of String, Dictionary(Of String, Double)), ByVal bSostituisci As Boolean)
        If Not criteri.ContainsKey(nome) Then
            criteri.Add(nome, New Dictionary(Of String, Double))
        End If
        If Not criteri(nome).ContainsKey(valore) Then
            criteri(nome).Add(valore, larghezza)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the criteria with at least two values, the only ones that tell the rows of r apart.
    ''' </summary>
    Friend Function soloCriteriUtili(ByVal criteri As Dictionary(Of String, Dictionary(Of String, Double)), ByVal r As P_RicambiItem) As Dictionary(Of String, Dictionary(Of String, Double))
        Dim utili As New Dictionary(Of String, Dictionary(Of String, Double))
        For Each cr In criteri
            If cr.Value.Count > 1 Then
                utili.Add(cr.Key, cr.Value)
            End If
        Next
        Return utili
    End Function

    ''' <summary>
    ''' Adds the standard criterion "Descrizione" (the rows' article names) when the rows of r have
    ''' more than one.
    ''' </summary>
    Friend Function aggiungiStandard(ByVal criteri As Dictionary(Of String, Dictionary(Of String, Double)), ByVal r As P_RicambiItem) As Dictionary(Of String, Dictionary(Of String, Double))
        Dim nomi = (From d In r.RicambiItemList Select d.articleName).Distinct.ToList
        If nomi.Count > 1 Then
            For Each n As String In nomi
                aggiungiCriterio("Descrizione", n, getWidthOfString(n, 10), criteri, False)
            Next
        End If
        Return criteri
    End Function
#End Region

End Module
