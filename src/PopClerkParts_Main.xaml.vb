Partial Public Class PopClerkParts_Main

End Class
