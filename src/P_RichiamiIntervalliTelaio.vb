' Holds one id and a pair of strings marking the start and end of an interval. Both bounds stay
' text, and no order between them is checked.
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Public Class P_RichiamiIntervalliTelaio
    ' IMPLEMENTAZIONE PROPERTY MODIFICATION AUTOMATICA
    Public Property id As String = ""
    Public Property DaIntervalloTelai As String = ""
    Public Property AIntervalloTelai As String = ""


    ' CONSTRUCTORS PER FARE PRIMA 
    Public Sub New(ByVal idPass As String, ByVal DaIntervalloTelaiPass As String, ByVal AIntervalloTelaiPass As String)
        id = idPass
        DaIntervalloTelai = DaIntervalloTelaiPass
        AIntervalloTelai = AIntervalloTelaiPass
    End Sub

End Class
