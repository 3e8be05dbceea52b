' A WPF dialog for entering a free cart line. It takes change events from time/price and quantity
' text boxes, keeps the parsed numbers in fields, and exposes the row total as the notifying Price
' string. Time edits refresh only the sixtieths display, while price and quantity edits recompute
' the total. OK, from the button or the key CF.controllaKey reports as "invio", may append the
' time to the description, then sets DialogResult and closes. Cancel only closes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class PopCarrelloLibera
    Implements INotifyPropertyChanged

    Public Sub New()

        ' These handlers attach to events on TextBoxTemparioText and TextBoxQuantitaText, not on
        ' this window's boxes, so Me_Closed detaches them however the window closes.
        AddHandler TextBoxTemparioText.temparioChanged, AddressOf aggiornaTempoPrezzo
        AddHandler TextBoxQuantitaText.quantitaChanged, AddressOf aggiornaTotale

        InitializeComponent()
        ' The window is its own binding source, so bindings to Price resolve here and each setter
        ' call pushes the new text.
        Me.DataContext = Me
        Price = "Totale riga: € ND"

    End Sub

    Private _price As String
    Public Property Price() As String
        Get
            Return _price
        End Get
        Set(ByVal value As String)
            _price = value
            RaisePropertyChanged("Price")
        End Set
    End Property

    ''' <summary>
    ''' These hold the last parsed values, 0 when a box is blank. Being Friend, code in the same
    ''' assembly can read them.
    ''' </summary>
    Friend quantita As Double = 0.0
    Friend totale As Double = 0.0
    Friend prezzo As Double = 0.0
    Friend tempo As Double = 0.0

    Private Sub aggiornaTempoPrezzo(s As String, source As TextBox)
        If source.Name = "tTempo" Then
            If source.Text.Trim = "" Then
                tempo = 0.0
            Else
                tempo = Convert.ToDouble(source.Text)
            End If
            ' Time does not enter the total, so only its display is refreshed here.
            tTempoSessantesimi.Text = CF.sessantesimi(tempo.ToString, True)

        Else
            If source.Text.Trim = "" Then
                prezzo = 0.0
            Else
                prezzo = Convert.ToDouble(source.Text)
            End If
            aggiornaTotaleSecondaParte()
        End If
    End Sub

    Private Sub aggiornaTotale(s As String, source As TextBox)
        ' This uses the event string, not source.Text. A failed TryParse leaves quantita at 0.
        If s.Length > 0 Then
            Double.TryParse(s, quantita)
        Else
            quantita = 0.0
        End If
        aggiornaTotaleSecondaParte()

    End Sub
    Private Sub aggiornaTotaleSecondaParte()
        ' For example, prezzo 12.5 with quantita 4 gives totale 50, which the converter then
        ' formats.
        totale = prezzo * quantita
        Dim a As New PriceFromDoubleWithZeroConverter
        Price = "Totale riga: " & a.Convert(totale, Nothing, Nothing, Nothing).ToString
        a = Nothing

    End Sub


    ''' <summary>
    ''' The white shadow with zero depth and blur 10 draws a glow around the hovered button, and
    ''' MouseLeave removes it.
    ''' </summary>
    Private Sub b_MouseEnter(sender As Object, e As MouseEventArgs) Handles bCancel.MouseEnter, bOk.MouseEnter
        Dim b As Button = sender
        Dim myDropShadowEffect As New System.Windows.Media.Effects.DropShadowEffect()
        myDropShadowEffect.ShadowDepth = 0
        myDropShadowEffect.BlurRadius = 10
        myDropShadowEffect.Color = System.Windows.Media.Colors.White
        b.Effect = myDropShadowEffect
        e.Handled = True
    End Sub

    Private Sub b_MouseLeave(sender As Object, e As MouseEventArgs) Handles bCancel.MouseLeave, bOk.MouseLeave
        Dim b As Button = sender
        b.Effect = Nothing
        e.Handled = True
    End Sub

    Private Sub bOk_Click(sender As Object, e As RoutedEventArgs) Handles bOk.Click
        Ok()
        chiudi()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Enter accepts the line the same way the OK button does.
    ''' </summary>
    Private Sub Me_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Dim s As String = CF.controllaKey(e.Key)
        If s = "invio" Then
            Ok()
            chiudi()
        End If
    End Sub

    Private Sub bCancel_Click(sender As Object, e As RoutedEventArgs) Handles bCancel.Click
        chiudi()
        e.Handled = True
    End Sub
    Private Sub Ok()
        If cbTempoInDescrizione.IsChecked AndAlso tDescrizione.Text.Trim <> "" AndAlso tTempoSessantesimi.Text <> "" Then
            ' The time as the cart keeps it, e.g. " - h:mm 1:30", and only on a non-empty description.
            tDescrizione.Text &= " - " & tTempoSessantesimi.Text
        End If
        ' ShowDialog returns True to the caller only through this. Cancel leaves it unset.
        Me.DialogResult = True
    End Sub

    Private Sub chiudi()
        Me.Close()

    End Sub

    Private Sub Me_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        RemoveHandler TextBoxTemparioText.temparioChanged, AddressOf aggiornaTempoPrezzo
        RemoveHandler TextBoxQuantitaText.quantitaChanged, AddressOf aggiornaTotale
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
