' Looks up each given vehicle id through the supplied service and builds a KtypeVehicle for every
' id that returns data. The window then lists the vehicles sorted by model, with the window itself
' as DataContext. Picking a grid row stores it in SelectedVehicle and closes the window with
' DialogResult True; the close button returns False.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls

Public Class PopListVehicle
    Private _vehicles As ObservableCollection(Of KtypeVehicle)
    Private _selectedVehicle As KtypeVehicle

    Public Sub New(ktypes As String(), ByVal tds As A4Library.A4TecdocService2)
        InitializeComponent()
        Dim vehicleList As New List(Of KtypeVehicle)
        'RETRIEVE MODEL
        Dim vParam As New A4Library.ParamVehicleByIds2
        vParam.Axles = False
        vParam.Cabs = False
        vParam.CountryGroupFlag = CP_Const.CountryGroupFlag
        vParam.CountryUserSetting = CP_Const.CountryUserSetting
        vParam.MotorCodes = False
        vParam.SecondaryTypes = False
        vParam.VehicleDetails2 = True
        vParam.VehicleTerms = False
        vParam.Wheelbases = False
        For Each k In ktypes
            ' Each call sends one id. A non-numeric entry makes CInt throw, so the window is never
            ' built.
            vParam.CarIds = {CInt(k)}

            ' e chiamo il webservice per ricevere i dati relativi al KTYPE
            Dim tecdata As List(Of A4Library.A4VehiclesByIds) = tds.GetVehicleByIds3(vParam)
            ' Ids with no result are skipped, and only the first returned entry is used.
            If tecdata.Count > 0 Then
                ' DateTime.MinValue marks a bound the service left empty.
                Dim periodFrom As DateTime = DateTime.MinValue
                Dim periodTo As DateTime = DateTime.MinValue
                ' The year is read as yyyyMM text: 200503 becomes "01/03/2005", which
                ' Convert.ToDateTime parses with the current culture. A one-character value such
                ' as 0 counts as missing.
                If tecdata(0).VehicleDetails2.YearOfConstructionFrom.ToString.Length > 1 Then
                    periodFrom = Convert.ToDateTime("01/" & tecdata(0).VehicleDetails2.YearOfConstructionFrom.ToString.Substring(4, 2) & "/" & tecdata(0).VehicleDetails2.YearOfConstructionFrom.ToString.Substring(0, 4))
                End If
                If tecdata(0).VehicleDetails2.YearOfConstructionTo.ToString.Length > 1 Then
                    periodTo = Convert.ToDateTime("01/" & tecdata(0).VehicleDetails2.YearOfConstructionTo.ToString.Substring(4, 2) & "/" & tecdata(0).VehicleDetails2.YearOfConstructionTo.ToString.Substring(0, 4))
                End If

                vehicleList.Add(New KtypeVehicle(k,
                                               tecdata(0).VehicleDetails2.ManuName,
                                               tecdata(0).VehicleDetails2.ModelName,
                                               tecdata(0).VehicleDetails2.TypeName,
                                                periodFrom,
                                               periodTo,
                                               tecdata(0).VehicleDetails2.PowerKW
                                               ))
            End If
        Next

        ' OrderBy is stable, so vehicles with equal Model keep their id order.
        _vehicles = New ObservableCollection(Of KtypeVehicle)(vehicleList.OrderBy(Function(p) p.Model))
        DataContext = Me
    End Sub

    Public ReadOnly Property Vehicles As ObservableCollection(Of KtypeVehicle)
        Get
            Return _vehicles
        End Get
    End Property

    Public Property SelectedVehicle As KtypeVehicle
        Get
            Return _selectedVehicle
        End Get
        Private Set(value As KtypeVehicle)
            _selectedVehicle = value
        End Set
    End Property

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        ' DialogResult can be set only on a window opened with ShowDialog.
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub dg_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg.SelectionChanged
        ' AddedItems(0) is the newly chosen row. The first selection change ends the dialog.
        SelectedVehicle = e.AddedItems(0)
        DialogResult = True
        Close()
    End Sub


End Class
