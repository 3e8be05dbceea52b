' A WPF popup lets the user pick a vehicle or a motor from one of three lists, chosen by the
' constructor used: recent searches, autodata vehicles (XML elements or service records), or motor
' codes for a car type. Each constructor stores its source data and sets the mode flags. The
' Loaded handler reads those flags, sets the header, fills the matching bound presenter and shows
' one list. Each selection handler copies the picked values into the read-only properties or
' Friend fields, sets DialogResult to True and closes, so callers read them after ShowDialog
' returns True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports A4Library

Imports Clerk_Parts.Clerk_Parts_Main


Public Class PopClerkParts

    ''' <summary>
    ''' Motor-code mode only; Loaded reads _l(0).ManuText for the header, so the list needs at least
    ''' one element.
    ''' </summary>
    Private _l As List(Of A4MotorsByCarTypeManuIdTerm) = Nothing

    ''' <summary>
    ''' In autodata mode, Loaded reads c or xeCars according to bTagliandiWDB, not according to
    ''' which constructor ran.
    ''' </summary>
    Private c() As net.telvodorsrl.ServiceScheduled.AutoDataCarCompatibleInfo = Nothing
    Private xeCars As IEnumerable(Of XElement) = Nothing

    ''' <summary>
    ''' Stays 0 unless a row in dg is picked.
    ''' </summary>
    Private _motorIdSelected As Long = 0
    Public ReadOnly Property motorIdSelected As Long
        Get
            Return _motorIdSelected
        End Get
    End Property

    ''' <summary>
    ''' Set only by the parameterless constructor and tested first in Loaded, so recent-searches
    ''' mode wins over the other flags.
    ''' </summary>
    Private bUltimeRicerche As Boolean = False
    Private bCarAutodata As Boolean = False

    Private _autodataCarId As String = ""
    Public ReadOnly Property autodataCarId As String
        Get
            Return _autodataCarId
        End Get
    End Property

    ''' <summary>
    ''' Set True when the recent-searches presenter's GetData returns True during construction, at
    ''' which point the window has already called Close.
    ''' </summary>
    Friend vuota As Boolean = False
    ''' <summary>
    ''' These fields are filled only from the row picked in dgUltimeRicerche.
    ''' </summary>
    Friend manuIdToPass As Long = 0
    Friend modIdToPass As Long = 0
    Friend carIdToPass As Long = 0
    Friend manuNameToPass As String = ""
    Friend modNameToPass As String = ""
    Friend carNameToPass As String = ""
    Friend dDaDataToPass As DateTime = Nothing
    Friend dADataToPass As DateTime = Nothing
    Friend motorCodesToPass As String = ""
    Friend carTypeToPass As String = ""
    Friend potenzaToPass As String = ""

    Public Sub New(ByVal xeCarsPass As IEnumerable(Of XElement), ByVal bInizializza As Boolean)
        If bInizializza Then
            ' Runs before InitializeComponent so the application resources exist when the XAML is
            ' loaded.
            CF.ensureApplicationResources()
        End If
        InitializeComponent()

        xeCars = xeCarsPass

        bCarAutodata = True
        Width = 850

    End Sub

    Public Sub New(ByVal cPass() As net.telvodorsrl.ServiceScheduled.AutoDataCarCompatibleInfo)
        InitializeComponent()

        c = cPass

        bCarAutodata = True
        Width = 850

    End Sub

    Public Sub New(ByVal lPass As List(Of A4MotorsByCarTypeManuIdTerm))
        InitializeComponent()

        _l = lPass

    End Sub

    Public Sub New()

        InitializeComponent()

        ' The presenter is the DataItem behind the grid's ItemsSource binding, so the data it
        ' loads is what the grid shows.
        Dim b As BindingExpression = BindingOperations.GetBindingExpression(dgUltimeRicerche, ItemsControl.ItemsSourceProperty)
        Dim p As P_UltimeRicerche = b.DataItem
        If p.GetData Then
            Me.Close()
            vuota = True
        End If
        bUltimeRicerche = True

    End Sub

    Private Sub WinPopUp_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        If bUltimeRicerche Then
            txtHeader.Text = "ULTIMI VEICOLI SELEZIONATI"
            dgUltimeRicerche.Visibility = Visibility.Visible
        ElseIf bCarAutodata Then
            ' The presenter is taken from the ItemsSource binding, so addData or addDataXE fills
            ' the list the user sees.
            Dim pVei As P_VeicoliAutodata = BindingOperations.GetBindingExpression(lbVeicoliAutodata, ItemsControl.ItemsSourceProperty).DataItem
            If bTagliandiWDB Then
                txtHeader.Text = "SCEGLI IL VEICOLO"
                pVei.addDataXE(xeCars)
            Else
                txtHeader.Text = "SCEGLI IL VEICOLO AUTODATA"
                pVei.addData(c)
            End If
            bVeicoliAutodata.Visibility = Visibility.Visible
        Else
            txtHeader.Text = "SCEGLI IL CODICE MOTORE " & _l(0).ManuText
            Dim b As BindingExpression = BindingOperations.GetBindingExpression(dg, ItemsControl.ItemsSourceProperty)
            Dim p As P_Allestimento_Search = b.DataItem
            p.GetData_A4MotorByCarType_Search(_l)
            dg.Visibility = Visibility.Visible
        End If

        e.Handled = True

    End Sub

    Private Sub ciod_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ciod.Click

        Me.Close()

        e.Handled = True
    End Sub

    Private Sub dg_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles dg.SelectionChanged

        ' A negative CurrentPosition means no current item, so nothing is read.
        If dg.Items.CurrentPosition >= 0 Then
            Dim vDataGrid As System.Windows.Controls.DataGrid = sender
            Dim vDataGridRow As System.Windows.Controls.DataGridRow = vDataGrid.ItemContainerGenerator.ContainerFromItem(e.AddedItems(0))
            ' ContainerFromItem gives Nothing when the row has no generated container; the window
            ' then stays open.
            If vDataGridRow IsNot Nothing Then
                Dim vDataGridCellsPresenter As System.Windows.Controls.Primitives.DataGridCellsPresenter = CF.FindVisualChild(Of System.Windows.Controls.Primitives.DataGridCellsPresenter)(vDataGridRow)
                Dim vDataGridCellSelected As System.Windows.Controls.DataGridCell = vDataGridCellsPresenter.ItemContainerGenerator.ContainerFromIndex(0)

                ' The motor id is the text of the row's first cell, which must be a TextBlock;
                ' e.g. "10452" becomes 10452, while non-numeric text makes Convert.ToInt64 throw.
                _motorIdSelected = Convert.ToInt64(CType(vDataGridCellSelected.Content, TextBlock).Text)

                Me.DialogResult = True
                Me.Close()
            End If
        End If

        e.Handled = True
    End Sub

    Private Sub dgUltimeRicerche_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles dgUltimeRicerche.SelectionChanged

        If dgUltimeRicerche.Items.CurrentPosition >= 0 Then
            Dim vDataGrid As System.Windows.Controls.DataGrid = sender
            Dim vDataGridRow As System.Windows.Controls.DataGridRow = vDataGrid.ItemContainerGenerator.ContainerFromItem(e.AddedItems(0))
            If vDataGridRow IsNot Nothing Then
                ' The row's DataContext is the bound item, so every value is copied from it rather
                ' than from cell text.
                Dim p1 As P_UltimeRicercheItem = vDataGridRow.DataContext
                manuIdToPass = p1.manuId
                modIdToPass = p1.modId
                carIdToPass = p1.carId
                manuNameToPass = p1.manuName
                modNameToPass = p1.modName
                carNameToPass = p1.carName
                dDaDataToPass = p1.daData
                dADataToPass = p1.aData
                motorCodesToPass = p1.motorCodes
                carTypeToPass = p1.carType
                potenzaToPass = p1.potenza

                Me.DialogResult = True
                Me.Close()
            End If
        End If

        e.Handled = True
    End Sub

    Private Sub lb_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles lbVeicoliAutodata.SelectionChanged

        ' An empty AddedItems, as when the selection is cleared, leaves the window open.
        If e.AddedItems IsNot Nothing AndAlso e.AddedItems.Count > 0 Then

            ' Items in this list must be P_VeicoliAutodataItem, or the cast fails.
            Dim p As P_VeicoliAutodataItem = e.AddedItems(0)
            ' Only the id of the first added item is kept, exposed through autodataCarId.
            _autodataCarId = p.id
            Me.DialogResult = True
            Me.Close()

        End If

        e.Handled = True
    End Sub
End Class
