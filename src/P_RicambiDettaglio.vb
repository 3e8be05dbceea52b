Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' One detail row of an article: a part with its code, description, price and labour time. A
''' catalogue article starts with one blank row (the parameterless constructor).
''' </summary>
Public Class P_RicambiDettaglio
    Implements INotifyPropertyChanged

    Public Sub New()
    End Sub

    ''' <summary>
    ''' disponibilitaPass: the availability text, shown by the traffic light imgDisponibilitaPass.
    ''' immaginePass: the part's picture, "" for none. criteriPass: its criteria, one "name = value"
    ''' per line. prezzoPass: the price as the service writes it, with a point or a comma; text that
    ''' is not a number gives 0. temparioPass: the labour time as "h:mm 1:30". articleIdPass,
    ''' brandNoPass and eanPass (the catalogue's article and brand numbers and the bar code) are not
    ''' shown.
    ''' </summary>
    Public Sub New(ByVal disponibilitaPass As String, ByVal imgDisponibilitaPass As String, ByVal immaginePass As String, ByVal criteriPass As String, ByVal prezzoPass As String, ByVal temparioPass As String, ByVal articleNamePass As String, ByVal articleIdPass As Long, ByVal brandNoPass As Long, ByVal articleNumberPass As String, ByVal eanPass As String)
        disponibilita = disponibilitaPass
        imgDisponibilita = imgDisponibilitaPass
        immagine = immaginePass
        criteri = criteriPass
        Dim d As Double = 0
        Double.TryParse(prezzoPass.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, d)
        prezzo = d
        tempario = temparioPass
        articleName = articleNamePass
        articleNumber = articleNumberPass
    End Sub

    Public ReadOnly Property disponibilita As String = ""
    Public ReadOnly Property imgDisponibilita As String = ""
    Public ReadOnly Property immagine As String = ""
    Public ReadOnly Property criteri As String = ""
    Public ReadOnly Property prezzo As Double = 0
    Public ReadOnly Property tempario As String = ""
    Public ReadOnly Property articleName As String = ""
    Public ReadOnly Property articleNumber As String = ""

    Private _carrelloAbilitato As Boolean = True
    ''' <summary>
    ''' False while the row is in the cart, or has no code to put there.
    ''' </summary>
    Public Property carrelloAbilitato As Boolean
        Get
            Return _carrelloAbilitato
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_carrelloAbilitato, value) Then
                _carrelloAbilitato = value
                OnPropertyChanged("carrelloAbilitato")
            End If
        End Set
    End Property

    Private _visibile As Boolean = True
    ''' <summary>
    ''' False while the filter of its article hides the row.
    ''' </summary>
    Public Property visibile As Boolean
        Get
            Return _visibile
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_visibile, value) Then
                _visibile = value
                OnPropertyChanged("visibile")
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when the row has the value v: its description for the standard criterion "Descrizione",
    ''' otherwise the line "criterion = value" among its criteria.
    ''' </summary>
    Friend Function soddisfa(ByVal v As P_CriteriItemValore) As Boolean
        If v.criterio = "Descrizione" Then Return articleName = v.valore
        Return criteri.Split({Environment.NewLine}, StringSplitOptions.None).Contains(v.criterio & " = " & v.valore)
    End Function

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
