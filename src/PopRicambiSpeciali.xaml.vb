' Popup window that fills a grid with special spare-part rows and hands the row the user picks
' back to its caller. Each constructor stores one data source, along with the description and cart
' object. On load, those values are passed to the object the grid's ItemsSource binding reads
' from. Clicking a row raises carrelloOil with that row's item and the description, then closes
' the window.
Imports System.Data.SqlClient
Imports A4LibSafety
Imports A4LibSafety.Safety
Imports Microsoft.Win32
Imports System.IO.Packaging
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media.Effects
Class PopRicambiSpeciali
    ''' <summary>
    ''' Each constructor sets only one of oi and oilsWDB, so the other stays Nothing.
    ''' </summary>
    Dim oi As net.telvodorsrl.ServiceScheduled.AutoDataOilInformations() = Nothing
    Dim oilsWDB As List(Of P_RicambiSpecialiItem) = Nothing
    Dim opRef As String = ""
    Dim desc As String = ""
    Dim rc As P_RicambiCarrello = Nothing
    Friend Event carrelloOil(ByRef rs As P_RicambiSpecialiItem, ByVal sDesc As String)
    Public Sub New(ByVal oiPass As net.telvodorsrl.ServiceScheduled.AutoDataOilInformations(), ByVal opRefPass As String, ByVal descPass As String, ByVal rcPass As P_RicambiCarrello)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.oi = oiPass
        Me.opRef = opRefPass
        Me.desc = descPass
        Me.rc = rcPass
    End Sub
    Public Sub New(ByVal oilsWDBPass As List(Of P_RicambiSpecialiItem), ByVal opRefPass As String, ByVal descPass As String, ByVal rcPass As P_RicambiCarrello)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.oilsWDB = oilsWDBPass
        Me.opRef = opRefPass
        Me.desc = descPass
        Me.rc = rcPass
    End Sub

    Private Sub WinPopUp_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim be = System.Windows.Data.BindingOperations.GetBindingExpression(dg, System.Windows.Controls.ItemsControl.ItemsSourceProperty)
        Dim iOil As P_RicambiSpeciali = be.DataItem
        ' A non-empty list wins over the array. If both are empty or Nothing, nothing is added,
        ' but the header still shows desc.
        If (oilsWDB IsNot Nothing AndAlso oilsWDB.Count > 0) Then
            iOil.addDataWDB(oilsWDB, rc, desc)
        ElseIf (oi IsNot Nothing AndAlso oi.Length > 0) Then
            iOil.addData(oi, opRef, rc, desc)
        End If
        txtHeader.Text = desc
        e.Handled = True
    End Sub
    Private Sub ciod_Click(sender As Object, e As RoutedEventArgs) Handles ciod.Click
        Me.Close()
        e.Handled = True
    End Sub
    Private Sub bdCarrelloPreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim row As System.Windows.Controls.DataGridRow = CF.FindVisualParent(Of System.Windows.Controls.DataGridRow)(e.OriginalSource)
        ' A click that resolves to no row leaves the window open and raises nothing.
        If (row IsNot Nothing) Then
            Dim R As P_RicambiSpecialiItem = row.DataContext
            ' Handlers run synchronously, so the window closes only after they return.
            RaiseEvent carrelloOil(R, desc)
            Me.Close()
        End If
        e.Handled = True
    End Sub
End Class
