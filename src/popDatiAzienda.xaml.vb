' Popup window for editing the company registry data kept in Global_DatiAnag. The constructor
' fills the text boxes from those globals, and the Enter key or the OK button runs ok(). ok()
' requires a company name and VAT number, copies every field back to the globals, and calls
' ModConfigXML.SetGlobalVarList in output mode; a True result closes the dialog with DialogResult
' True. A failed check or save shows a warning label instead, which is hidden again when tFocusPop
' loses focus.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class PopDatiAzienda
    Private Sub Me_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Only the "invio" result runs ok(), which is the same path the OK button takes.
        Dim tasto As String = CF.controllaKey(e.Key)
        If tasto = "invio" Then
            ok()
        End If
    End Sub
    Private Sub bOk_Click(sender As Object, e As RoutedEventArgs) Handles bOk.Click
        ok()
        e.Handled = True
    End Sub
    Private Sub ok()
        Try
            ' Only these trimmed copies are checked; associaCOntrolli(1) stores the untrimmed
            ' text.
            Dim rag As String = tRagSoc.Text.Trim()
            Dim piva As String = tPartitaIVA.Text.Trim()
            Dim attCampoObb As String = "Attenzione: il campo '{0}' è obbligatorio!"
            Dim attMal As String = ""

            ' Only the first missing field is reported; with both empty, the message names
            ' 'Ragione Sociale'.
            If rag = "" Then
                attMal = String.Format(attCampoObb, "Ragione Sociale")
            ElseIf piva = "" Then
                attMal = String.Format(attCampoObb, "Partita IVA")
            Else

                ' The globals are overwritten before the save attempt, so after a failed save they
                ' already hold the edited values.
                associaCOntrolli(1)
                ' Setting DialogResult only works when the window was opened with ShowDialog. A
                ' failed save keeps the window open with a warning, so it can be tried again.
                If ModConfigXML.SetGlobalVarList(GlobalIOMode.Output) Then
                    DialogResult = True
                    Me.Close()
                    Return 'Everything is fine
                End If
                attMal = "Attenzione: impossibile salvare i dati!"
            End If

            If attMal <> "" Then 'Bad
                lAvvisi.Content = attMal
                lAvvisi.Visibility = Visibility.Visible
                ' Moving focus to tFocusPop lets its LostFocus handler hide the warning once the
                ' user moves on.
                Me.tFocusPop.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, CP_Const.sNomeApp)
        End Try
    End Sub

    ''' <summary>
    ''' Any value other than 0 writes back, not just 1.
    ''' </summary>
    Private Sub associaCOntrolli(verso As Integer)
        If verso = 0 Then
            ' carica dati in variabile di popup
            tRagSoc.Text = Global_DatiAnag.COMPANY_NAME
            tIndirizzo.Text = Global_DatiAnag.COMPANY_ADDRESS
            tCap.Text = Global_DatiAnag.COMPANY_CAP
            tComune.Text = Global_DatiAnag.COMPANY_CITY
            tProvincia.Text = Global_DatiAnag.COMPANY_PROV
            tEmail.Text = Global_DatiAnag.COMPANY_EMAIL
            tTelefono.Text = Global_DatiAnag.COMPANY_TEL
            tFax.Text = Global_DatiAnag.COMPANY_FAX
            tPartitaIVA.Text = Global_DatiAnag.COMPANY_PIVA
            tCodiceFiscale.Text = Global_DatiAnag.COMPANY_CFISC
        Else
            ' altrimenti salva nella variabile globale
            Global_DatiAnag.COMPANY_NAME = tRagSoc.Text
            Global_DatiAnag.COMPANY_ADDRESS = tIndirizzo.Text
            Global_DatiAnag.COMPANY_CAP = tCap.Text
            Global_DatiAnag.COMPANY_CITY = tComune.Text
            Global_DatiAnag.COMPANY_PROV = tProvincia.Text
            Global_DatiAnag.COMPANY_EMAIL = tEmail.Text
            Global_DatiAnag.COMPANY_TEL = tTelefono.Text
            Global_DatiAnag.COMPANY_FAX = tFax.Text
            Global_DatiAnag.COMPANY_PIVA = tPartitaIVA.Text
            Global_DatiAnag.COMPANY_CFISC = tCodiceFiscale.Text
        End If


    End Sub
    ''' <summary>
    ''' Hides the validation warning shown by ok().
    ''' </summary>
    Private Sub tFocusPop_LostFocus(sender As Object, e As RoutedEventArgs) Handles tFocusPop.LostFocus
        lAvvisi.Visibility = Visibility.Hidden
        e.Handled = True
    End Sub
    Private Sub b_MouseEnter(sender As Object, e As MouseEventArgs) Handles bOk.MouseEnter

        ' The cast assumes a Button sender; only bOk is wired to this handler.
        Dim b As Button = CType(sender, Button)
        Dim bs As New System.Windows.Media.Effects.DropShadowEffect
        bs.ShadowDepth = 0
        bs.BlurRadius = 10
        bs.Color = Colors.White
        b.Effect = bs
        e.Handled = True
    End Sub
    Private Sub b_MouseLeave(sender As Object, e As MouseEventArgs) Handles bOk.MouseLeave
        Dim b As Button = CType(sender, Button)
        b.Effect = Nothing
        e.Handled = True
    End Sub

    Private Sub ciod_Click(sender As Object, e As RoutedEventArgs) Handles ciod.Click
        ' Closes without writing back the edits or setting DialogResult, so a ShowDialog caller
        ' gets False.
        Me.Close()
        e.Handled = True
    End Sub

    Sub New()
        InitializeComponent()
        txtVer.Text = "Release: " + CP_Const.sNumVer
        ' Runs after InitializeComponent because the text boxes must exist before they are filled.
        associaCOntrolli(0)
    End Sub
End Class
