' A WPF dialog that asks for a password and closes with DialogResult True only when the trimmed
' entry passes ClassCrypt.controlliPreliminari against the stored data path. The constructor can
' pre-fill the box from ClassCrypt.trovaPw. The OK button and the key that CF.controllaKey maps to
' "invio" both run the same ok routine. A failed check shows tAvvisi1, and it is hidden again when
' tFocusPop loses focus.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class PopClerkParts_Main
    Dim sPathDatiLoc As String = ""
    ''' <summary>
    ''' An opening type of 5 makes the window topmost and visible in the taskbar. The sPass value
    ''' "leggi" pre-fills the password box.
    ''' </summary>
    Sub New(ByVal sPathDatiPass As String, ByVal sPass As String, ByVal bInizializza As Boolean, ByVal iTipoAperturaPass As Integer)

        If bInizializza = True Then
            CF.ensureApplicationResources()
        End If
        InitializeComponent()
        If iTipoAperturaPass = 5 Then
            Me.Topmost = True
            Me.ShowInTaskbar = True
        End If
        Me.sPathDatiLoc = sPathDatiPass
        If sPass = "leggi" Then
            Dim objClassPass As New ClassCrypt
            Dim aPw() As String
            aPw = objClassPass.trovaPw()

            ' Only the first element of the returned array is used, and this step is not inside a
            ' Try.
            tCodice.Password = aPw(0)
            objClassPass = Nothing
        End If

    End Sub
    Private Sub ciod_Click(sender As Object, e As RoutedEventArgs) Handles ciod.Click
        Me.Close()
        e.Handled = True
    End Sub

    Private Sub bOk_Click(sender As Object, e As RoutedEventArgs) Handles bOk.Click
        ok()
        e.Handled = True
    End Sub

    Private Sub Me_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Dim tasto = CF.controllaKey(e.Key)

        Select Case tasto
            Case "invio"
                ok()
        End Select

    End Sub

    Private Sub ok()
        Try
            Dim objClassPass As New ClassCrypt
            Dim sPass As String = tCodice.Password
            ' Whitespace-only input becomes empty and fails without calling controlliPreliminari.
            sPass = sPass.Trim
            Dim bEsitoPass As Boolean
            Dim sMsgAvv = ""

            If sPass <> "" Then
                bEsitoPass = objClassPass.controlliPreliminari(sPathDatiLoc, sPass, sMsgAvv, False)
            Else
                bEsitoPass = False
            End If
            If bEsitoPass = True Then
                Me.DialogResult = True
                Me.Close()
                tFocusPop.Focus()
            Else
                tAvvisi1.Visibility = System.Windows.Visibility.Visible
            End If

            objClassPass = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private Sub tFocusPop_LostFocus(sender As Object, e As RoutedEventArgs) Handles tFocusPop.LostFocus
        tAvvisi1.Visibility = System.Windows.Visibility.Hidden
        e.Handled = True
    End Sub
    ''' <summary>
    ''' This adds a white glow with zero offset on hover, and b_MouseLeave removes it.
    ''' </summary>
    Private Sub b_MouseEnter(sender As Object, e As MouseEventArgs) Handles bOk.MouseEnter
        Dim btn = CType(sender, Button)
        Dim ds As System.Windows.Media.Effects.DropShadowEffect
        ds = New System.Windows.Media.Effects.DropShadowEffect
        ds.ShadowDepth = 0
        ds.BlurRadius = 10
        ds.Color = System.Windows.Media.Colors.White
        btn.Effect = ds
        e.Handled = True
    End Sub

    Private Sub b_MouseLeave(sender As Object, e As MouseEventArgs) Handles bOk.MouseLeave
        Dim btn = CType(sender, Button)
        btn.Effect = Nothing
        e.Handled = True
    End Sub


End Class
