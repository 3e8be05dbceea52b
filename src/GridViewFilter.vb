''' <summary>
''' Pairs a brand string with a criteria list, both set by the constructor.
''' </summary>
Public Class GridViewFilter
    Public Brand As String
    Public Criterias As List(Of P_CriteriItemValore)

    Public Sub New(ByVal brandPass As String, ByVal criteriasPass As List(Of P_CriteriItemValore))
        Me.Brand = brandPass
        ' Keeps the caller's list itself, so the caller's later edits show here.
        Me.Criterias = criteriasPass
    End Sub
End Class
