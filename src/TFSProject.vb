Imports Microsoft.TeamFoundation.WorkItemTracking.Client

''' <summary>
''' The iterations of a team project.
''' </summary>
Public Class TFSProject

    ''' <summary>
    ''' Every iteration of the project, at any depth, keyed by its path (the value the IterationPath
    ''' setting holds, e.g. "Sample Project\Core Suite\Sprint 1"); the value is the iteration's name.
    ''' </summary>
    Public Shared Function Iterations(ByVal server As String, ByVal project As String) As Dictionary(Of String, String)
        Dim wis As New WorkItemStore(server)
        Dim result As New Dictionary(Of String, String)
        AddIterations(wis.Projects(project).IterationRootNodes, result)
        Return result
    End Function

    Private Shared Sub AddIterations(ByVal nodes As NodeCollection, ByVal result As Dictionary(Of String, String))
        For Each iteration As Node In nodes
            result.Add(iteration.Path, iteration.Name)
            AddIterations(iteration.ChildNodes, result)
        Next
    End Sub

End Class
