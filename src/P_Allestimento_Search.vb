' Keeps a single ObservableCollection of search items and refills it from a list of motor records.
' GetData_A4MotorByCarType_Search clears the collection, then appends one
' P_Allestimento_SearchItem per record, copying seven fields by parameter name.
Imports A4Library

Public Class P_Allestimento_Search

    Private _ListaAllestimento_Search As New ObjectModel.ObservableCollection(Of P_Allestimento_SearchItem)

    ''' <summary>
    ''' The field is never reassigned, so bindings stay attached to the same instance across refills
    ''' and only its contents change.
    ''' </summary>
    Public ReadOnly Property ListaAllestimento_Search() As ObjectModel.ObservableCollection(Of P_Allestimento_SearchItem)
        Get
            Return _ListaAllestimento_Search
        End Get
    End Property

    Public Sub GetData_A4MotorByCarType_Search(l As List(Of A4MotorsByCarTypeManuIdTerm))
        ' Clear raises a Reset notification and each Add raises its own. If l is Nothing or a
        ' record throws, the exception is caught, and the collection keeps whatever was added
        ' before the failure.
        Try
            _ListaAllestimento_Search.Clear()

            For Each r As A4MotorsByCarTypeManuIdTerm In l
                _ListaAllestimento_Search.Add(New P_Allestimento_SearchItem(MotorCodePass:=r.MotorCode,
                                                                            ManuTextPass:=r.ManuText,
                                                                            CylinderCapacityPass:=r.CylinderCapacity,
                                                                            PowerKWPass:=r.PowerKW,
                                                                            PowerHPPass:=r.PowerHP,
                                                                            CylinderPass:=r.Cylinder,
                                                                            MotorIdPass:=r.MotorId))

            Next

        Catch ex As Exception

        End Try
    End Sub

End Class
