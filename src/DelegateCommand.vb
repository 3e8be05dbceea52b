' Wraps a parameterless delegate as an ICommand whose availability is a settable flag, and raises
' CanExecuteChanged whenever that flag is set.
Imports System.Windows.Input

Public NotInheritable Class DelegateCommand
    Implements ICommand
    Public Delegate Sub SimpleEventHandler()
    Dim handler As SimpleEventHandler
    Private _IsEnabled As Boolean = True
    Public Sub New(ByVal handler As SimpleEventHandler)
        Me.handler = handler
    End Sub
    Public Sub Execute(ByVal arg As Object) Implements ICommand.Execute
        ' The command argument is ignored, and a null handler given to the constructor only fails
        ' here.
        handler.Invoke()
    End Sub
    Public Function CanExecute(ByVal arg As Object) As Boolean Implements ICommand.CanExecute
        Return _IsEnabled
    End Function
    Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged
    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsEnabled = value
            ' Raised on every assignment, even when the value is unchanged.
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Set
    End Property
End Class
