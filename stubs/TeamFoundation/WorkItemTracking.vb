' Stand-in for the Team Foundation Server work item tracking client
' (Microsoft.TeamFoundation.WorkItemTracking.Client): a store is read from its server's data file, whose
' WorkItem, Project and Iteration elements become DataTables, and queries are evaluated on them.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Text.RegularExpressions
Imports Microsoft.TeamFoundation.Client

Namespace Microsoft.TeamFoundation.WorkItemTracking.Client

    Public Class WorkItemStore
        Private _data As New DataSet()

        Public Sub New(ByVal serverName As String)
            _data.ReadXml(RegisteredServers.StorePath(serverName))
        End Sub

        ''' <summary>
        ''' Runs "SELECT ... FROM WorkItems WHERE ... [ORDER BY ...]": each @name is replaced by its
        ''' quoted value from the context, then DataTable.Select evaluates the condition and the order.
        ''' </summary>
        Public Function Query(ByVal wiql As String, ByVal context As Hashtable) As WorkItemCollection
            Dim parts As Match = Regex.Match(wiql, "\sWHERE\s(?<where>.*?)(\sORDER BY\s(?<order>.*))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim where As String = Regex.Replace(parts.Groups("where").Value, "@(\w+)", _
                Function(m) "'" & context(m.Groups(1).Value).ToString.Replace("'", "''") & "'")
            Dim rows As DataRow() = _data.Tables("WorkItem").Select(where, parts.Groups("order").Value)
            Return New WorkItemCollection(rows.Select(Function(r) New WorkItem(r)).ToList)
        End Function

        Public ReadOnly Property Projects As ProjectCollection
            Get
                Return New ProjectCollection(_data.Tables("Project").Rows.Cast(Of DataRow) _
                    .Select(Function(r) New Project(r("Name").ToString, _data.Tables("Iteration"))).ToList)
            End Get
        End Property
    End Class

    Public Class WorkItemCollection
        Inherits ReadOnlyCollection(Of WorkItem)

        Public Sub New(ByVal items As IList(Of WorkItem))
            MyBase.New(items)
        End Sub
    End Class

    Public Class WorkItem
        Private _row As DataRow

        Public Sub New(ByVal row As DataRow)
            _row = row
        End Sub

        Public ReadOnly Property Fields(ByVal name As String) As Field
            Get
                Return New Field(_row(name))
            End Get
        End Property

        Public ReadOnly Property State As String
            Get
                Return CStr(Fields("System.State").Value)
            End Get
        End Property
    End Class

    Public Class Field
        Private _value As Object

        Public Sub New(ByVal value As Object)
            ' An empty field reads as Nothing, as on the server.
            If Not IsDBNull(value) Then _value = value
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property
    End Class

    Public Class ProjectCollection
        Inherits ReadOnlyCollection(Of Project)

        Public Sub New(ByVal projects As IList(Of Project))
            MyBase.New(projects)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Project
            Get
                Return Me.First(Function(p) p.Name = name)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A project is the root of its iteration tree: its path and name are the project's name.
    ''' </summary>
    Public Class Project
        Inherits Node

        Public Sub New(ByVal name As String, ByVal iterations As DataTable)
            MyBase.New(name, iterations)
        End Sub

        Public ReadOnly Property IterationRootNodes As NodeCollection
            Get
                Return ChildNodes
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The iteration nodes directly below a parent path.
    ''' </summary>
    Public Class NodeCollection
        Inherits ReadOnlyCollection(Of Node)

        Public Sub New(ByVal parentPath As String, ByVal iterations As DataTable)
            MyBase.New(iterations.Rows.Cast(Of DataRow).Select(Function(r) r("Path").ToString) _
                .Where(Function(p) p.StartsWith(parentPath & "\") AndAlso Not p.Substring(parentPath.Length + 1).Contains("\")) _
                .Select(Function(p) New Node(p, iterations)).ToList)
        End Sub
    End Class

    Public Class Node
        Private _path As String
        Private _iterations As DataTable

        Public Sub New(ByVal path As String, ByVal iterations As DataTable)
            _path = path
            _iterations = iterations
        End Sub

        Public ReadOnly Property Path As String
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _path.Substring(_path.LastIndexOf("\") + 1)
            End Get
        End Property

        Public ReadOnly Property ChildNodes As NodeCollection
            Get
                Return New NodeCollection(_path, _iterations)
            End Get
        End Property
    End Class

End Namespace
