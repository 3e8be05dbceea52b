Imports System.Collections.ObjectModel

''' <summary>
''' Bindable list of the trims shown in dg2. The loaded trims are kept whole; ListaAllestimentoFiltrata
''' shows all of them after a load, and those that match the text given to Filtra after a filter.
''' </summary>
Public Class P_Allestimento

    Private _ListaAllestimento As New List(Of P_AllestimentoItem)

    ''' <summary>
    ''' The same instance is only cleared and refilled, so the binding stays attached.
    ''' </summary>
    Private _ListaAllestimentoFiltrata As New ObservableCollection(Of P_AllestimentoItem)

    Public ReadOnly Property ListaAllestimentoFiltrata As ObservableCollection(Of P_AllestimentoItem)
        Get
            Return _ListaAllestimentoFiltrata
        End Get
    End Property

    ''' <summary>
    ''' Raised once after each reload or filter, when the whole list is in place.
    ''' </summary>
    Public Event collezioneCambiata()

    Public Sub SvuotaColllection()
        _ListaAllestimento.Clear()
        _ListaAllestimentoFiltrata.Clear()
    End Sub

    ''' <summary>
    ''' Keeps the loaded trims whose name, engine codes or fuel contain the text, ignoring case; an
    ''' empty text keeps them all.
    ''' </summary>
    Public Sub Filtra(testo As String)
        Dim t As String = testo.Trim
        _ListaAllestimentoFiltrata.Clear()
        For Each a As P_AllestimentoItem In _ListaAllestimento
            If t = "" OrElse (a.C_Denominazione & " " & a.H_Cod_Motore & " " & a.alimentazione).IndexOf(t, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                _ListaAllestimentoFiltrata.Add(a)
            End If
        Next
        RaiseEvent collezioneCambiata()
    End Sub

    Private Sub carica(l As IEnumerable(Of P_AllestimentoItem))
        _ListaAllestimento.Clear()
        _ListaAllestimento.AddRange(l)
        Filtra("")
    End Sub

    ''' <summary>
    ''' Trims of the chosen model from the catalogue. The rows carry no model, so choosing one keeps
    ''' the model already chosen in dg1.
    ''' </summary>
    Public Sub GetData_A4VehiclesByIds(l As List(Of A4Library.A4VehiclesByIds))
        Try
            carica(From v In l Select creaDaCatalogo(v, False))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Trims found by engine code, or of the models compared (CONFRONTA). They can belong to several
    ''' models, so each row carries its model and shows it before the trim name.
    ''' </summary>
    Public Sub GetData_A4VehicleIdsByMotor2(l As List(Of A4Library.A4VehiclesByIds))
        Try
            carica(From v In l Select creaDaCatalogo(v, True))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Eurotax trims of a brand and model (originals mode).
    ''' </summary>
    Public Sub GetData_A4VehicleSemplifiedAI(manuId As String, modId As String)
        Try
            carica(righeEurotax(manuId, modId, Nothing))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Eurotax trims of the models compared (CONFRONTA, originals mode): each row carries its model
    ''' and shows it before the trim name.
    ''' </summary>
    Public Sub GetData_A4VehicleSemplifiedAI(manuId As String, modelli As List(Of P_ModelloItem))
        Try
            Dim righe As New List(Of P_AllestimentoItem)
            For Each m As P_ModelloItem In modelli
                righe.AddRange(righeEurotax(manuId, m.ModId, m))
            Next
            carica(righe)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function righeEurotax(manuId As String, modId As String, modello As P_ModelloItem) As List(Of P_AllestimentoItem)
        Dim p As New A4Library.Originals.Eurotax.ParamEurotaxByMakeAndModel
        p.MakeCode = manuId
        p.ModelCode = modId
        Dim tipi() As net.telvodorsrl.functions.A4EurotaxModelType = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxModelTypesByMakeModels(p)
        Dim righe As New List(Of P_AllestimentoItem)
        If tipi IsNot Nothing Then righe.AddRange(From t In tipi Select getVeicolo(t, modello))
        Return righe
    End Function

    ''' <summary>
    ''' One Eurotax trim as a row. Its id is the national vehicle code, as for a vehicle opened by a
    ''' host (valorizzaVeicolo). The body text fills the engine-code field, as in the rest of
    ''' originals mode. The row carries the model given, if any, and shows it before the trim name.
    ''' </summary>
    Public Shared Function getVeicolo(v As net.telvodorsrl.functions.A4EurotaxModelType, Optional modello As P_ModelloItem = Nothing) As P_AllestimentoItem
        Dim nome As String = If(v.TypeDescription Is Nothing, "", v.TypeDescription.Trim)
        Return New P_AllestimentoItem(String.Empty,
                                      If(v.NationalVehicleCode Is Nothing, "", v.NationalVehicleCode.Trim),
                                      If(modello Is Nothing, nome, modello.Modello & " " & nome),
                                      v.PowerKw,
                                      v.PowerHp,
                                      v.Capacity,
                                      If(v.Body Is Nothing, "", v.Body.Trim),
                                      v.DateFrom,
                                      v.DateTo,
                                      nome,
                                      If(modello Is Nothing, "", modello.ModId),
                                      If(modello Is Nothing, "", modello.Modello),
                                      v.TechnicalCapacity,
                                      v.CatalyticConverter,
                                      Nothing,
                                      v.FuelType)
    End Function

    Private Shared Function creaDaCatalogo(v As A4Library.A4VehiclesByIds, conModello As Boolean) As P_AllestimentoItem
        Dim d As String = v.VehicleDetails2.TypeName
        If conModello Then d = v.VehicleDetails2.ModelName & " " & d
        Return New P_AllestimentoItem(CF.getImgBrand(v.VehicleDetails.ManuId.ToString),
                                      v.CarId.ToString,
                                      d,
                                      v.VehicleDetails2.PowerKW,
                                      v.VehicleDetails2.PowerHP,
                                      v.VehicleDetails2.CylinderCapacityCcm,
                                      CF.getMotorCode(v.MotorCodes),
                                      daAnnoMese(v.VehicleDetails2.YearOfConstructionFrom),
                                      daAnnoMese(v.VehicleDetails2.YearOfConstructionTo),
                                      v.VehicleDetails2.TypeName,
                                      If(conModello, v.VehicleDetails.ModId.ToString, ""),
                                      If(conModello, v.VehicleDetails2.ModelName, ""),
                                      "",
                                      "",
                                      Nothing,
                                      v.VehicleDetails2.FuelType)
    End Function

    ''' <summary>
    ''' The catalogue gives build dates as yyyyMM numbers: 200503 is 1 March 2005. 0 (no date) gives
    ''' Date.MinValue.
    ''' </summary>
    Private Shared Function daAnnoMese(annoMese As Integer) As Date
        If annoMese <= 0 Then Return Date.MinValue
        Return New Date(annoMese \ 100, annoMese Mod 100, 1)
    End Function

End Class
