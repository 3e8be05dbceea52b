' A popup that shows an article's number, name, brand and unit price, lets the user enter a
' quantity, and keeps the displayed total in step with it. The total is recalculated by a handler
' attached to TextBoxQuantitaText.quantitaChanged in the constructor and detached in Me_Closed. OK
' or the "invio" key copies the quantity text into quantita and sets DialogResult to True; cancel
' and ciod just close.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Controls

Public Class PopCarrello

    ''' <summary>
    ''' quantita starts at 1 and only ok() changes it; prezzoTot is the unit price times the last
    ''' quantity typed.
    ''' </summary>
    Public quantita As Double = 1
    Public prezzoTot As Double = 0
    Private prezzo As Double = 0

    Public Sub New(sArticleNumberPass As String, sArticleNamePass As String, sMarcaPass As String, dPrezzoPass As Double)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        tArticolo.Text = "Art. " & sArticleNumberPass & " - " & sArticleNamePass
        tMarca.Text = sMarcaPass
        tQuantita.Text = quantita.ToString

        prezzo = dPrezzoPass
        prezzoTot = prezzo
        Dim conv = New PriceFromDoubleWithZeroConverter()
        tPrezzo.Text = "Prezzo: " & conv.Convert(prezzoTot, Nothing, Nothing, Nothing).ToString
        conv = Nothing

        ' This handler is removed in Me_Closed, however the window closes.
        AddHandler TextBoxQuantitaText.quantitaChanged, AddressOf aggiornaPrezzo
    End Sub

    Private Sub WinPopCarrello_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Loaded runs after layout, so ActualWidth holds measured sizes. If the widest is 500, max
        ' is 600, so Width becomes 600 and Left moves back 75 to widen evenly around a 450 base.
        Dim aLar() As Long = New Long() {Convert.ToInt64(tArticolo.ActualWidth), Convert.ToInt64(tMarca.ActualWidth), Convert.ToInt64(spCentrale.ActualWidth)}
        Dim max As Long = aLar.Max + 100
        If max - 450 > 0 Then
            Width = max
            Left = Left - (max - 450) / 2
        End If
        ' Centres spCentrale inside spPrinc through its left margin.
        Dim marginLeft As Double = (spPrinc.ActualWidth - spCentrale.ActualWidth) / 2
        spCentrale.Margin = New Thickness(marginLeft, 25, 0, 0)
    End Sub

    Private Sub aggiornaPrezzo(s As String, source As TextBox)
        Dim d As Double = 1
        ' Empty text keeps d at 1; unparsable text makes TryParse set d to 0, giving a total of 0.
        ' Price 12.5 with "3" gives 37.5.
        If s.Length > 0 Then Double.TryParse(s, d)
        prezzoTot = prezzo * d
        Dim conv = New PriceFromDoubleWithZeroConverter()
        tPrezzo.Text = "Prezzo: " & conv.Convert(prezzoTot, Nothing, Nothing, Nothing).ToString
        conv = Nothing
    End Sub

    Private Sub ciod_Click(sender As Object, e As RoutedEventArgs) Handles ciod.Click
        chiudi()
        e.Handled = True
    End Sub

    Private Sub bOk_Click(sender As Object, e As RoutedEventArgs) Handles bOk.Click
        ok()
        chiudi()
        e.Handled = True
    End Sub

    Private Sub Me_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyUp
        Dim tasto As String = CF.controllaKey(e.Key)
        If tasto = "invio" Then
            ok()
            chiudi()
        End If
    End Sub

    Private Sub ok()
        Dim v As String = tQuantita.Text
        ' Unparsable text leaves quantita at 0, since TryParse writes 0 on failure.
        If v = "" Then quantita = 1 Else Double.TryParse(v, quantita)
        Me.DialogResult = True
    End Sub

    Private Sub bCancel_Click(sender As Object, e As RoutedEventArgs) Handles bCancel.Click
        chiudi()
        e.Handled = True
    End Sub

    Private Sub chiudi()
        Close()
    End Sub

    Private Sub Me_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Without this, the event would keep calling aggiornaPrezzo on a closed window.
        RemoveHandler TextBoxQuantitaText.quantitaChanged, AddressOf aggiornaPrezzo
    End Sub

    Private Sub b_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles bOk.MouseEnter, bCancel.MouseEnter
        Dim b As Button = CType(sender, Button)
        ' A white zero-depth shadow acts as a hover glow; b_MouseLeave removes it.
        Dim ef As DropShadowEffect = New DropShadowEffect()
        ef.ShadowDepth = 0
        ef.BlurRadius = 10
        ef.Color = Colors.White
        b.Effect = ef
        e.Handled = True
    End Sub

    Private Sub b_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles bOk.MouseLeave, bCancel.MouseLeave
        Dim b As Button = CType(sender, Button)
        b.Effect = Nothing
        e.Handled = True
    End Sub
End Class
