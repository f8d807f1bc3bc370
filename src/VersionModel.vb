' Reports facts about the running assembly through two shared properties: its version number,
' taken from the assembly name, and the last-write time of its file on disk.
Imports System.Reflection
Imports System.IO

Public Class VersionModel
    Inherits BaseModel

    Public Shared ReadOnly Property AssemblyVersion() As String
        Get
            Dim executingAssembly As System.Reflection.Assembly = Assembly.GetExecutingAssembly()
            Return executingAssembly.GetName.Version.ToString
        End Get
    End Property

    Public Shared ReadOnly Property AssemblyLastWriteDate() As DateTime
        Get
            Dim executingAssembly As System.Reflection.Assembly = Assembly.GetExecutingAssembly()
            ' Read from the file system on every access, so it changes if the file is rewritten or
            ' copied.
            Return File.GetLastWriteTime(executingAssembly.Location)
        End Get
    End Property

End Class
