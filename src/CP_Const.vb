' Holds the application-wide settings, paths, connection string and lookup tables, plus a
' status-line event relay and a WPF value converter. valorizzaPath has to run before anything
' reads sConn, sPathDati, sPathConfig or sNumVer, because these start empty and are only filled
' there. The articleStates and ourBrands properties build their contents on first read and then
' reuse them. The image lists hold no default content and stay Nothing until a caller assigns
' them.
Imports System.Windows.Input

Module CP_Const
    Friend Const CountriesCarSelection As String = "IT"
    Friend Const CountryGroupFlag As Boolean = False
    Friend Const EvalFavor As Boolean = False
    Friend Const FavouredList As Boolean = False
    Friend Const Lang As String = "IT"
    Friend Const CountryUserSetting As String = "IT"

    ' path immagini oltre a quella comune
    Friend Const sPathImages As String = "pack://application:,,,/CP_Resources;component/"
    ' immagine del pulsante aggiorna anagrafiche (letta dallo XAML con x:Static, per questo Public)
    Public Const srcImgUpdate As String = sPathImages & "Immagini/update.png"

    ' tecdoc services
    Friend Const sDocsFromTecdoc As String = "https://webservice.tecalliance.services/pegasus-3-0/documents/YOUR_PROVIDER_ID/{0}/{1}"

    ' formato codice per le viste e formato listino
    Friend Const sFormatoCodice As String = "{1}{0}{2}{0}{3}{0}{4}{0}{5},{6},{7},{8}{0}{9}{0}"
    ''' <summary>
    ''' As in the code format above, {0} is the separator placed between fields. With "|" and values
    ''' a to e this gives "a|b|c|d|e|". The code format turns ten arguments into
    ''' "a|b|c|d|e,f,g,h|i|", joining the fifth to eighth fields with commas.
    ''' </summary>
    Friend Const sFormatoArticolo As String = "{1}{0}{2}{0}{3}{0}{4}{0}{5}{0}"

    ' millisecondi per il timer per la statusline
    Friend Const iSleep As Int32 = 3000

    ''' <summary>
    ''' These paths, the connection string and the version text stay empty until valorizzaPath fills
    ''' them.
    ''' </summary>
    Friend sConn As String = ""
    Friend sPathStartup As String = ""
    Friend sPathDati As String = ""
    Friend sPathConfig As String = ""

    Friend sNomeApp As String = ""
    Friend sNumVer As String = ""
    Friend curClock As Cursor = Nothing

    Friend LinkedTargetTypeValues() As String = {"P", "O", "A"}

    ''' <summary>
    ''' Derives every runtime path from the folder of the executing assembly. With an empty argument
    ''' the data folder is its DATI subfolder; otherwise the given folder is used as is. It then
    ''' makes sure the data folder and database exist, loads the XML configuration if present and
    ''' reads the version text. Unless told not to, it calls CF.aggiornaDB_Ricambi last, after sConn
    ''' already points at the chosen folder.
    ''' </summary>
    Friend Sub valorizzaPath(sPathDatiPass As String, Optional UpdateRichiamiDB As Boolean = True)

        sPathStartup = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        If sPathDatiPass = "" Then
            sPathDati = sPathStartup & "\DATI"
        Else
            sPathDati = sPathDatiPass
        End If
        sConn = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=16;Data Source=" & sPathDati & "\Ricambi.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"

        Dim sPassTxtUp As String = ""
        Dim sNome As String = "0.0.0.0"

        Try
            If Not System.IO.Directory.Exists(sPathDati) Then
                System.IO.Directory.CreateDirectory(sPathDati)
            End If
            ' The empty template is copied only when no Ricambi.mdb exists yet, so an existing
            ' database is never overwritten. Any error while creating the folder or copying is
            ' caught and ignored, and the method carries on.
            If System.IO.File.Exists(sPathStartup & "\Ricambi_VUOTO.mdb") AndAlso Not System.IO.File.Exists(sPathDati & "\Ricambi.mdb") Then
                System.IO.File.Copy(sPathStartup & "\Ricambi_VUOTO.mdb", sPathDati & "\Ricambi.mdb")
            End If
        Catch ex As Exception

        End Try

        sPathConfig = sPathDati & "\CONFIG_ABSOLUTE.XML"
        sPassTxtUp = sPathStartup & "\txtUpLoc_Absolute.txt"

        ' The configuration is read only when CONFIG_ABSOLUTE.XML already exists in the data
        ' folder.
        If System.IO.File.Exists(sPathConfig) Then
            ModConfigXML.SetGlobalVarList(GlobalIOMode.Input)
        End If

        Try
            If System.IO.File.Exists(sPassTxtUp) Then
                Dim iTxtUpLoc As System.IO.FileInfo
                iTxtUpLoc = New System.IO.FileInfo(sPassTxtUp)
                Using sr As System.IO.StreamReader = iTxtUpLoc.OpenText
                    sNome = sr.ReadLine().Trim
                End Using
                iTxtUpLoc = Nothing
            End If
        Catch ex As Exception

        End Try

        ' Strips the release prefix, so a line "Absolute_Release 2.3.1" gives sNumVer "2.3.1".
        sNome = sNome.Replace("Absolute_Release ", "")

        sNumVer = sNome

        If UpdateRichiamiDB Then
            CF.aggiornaDB_Ricambi()
        End If

    End Sub

    Private _articleStates As Dictionary(Of Long, String)
    ''' <summary>
    ''' Maps state codes to traffic-light images: 1 is green, 9 is red, and 0, 2, 5 to 8 and 10 to
    ''' 12 are yellow.
    ''' </summary>
    Friend ReadOnly Property articleStates As Dictionary(Of Long, String)
        Get
            If _articleStates Is Nothing Then
                valorizzaArticleStates()
            End If
            Return _articleStates
        End Get
    End Property

    Private Sub valorizzaArticleStates()
        _articleStates = New Dictionary(Of Long, String)
        _articleStates.Add(0, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(1, sPathImages & "Immagini/sem_verde.png")
        _articleStates.Add(10, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(11, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(12, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(2, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(5, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(6, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(7, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(8, sPathImages & "Immagini/sem_giallo.png")
        _articleStates.Add(9, sPathImages & "Immagini/sem_rosso.png")
    End Sub

    Private _ourBrands As List(Of Long)
    Friend ReadOnly Property ourBrands As List(Of Long)
        Get
            ' Filled by a remote service call on the first read. If the call or a conversion
            ' fails, the error is swallowed and the list keeps whatever was added before the
            ' failure, possibly nothing. Because the list is no longer Nothing, it is not fetched
            ' again.
            If _ourBrands Is Nothing Then
                valorizzaOurBrands()
            End If
            Return _ourBrands
        End Get
    End Property

    Private Sub valorizzaOurBrands()
        Try
            _ourBrands = New List(Of Long)
            Dim d As net.telvodorsrl.functions.AbsoluteFunctions
            d = New net.telvodorsrl.functions.AbsoluteFunctions()
            Dim r As net.telvodorsrl.functions.AbsoluteBrandInfo() = d.GetAbsoluteBrands()
            For Each br As net.telvodorsrl.functions.AbsoluteBrandInfo In r
                ' Each brand Id is trimmed and converted to Long. An Id that does not convert
                ' throws, which ends the loop through the catch below.
                _ourBrands.Add(CLng(br.Id.Trim))
            Next
            d = Nothing
            r = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private _sImgMarche As List(Of String) = Nothing
    Friend Property sImgMarche As List(Of String)
        Get
            Return _sImgMarche
        End Get
        Set(value As List(Of String))
            _sImgMarche = value
        End Set
    End Property

    Private _sImgParts As List(Of String) = Nothing
    Friend Property sImgParts As List(Of String)
        Get
            Return _sImgParts
        End Get
        Set(ValueImgParts As List(Of String))
            _sImgParts = ValueImgParts
        End Set
    End Property

    Private _sImgForn As List(Of String) = Nothing
    Friend Property sImgForn As List(Of String)
        Get
            Return _sImgForn
        End Get
        Set(value As List(Of String))
            _sImgForn = value
        End Set
    End Property

End Module

#Region "classe handleStatusLineRemote"

Public Module handleStatusLineRemoteMod
    Friend Event handleStatusLineRemoteEvent(bOk As Boolean)
    ''' <summary>
    ''' Relays a success flag to every handler of handleStatusLineRemoteEvent, so code elsewhere can
    ''' report a result without a reference to the status line.
    ''' </summary>
    Public Sub handleStatusLineRemote(bOkPass As Boolean)
        RaiseEvent handleStatusLineRemoteEvent(bOkPass)
    End Sub
End Module

#End Region

#Region "Classi Converters Image"

''' <summary>
''' Shows a value only when it parses as a number greater than zero, and then returns the original
''' untrimmed text. Nothing, zero, negatives and unparsable text (TryParse leaves 0) all become an
''' empty string: "15" shows "15", while "0" and "-2" show nothing. Parsing follows the current
''' culture's number format.
''' </summary>
Class ZeroStringEmptyConverter
    Implements System.Windows.Data.IValueConverter

    Friend Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As System.Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            If value Is Nothing Then
                Return ""
            End If
            Dim newValue As String
            newValue = value.ToString().Trim()
            Dim value0 As Double = 0
            Double.TryParse(newValue, value0)
            If value0 > 0 Then
                Return value.ToString()
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Friend Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As System.Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Returning UnsetValue means a two-way binding writes nothing back to its source.
        Return System.Windows.DependencyProperty.UnsetValue
    End Function
End Class


#End Region
