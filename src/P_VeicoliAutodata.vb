' Keeps an observable list of vehicle entries, each an ID with display text, for binding. The list
' is refilled either from car-compatibility records or from XML car elements. Both fill methods
' clear the list first, so it only ever shows the latest call. Any exception during a fill is
' swallowed, which leaves whatever entries were added before the failure.
Imports System.Collections.ObjectModel
Imports net.telvodorsrl.ServiceScheduled

Public Class P_VeicoliAutodata

    ''' <summary>
    ''' Created once in the constructor and only cleared or appended to afterwards, so anything
    ''' bound to the property keeps seeing the same instance.
    ''' </summary>
    Private _VeicoliAutodata_1List As ObservableCollection(Of P_VeicoliAutodataItem)
    Public ReadOnly Property VeicoliAutodata_1List() As ObservableCollection(Of P_VeicoliAutodataItem)
        Get
            Return _VeicoliAutodata_1List
        End Get
    End Property

    Public Sub SvuotaColllection()
        _VeicoliAutodata_1List.Clear()
    End Sub

    Public Sub New()
        _VeicoliAutodata_1List = New ObservableCollection(Of P_VeicoliAutodataItem)
    End Sub

    ''' <summary>
    ''' If c is Nothing, the loop throws and the catch swallows it, so the list is left empty.
    ''' </summary>
    Sub addData(c() As AutoDataCarCompatibleInfo)
        Try
            Me._VeicoliAutodata_1List.Clear()
            ' aggiunta nelle collection del veicolo
            For Each i As AutoDataCarCompatibleInfo In c
                Dim descX = i.Description.Trim
                ' Only one trailing comma is removed, so "Golf 1.6," becomes "Golf 1.6".
                If descX.EndsWith(",") Then
                    descX = descX.Remove(descX.Length - 1, 1)
                End If
                VeicoliAutodata_1List.Add(New P_VeicoliAutodataItem(i.CarID, descX)) ' aggiunta nella collection che popola YEAR della TABELLA
            Next
        Catch ex As Exception
        End Try
    End Sub

    Sub addDataXE(xeCars As IEnumerable(Of XElement))
        Try
            Me._VeicoliAutodata_1List.Clear()

            Dim q = From car In xeCars Select ID = car.@ID, CodMotore = car.@CodMotore, Sagoma = car.@Sagoma, Linea = car.@Linea, Kw = car.@Kw, Cv = car.@Cv, Veicolo = car.@Veicolo, Periodo = car.@Periodo

            ' Each flag is set only when that attribute has more than one distinct value across
            ' the cars. Only those attributes are shown, so they tell apart vehicles that share a
            ' name. Each check enumerates q again.
            Dim bCodMotore As Boolean = q.Select(Function(f) f.CodMotore).Distinct.Count > 1
            Dim bSagoma As Boolean = q.Select(Function(f) f.Sagoma).Distinct.Count > 1
            Dim bLinea As Boolean = q.Select(Function(f) f.Linea).Distinct.Count > 1
            Dim bKw As Boolean = q.Select(Function(f) f.Kw).Distinct.Count > 1
            Dim bCv As Boolean = q.Select(Function(f) f.Cv).Distinct.Count > 1
            Dim bPeriodo As Boolean = q.Select(Function(f) f.Periodo).Distinct.Count > 1

            ' aggiunta nelle collection del veicolo
            For Each i In q
                Dim sDettagli = ""
                If bCodMotore Then sDettagli = sDettagli & " Cod. Motore: " & i.CodMotore
                If bSagoma Then sDettagli = sDettagli & " Sagoma: " & i.Sagoma
                If bLinea Then sDettagli = sDettagli & " Linea: " & i.Linea
                If bKw Then sDettagli = sDettagli & " Kw: " & i.Kw
                If bCv Then sDettagli = sDettagli & " Cv: " & i.Cv
                If bPeriodo Then sDettagli = sDettagli & " Periodo: " & i.Periodo

                sDettagli = sDettagli.Trim

                ' For two "Polo" cars whose only difference is Kw 55 versus 66, the first entry
                ' becomes "Polo   ( Kw: 55 )". A single car gets no brackets.
                If sDettagli <> "" Then sDettagli = String.Format("   ( {0} )", sDettagli)
                Dim myVeicolo = i.Veicolo & sDettagli
                VeicoliAutodata_1List.Add(New P_VeicoliAutodataItem(i.ID, myVeicolo)) ' aggiunta nella collection che popola YEAR della TABELLA
            Next

        Catch ex As Exception
        End Try


    End Sub

End Class 'P_VeicoliAutodata
