''' <summary>
''' Holds the order-line list of PopOrdAIWindow for binding. The collection instance never changes,
''' so views bound to ListaOrdAI stay attached when the list is reloaded.
''' </summary>
Public Class P_OrdAI

#Region "Dichiarazioni"
    Private _ListaOrdAI As New ObjectModel.ObservableCollection(Of P_OrdAIItem)
#End Region

#Region "GetSet"
    Public ReadOnly Property ListaOrdAI() As ObjectModel.ObservableCollection(Of P_OrdAIItem)
        Get
            Return _ListaOrdAI
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Replaces the contents in place with the given items, in input order.
    ''' </summary>
    Public Sub addData(l As List(Of P_OrdAIItem))
        Try
            _ListaOrdAI.Clear()
            For Each it As P_OrdAIItem In l
                _ListaOrdAI.Add(it)
            Next
        Catch ex As Exception

        End Try

    End Sub

End Class
