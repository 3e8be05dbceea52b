' Popup window that shows the technical details of one vehicle. The constructor first loads the
' brand image. It then fills the tb label and t value pairs from one of two sources, chosen by
' Clerk_Parts_Main.isSoloOriginali: either the P_AllestimentoItem with the title array, or
' v.VehicleDetails2 with its motor codes. After either branch it calls larghezzaFinestra, which
' widens the window to fit the longest value text, and the ciod button closes it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports A4Library

Public Class PopDettagli
    Public Sub New(ByVal v As A4Library.A4VehiclesByIds, ByVal sPathImg As String, ByVal i As P_AllestimentoItem, ByVal arrayPerTitolo() As String)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent(). 
        Dim rigo5 As String = ""
        Dim rigo6 As String = ""
        Dim rigo7 As String = ""
        Dim rigo8 As String = ""

        Dim iMarca2 As New BitmapImage()

        ' The path must be absolute, because a relative string makes the Uri constructor throw.
        If sPathImg <> "" Then
            iMarca2.BeginInit()
            iMarca2.UriSource = New Uri(sPathImg, UriKind.Absolute)
            iMarca2.EndInit()
        End If

        iMarca.Source = iMarca2

        If Clerk_Parts_Main.isSoloOriginali = True Then
            ' Builds the year range from the two dates, e.g. "2005 - 2010".
            If i.DaData.ToString.Length > 1 Then rigo5 = i.DaData.ToString("yyyy")
            If i.AData.ToString.Length > 1 Then rigo5 += " - " + i.AData.ToString("yyyy")

            Dim A4 As P_AllestimentoItem = i

            With A4


                ' arrayPerTitolo needs at least four entries: three for the title and index 3 for
                ' the vehicle code.
                t1.Text = arrayPerTitolo(0) & " " & arrayPerTitolo(1) & " " & arrayPerTitolo(2)

                t2.Text = rigo5

                tb3.Text = "Potenza (CV)"
                ' Numeric values of zero, and strings that are empty or "0", are shown as " - ".
                t3.Text = If(i.F_CV = 0, " - ", i.F_CV.ToString)

                tb4.Text = "Potenza (KW)"
                t4.Text = If(i.E_KW = 0, " - ", i.E_KW.ToString)

                tb5.Text = "Cilindrata (CC)"
                t5.Text = If(i.G_CC = 0, " - ", i.G_CC.ToString)

                tb6.Text = "Cilindrata Tecnica"
                t6.Text = If(i.ccai = "" OrElse i.ccai = "0", " - ", i.ccai)

                tb7.Text = "Convertitore Catalitico"
                t7.Text = If(i.catalyticConverter = "" OrElse i.catalyticConverter = "0", " - ", i.catalyticConverter)

                tb8.Text = "Body"
                t8.Text = i.H_Cod_Motore

                tb9.Text = "Codice Veicolo"
                t9.Text = arrayPerTitolo(3)

                ' This branch fills only the first nine rows, so rows 10 to 14 are collapsed and
                ' the height is fixed at 490.
                t10.Visibility = Visibility.Collapsed

                t11.Visibility = Visibility.Collapsed

                t12.Visibility = Visibility.Collapsed

                t13.Visibility = Visibility.Collapsed

                t14.Visibility = Visibility.Collapsed

                tb10.Visibility = Visibility.Collapsed

                tb11.Visibility = Visibility.Collapsed

                tb12.Visibility = Visibility.Collapsed

                tb13.Visibility = Visibility.Collapsed

                tb14.Visibility = Visibility.Collapsed

                Me.Height = 490

            End With


        Else

            With v.VehicleDetails2


                ' Keeps the first four characters of the value's string form, e.g. "200503" gives
                ' "2005".
                If .YearOfConstructionFrom.ToString.Length > 1 Then rigo5 = .YearOfConstructionFrom.ToString.Substring(0, 4)
                If .YearOfConstructionTo.ToString.Length > 1 Then rigo5 += " - " + .YearOfConstructionTo.ToString.Substring(0, 4)

                rigo6 = .PowerHP & " CV" & " - " & .PowerKW & " KW"

                ' Shows the displacement in litres with one decimal place, e.g. 1598 gives "1598
                ' CC - 1.6 Lt.", using the decimal separator of the current culture.
                rigo7 = .CylinderCapacityCcm & " CC" & " - " & FormatNumber(.CylinderCapacityCcm / 1000, 1) & " Lt."
                ' Without motor codes, row 14 stays empty.
                If v.MotorCodes IsNot Nothing Then rigo8 = Clerk_Parts.CF.getMotorCode(v.MotorCodes)


                t1.Text = v.VehicleDetails2.ManuName & " " & v.VehicleDetails2.ModelName & " " & v.VehicleDetails2.TypeName


                t2.Text = rigo5

                t3.Text = rigo6
                t4.Text = rigo7

                t5.Text = .Cylinder.ToString

                t6.Text = .Valves.ToString

                t7.Text = .ConstructionType

                t8.Text = .ImpulsionType

                t9.Text = .BrakeSystem

                t10.Text = .MotorType

                t11.Text = .FuelType

                t12.Text = .FuelTypeProcess

                t13.Text = .TypeNumber.ToString


                t14.Text = rigo8


            End With

        End If
        larghezzaFinestra()

    End Sub

    Private Sub larghezzaFinestra()

        Dim lrgMax As Integer = 0
        Dim lrg As Integer = 0

        ' Every value block from t1 to t14 must exist in the XAML, otherwise FindName gives
        ' Nothing and reading tBox.Text fails.
        For j As Integer = 1 To 14
            Dim tBox = CType(FindName("t" & j), TextBlock)
            lrg = Convert.ToInt32(CF.getWidthOfString(tBox.Text, 12))
            If lrg > lrgMax Then lrgMax = lrg
        Next

        'Aggiunge a margine, nella larghezza iniziale una quantita in base alla lerghezza della stringa da inserire. 
        Dim lrgExtra = (lrgMax - 181)
        If lrgExtra > 0 Then Me.Width = 450 + lrgExtra
    End Sub

    Private Sub ciod_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ciod.Click
        Me.Close()

        ' Marks the click as handled so it does not bubble up to parent elements.
        e.Handled = True
    End Sub

End Class
