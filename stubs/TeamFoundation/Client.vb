' Stand-in for the Team Foundation Server client library (Microsoft.TeamFoundation.Client): no server
' is here, so each server is a data file TfsStores\<server name>.xml beside this assembly.
Imports System.IO
Imports System.Net

Namespace Microsoft.TeamFoundation.Client

    Public Class TeamFoundationServerFactory
        Public Shared Function GetServer(ByVal name As String) As TeamFoundationServer
            Return New TeamFoundationServer(name)
        End Function
    End Class

    Public Class TeamFoundationServer
        Private _name As String

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        ''' <summary>
        ''' A plain stand-in for sign-in: it only checks that the server can be reached.
        ''' </summary>
        Public Sub Authenticate()
            RegisteredServers.StorePath(_name)
        End Sub
    End Class

    ''' <summary>
    ''' The servers known to this machine are the data files in the TfsStores folder.
    ''' </summary>
    Public Class RegisteredServers
        Public Shared Function GetServerNames() As String()
            Return Directory.GetFiles(Folder(), "*.xml").Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToArray
        End Function

        Friend Shared Function StorePath(ByVal name As String) As String
            Dim file As String = Path.Combine(Folder(), name & ".xml")
            If Not IO.File.Exists(file) Then
                Throw New WebException("The Team Foundation Server " & name & " cannot be reached.")
            End If
            Return file
        End Function

        Private Shared Function Folder() As String
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TfsStores")
        End Function
    End Class

End Namespace
