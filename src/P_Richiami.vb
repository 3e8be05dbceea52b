' Holds one record as ten text fields plus a list of P_RichiamiIntervalliTelaio entries. The
' constructor fills only the text fields, so callers add the intervals to Richiami_2List
' afterwards. Nothing is validated: any string, including an empty one, is accepted.
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Collections.ObjectModel

Public Class P_Richiami
    ' IMPLEMENTAZIONE PROPERTY MODIFICATION AUTOMATICA
    Public Property id As String = ""
    Public Property Costruttore As String = ""
    Public Property Marca As String = ""
    Public Property Riferimento As String = ""
    Public Property Veicoli As String = ""
    Public Property Modello As String = ""
    Public Property NoteAggiuntive As String = ""
    Public Property Difetto As String = ""
    Public Property Azione As String = ""
    Public Property PeriodoProduzione As String = ""
    ''' <summary>
    ''' Starts empty and is never filled here. Being an ObservableCollection, it raises change
    ''' notifications, so a bound list updates as entries are added or removed.
    ''' </summary>
    Public Property Richiami_2List As New ObservableCollection(Of P_RichiamiIntervalliTelaio)

    ' CONSTRUCTORS PER FARE PRIMA 
    Public Sub New(ByVal idPass As String, ByVal CostruttorePass As String, ByVal MarcaPass As String, ByVal RiferimentoPass As String, ByVal VeicoliPass As String, ByVal ModelloPass As String, ByVal NoteAggiuntivePass As String, ByVal DifettoPass As String, ByVal AzionePass As String, ByVal PeriodoProduzionePass As String)
        ' The ten parameters are all strings and are matched by position, so swapping two
        ' arguments compiles silently. Passing Nothing replaces the "" default with Nothing.
        id = idPass
        Costruttore = CostruttorePass
        Marca = MarcaPass
        Riferimento = RiferimentoPass
        Veicoli = VeicoliPass
        Modello = ModelloPass
        NoteAggiuntive = NoteAggiuntivePass
        Difetto = DifettoPass
        Azione = AzionePass
        PeriodoProduzione = PeriodoProduzionePass
    End Sub

End Class
