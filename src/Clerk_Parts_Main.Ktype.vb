Imports A4Library
Imports System.Windows.Controls
Imports System.ComponentModel
Partial Public Class Clerk_Parts_Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Looks up one vehicle by its type number and stores the maker, model and type names, the
    ''' engine codes and the power in the form's s-fields. It then starts a background worker that
    ''' opens the vehicle as a recent-vehicle pick does. For example, "4711" is sent as the single
    ''' id 4711.
    ''' </summary>
    Private Sub LoadVehicleDetailsByKtype(ByVal carID As String)

        Dim check As Boolean = False
        Dim vDetails As A4VehiclesByIds = Nothing

        ' CInt runs outside any Try, so a type number that is not numeric throws here to the
        ' caller before any request is made.
        Dim carIDArray As Integer?() = {CInt(carID)}

        ' The flags ask the service for engine codes and the second detail block only. Axles,
        ' cabs, wheelbases, secondary types and terms are left out of the reply.
        Dim vByIdsParam As New ParamVehicleByIds2
        vByIdsParam.Axles = False
        vByIdsParam.Cabs = False
        vByIdsParam.CarIds = carIDArray
        vByIdsParam.CountryGroupFlag = CP_Const.CountryGroupFlag
        ' Every lookup uses the fixed country setting "IT", regardless of where the clerk is.
        vByIdsParam.CountryUserSetting = CP_Const.CountryUserSetting
        vByIdsParam.MotorCodes = True
        vByIdsParam.SecondaryTypes = False
        vByIdsParam.VehicleDetails2 = True
        vByIdsParam.VehicleTerms = False
        vByIdsParam.Wheelbases = False

        Try
            ' This call is in the same Try as the request, so if it fails the request is skipped
            ' and the fields stay unchanged.
            CF.setExternalIP()
            Dim vByIds As List(Of A4VehiclesByIds) = tds.GetVehicleByIds3(vByIdsParam)

            ' Only the first returned vehicle is used. On an empty result the s-fields, sCarID
            ' included, keep the values of the previously loaded vehicle.
            If (vByIds.Count > 0) Then
                vDetails = vByIds.Item(0)
                ' The fields are assigned one by one. If a read fails part-way, the message below
                ' is shown and the vehicle is not opened.
                sManuID = vDetails.VehicleDetails.ManuId.ToString()
                sModId = vDetails.VehicleDetails.ModId.ToString()
                sManuName = vDetails.VehicleDetails2.ManuName
                sModName = vDetails.VehicleDetails2.ModelName
                sCarName = vDetails.VehicleDetails2.TypeName
                ' The engine codes are reduced to one string by CF.getMotorCode before storing.
                sMotorCodes = CF.getMotorCode(vDetails.MotorCodes)
                sPotenza = String.Format("{0} CV - {1} KW", vDetails.VehicleDetails2.PowerHP, vDetails.VehicleDetails2.PowerKW)
                sCarID = carID
                check = True
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try

        ' The worker starts whether or not the lookup succeeded; it opens the vehicle only when
        ' it did.
        Try
            Dim worker As BackgroundWorker = New BackgroundWorker()

            ' DoWork runs on a thread-pool thread, so it must not touch WPF controls. An exception
            ' thrown in it does not reach this Try; it arrives in
            ' RunWorkerCompletedEventArgs.Error instead.
            AddHandler worker.DoWork,
                Sub(sender As Object, doWorkEventArgs As DoWorkEventArgs)

                End Sub

            ' RunWorkerCompleted is raised on the thread that called RunWorkerAsync when that
            ' thread has a synchronization context. From the WPF dispatcher, this handler can
            ' update controls directly. loadUltimoVeicolo resets the window, sets every field
            ' and branches by the opening mode; a type number is a passenger car's (car type "1").
            AddHandler worker.RunWorkerCompleted,
                Sub(sender As Object, ByVal runWorkerCompletedEventArgs As RunWorkerCompletedEventArgs)
                    If check Then loadUltimoVeicolo(sManuID, sModId, sCarID, sManuName, sModName, sCarName, Date.MinValue, Date.MinValue, sMotorCodes, "1", sPotenza)
                End Sub

            ' RunWorkerAsync returns at once, so this method ends before the background work does.
            ' A new worker is created on every call, so repeated lookups never hit the busy-worker
            ' InvalidOperationException.
            worker.RunWorkerAsync()
        Catch ex As Exception
        End Try

    End Sub

End Class
