Imports System.Collections.ObjectModel
Imports System.Data.OleDb

''' <summary>
''' Recently selected vehicles, stored in table P_UltimeRicerche of the local database. Any
''' database failure is discarded, as in P_MarcheBase.
''' </summary>
Public Class P_UltimeRicerche

#Region "Dichiarazioni"
    ''' <summary>
    ''' The list is created once and never replaced: GetData clears and refills this same instance,
    ''' so a screen bound to UltimeRicercheList sees each refill without binding again.
    ''' </summary>
    Private _UltimeRicercheList As New ObservableCollection(Of P_UltimeRicercheItem)
#End Region

#Region "GetSet"
    Public ReadOnly Property UltimeRicercheList() As ObservableCollection(Of P_UltimeRicercheItem)
        Get
            Return _UltimeRicercheList
        End Get
    End Property
#End Region

#Region "Metodi"
    ''' <summary>
    ''' Stores the selected vehicle as the newest one; an earlier row of the same vehicle is removed.
    ''' Date.MinValue (no date) is stored as NULL.
    ''' </summary>
    Public Shared Sub AddData(manuId As Long, modId As Long, carId As Long, manuName As String, modName As String, carName As String, daData As Date, aData As Date, motorCodes As String, carType As String, potenza As String)
        ' Failures from opening, deleting or inserting are all dropped here, so the caller gets no
        ' sign that the vehicle was not stored.
        Try
            Using connection As New OleDbConnection(CP_Const.sConn)
                connection.Open()
                ' The DELETE runs before the INSERT so the vehicle appears only once. A row
                ' matches only on all three ids and carType, so the same ids with a different
                ' carType stay as a separate row.
                Using command As New OleDbCommand("DELETE FROM P_UltimeRicerche WHERE manuId = ? AND modId = ? AND carId = ? AND carType = ?", connection)
                    ' OleDb binds parameters by position, not by name, so they must be added in
                    ' the order of the ? marks. The Long ids are passed as Double.
                    command.Parameters.Add("manuId", OleDbType.Double).Value = manuId
                    command.Parameters.Add("modId", OleDbType.Double).Value = modId
                    command.Parameters.Add("carId", OleDbType.Double).Value = carId
                    command.Parameters.Add("carType", OleDbType.VarWChar).Value = carType
                    command.ExecuteNonQuery()
                End Using
                ' GetData reads rows by ID descending, so this row comes first as long as the
                ' table gives each new row a higher ID than the earlier ones.
                Using command As New OleDbCommand("INSERT INTO P_UltimeRicerche (manuId, modId, carId, manuName, modName, carName, daData, aData, motorCodes, carType, potenza) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", connection)
                    command.Parameters.Add("manuId", OleDbType.Double).Value = manuId
                    command.Parameters.Add("modId", OleDbType.Double).Value = modId
                    command.Parameters.Add("carId", OleDbType.Double).Value = carId
                    command.Parameters.Add("manuName", OleDbType.VarWChar).Value = manuName
                    command.Parameters.Add("modName", OleDbType.VarWChar).Value = modName
                    command.Parameters.Add("carName", OleDbType.VarWChar).Value = carName
                    ' CObj makes both branches of If an Object, so DBNull and a Date can share it.
                    ' GetData turns NULL back into Date.MinValue, so "no date" survives the round
                    ' trip.
                    command.Parameters.Add("daData", OleDbType.Date).Value = If(daData = Date.MinValue, CObj(DBNull.Value), daData)
                    command.Parameters.Add("aData", OleDbType.Date).Value = If(aData = Date.MinValue, CObj(DBNull.Value), aData)
                    ' motorCodes is bound as long text, unlike the other string columns.
                    command.Parameters.Add("motorCodes", OleDbType.LongVarWChar).Value = motorCodes
                    command.Parameters.Add("carType", OleDbType.VarWChar).Value = carType
                    command.Parameters.Add("potenza", OleDbType.VarWChar).Value = potenza
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list with the last 20 vehicles, newest first. Returns True when there are none.
    ''' </summary>
    Public Function GetData() As Boolean
        Try
            ' The list is cleared before the connection opens. If opening fails, the list stays
            ' empty; if reading fails partway, it keeps the rows read so far.
            _UltimeRicercheList.Clear()
            Using connection As New OleDbConnection(CP_Const.sConn)
                connection.Open()
                Using command As New OleDbCommand("SELECT TOP 20 * FROM P_UltimeRicerche ORDER BY ID DESC;", connection)
                    Using dr As OleDbDataReader = command.ExecuteReader
                        Do While dr.Read
                            ' The ids are read back from the Double columns with Convert.ToInt64.
                            ' A NULL text column gives "", because DBNull.ToString returns an
                            ' empty string.
                            _UltimeRicercheList.Add(New P_UltimeRicercheItem(Convert.ToInt64(dr("manuId")),
                                                                             Convert.ToInt64(dr("modId")),
                                                                             Convert.ToInt64(dr("carId")),
                                                                             dr("manuName").ToString,
                                                                             dr("modName").ToString,
                                                                             dr("carName").ToString,
                                                                             If(IsDBNull(dr("daData")), Date.MinValue, CDate(dr("daData"))),
                                                                             If(IsDBNull(dr("aData")), Date.MinValue, CDate(dr("aData"))),
                                                                             dr("motorCodes").ToString,
                                                                             dr("carType").ToString,
                                                                             dr("potenza").ToString))
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        ' True also comes back when a failure left the list empty, so an empty table and a failed
        ' read look the same to the caller.
        Return _UltimeRicercheList.Count = 0
    End Function
#End Region

End Class
