''' <summary>
''' One value of a criterion, with the name of the criterion it belongs to.
''' </summary>
Public Class P_CriteriItemValore

    Public Sub New(ByVal valorePass As String, ByVal criterioPass As String)
        valore = valorePass
        criterio = criterioPass
    End Sub

    Public ReadOnly Property valore As String
    Public ReadOnly Property criterio As String

End Class
