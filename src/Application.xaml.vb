Imports System.Net.NetworkInformation
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class Application

    ' Raised on the UI thread when the network connection goes (False) or comes back (True).
    Public Shared Event handleStatusLine(ByVal bOk As Boolean)

    ' The dispatcher of the thread that first uses the class (the UI thread, standalone or in a host).
    Private Shared ReadOnly dispUI As Dispatcher = Dispatcher.CurrentDispatcher

    Shared Sub New()
        AddHandler NetworkChange.NetworkAvailabilityChanged,
            Sub(sender As Object, e As NetworkAvailabilityEventArgs)
                dispUI.BeginInvoke(Sub() RaiseEvent handleStatusLine(e.IsAvailable))
            End Sub
    End Sub

    Protected Overrides Sub OnStartup(e As StartupEventArgs)
        MyBase.OnStartup(e)
        Dim w As New Clerk_Parts_Main()
        ' The constructor closes the window when it refuses to start (no connection, error).
        If Windows.Count = 0 Then
            Shutdown()
        Else
            w.Show()
        End If
    End Sub

End Class
