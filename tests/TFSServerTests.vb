Imports System.Net
Imports Xunit

Public Class TFSServerTests

    <Fact>
    Public Sub ServersProjectsAndIterationsComeFromTheStore()
        ' Server names come from the data files in the TfsStores folder beside the test assembly.
        Assert.Contains("testtfs.local", TFSServer.Servers())
        Assert.Equal({"Alpha", "Beta"}, TFSServer.Projects("testtfs.local"))
        Dim iterations = TFSProject.Iterations("testtfs.local", "Alpha")
        ' Keys are sorted first, and the nested sprint shows that the walk goes below the root
        ' iterations.
        Assert.Equal({"Alpha\Release 1", "Alpha\Release 1\Sprint 1"}, iterations.Keys.OrderBy(Function(k) k))
        Assert.DoesNotContain("Beta\Sprint 9", iterations.Keys)
    End Sub

    <Fact>
    Public Sub AnUnknownServerFails()
        ' A server name with no data file makes the store throw WebException.
        Assert.Throws(Of WebException)(Function() TFSServer.Projects("nosuch.server"))
    End Sub

End Class
