Imports System.Collections.ObjectModel

''' <summary>
''' Bindable list of the models of one brand (dg1), filled from the catalogue or, in originals mode,
''' from Eurotax. Rows are sorted by name, so the letter jumps of Me_KeyUp land on the first match.
''' </summary>
Public Class P_Modello

    ''' <summary>
    ''' The same instance is only cleared and refilled, so the binding stays attached.
    ''' </summary>
    Private _ListaModelloFiltrata As New ObservableCollection(Of P_ModelloItem)

    Public ReadOnly Property ListaModelloFiltrata As ObservableCollection(Of P_ModelloItem)
        Get
            Return _ListaModelloFiltrata
        End Get
    End Property

    ''' <summary>
    ''' Raised once after each reload, when the whole list is in place.
    ''' </summary>
    Public Event collezioneCambiata()

    Public Sub SvuotaColllection()
        _ListaModelloFiltrata.Clear()
    End Sub

    ''' <summary>
    ''' Catalogue models. The catalogue gives no logo per model, so every row shows the no-logo image.
    ''' </summary>
    Public Sub GetDataFromCollection(l As List(Of A4Library.A4VehicleModels))
        Try
            _ListaModelloFiltrata.Clear()
            For Each m As A4Library.A4VehicleModels In l.OrderBy(Function(f) f.ModelName)
                _ListaModelloFiltrata.Add(New P_ModelloItem(m.ModelId.ToString, m.ModelName, CP_Const.sPathImages & "immagini/NOLOGO.png"))
            Next
        Catch ex As Exception
        End Try
        RaiseEvent collezioneCambiata()
    End Sub

    ''' <summary>
    ''' Eurotax models of the brand. The name is built as valorizzaVeicolo builds sModName, e.g.
    ''' "Golf  [1K]", so a model chosen here and one passed by a host read the same.
    ''' </summary>
    Public Sub GetDataFromCollectionAI(manuId As String)
        Try
            _ListaModelloFiltrata.Clear()
            Dim p As New A4Library.Originals.Eurotax.ParamEurotaxModels
            p.MakeCode = manuId
            Dim models() As net.telvodorsrl.functions.A4EurotaxModel = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxModels(p)
            If models IsNot Nothing Then
                Dim shield As String = CF.getImgBrandWithReturnAI(manuId, "immagini/NOLOGO.png")
                For Each m As net.telvodorsrl.functions.A4EurotaxModel In models.OrderBy(Function(f) f.ModelDescription)
                    Dim nome As String = If(m.ModelDescription Is Nothing, "", m.ModelDescription.Trim) & If(m.ManufacturerCode IsNot Nothing AndAlso m.ManufacturerCode.Trim <> "", "  [" & m.ManufacturerCode.Trim & "]", "")
                    _ListaModelloFiltrata.Add(New P_ModelloItem(m.ModelCode.Trim, nome, shield))
                Next
            End If
        Catch ex As Exception
        End Try
        RaiseEvent collezioneCambiata()
    End Sub

End Class
