Imports Microsoft.TeamFoundation.Client
Imports Microsoft.TeamFoundation.WorkItemTracking.Client

''' <summary>
''' The Team Foundation Servers known to this machine and their team projects.
''' </summary>
Public Class TFSServer

    Public Shared Function Servers() As List(Of String)
        Return RegisteredServers.GetServerNames().ToList
    End Function

    Public Shared Function Projects(ByVal server As String) As List(Of String)
        Dim wis As New WorkItemStore(server)
        Return (From teamProject As Project In wis.Projects Select teamProject.Name).ToList
    End Function

End Class
