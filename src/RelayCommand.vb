Imports System.Windows.Input

''' <summary>
''' A command that runs the action it was created with. It can always execute.
''' </summary>
Public Class RelayCommand
    Implements ICommand

    Private _execute As Action(Of Object)

    Public Sub New(ByVal execute As Action(Of Object))
        _execute = execute
    End Sub

    Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As EventArgs) Implements ICommand.CanExecuteChanged

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub

End Class
