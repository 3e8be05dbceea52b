' Dialog that collects two text entries, removes spaces and upper-cases them, and exposes them
' through the read-only targa and codVIN properties. The OK button and the Enter key both run
' ok(). ok() keeps the window open and shows a warning while the first field is empty. The warning
' is hidden again once the tFocusAvvisi control loses focus. Callers should read the properties
' only after a True DialogResult.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class PopTarga
    Friend ReadOnly Property targa As String = ""
    Friend ReadOnly Property codVIN As String = ""

    Public Sub New()
        InitializeComponent()
        If Clerk_Parts_Main.isIxrovia Then Me.Height = 290 Else Me.Height = 235
    End Sub

    Private Sub ciod_Click(sender As Object, e As RoutedEventArgs) Handles ciod.Click
        Close()
        e.Handled = True
    End Sub

    Private Sub bOk_Click(sender As Object, e As RoutedEventArgs) Handles bOk.Click
        ok()
        e.Handled = True
    End Sub

    Private Sub Me_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Dim tasto As String = CF.controllaKey(e.Key)
        If tasto = "invio" Then
            ok()
        End If
    End Sub

    Private Sub ok()
        ' Only spaces are removed: " ab 12 cd " becomes "AB12CD".
        Dim sTarga As String = tTarga.Text.Trim.ToUpper.Replace(" ", "")
        If sTarga = "" Then
            ' Moving focus here lets the LostFocus handler hide the warning when the user moves
            ' on.
            tFocusAvvisi.Focus()
            lAvvisiParts.Visibility = Visibility.Visible
        Else
            ' Auto-property backing fields are written directly because the properties are
            ' read-only.
            _targa = sTarga
            _codVIN = tCodVin.Text.Trim.ToUpper.Replace(" ", "")
            Me.DialogResult = True
            Close()
        End If
    End Sub

    Private Sub tFocusAvvisi_LostFocus(sender As Object, e As RoutedEventArgs) Handles tFocusAvvisi.LostFocus
        lAvvisiParts.Visibility = Visibility.Hidden
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Adds a white glow while the pointer is over the OK button, and b_MouseLeave removes it.
    ''' </summary>
    Private Sub b_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles bOk.MouseEnter
        Dim b As Button = CType(sender, Button)
        Dim bordShadow As New Effects.DropShadowEffect
        bordShadow.ShadowDepth = 0
        bordShadow.BlurRadius = 10
        bordShadow.Color = Colors.White
        b.Effect = bordShadow
        e.Handled = True
    End Sub
    Private Sub b_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles bOk.MouseLeave
        Dim b As Button = CType(sender, Button)
        b.Effect = Nothing
        e.Handled = True
    End Sub
End Class
