Partial Public Class PopCarrelloLibera
End Class
