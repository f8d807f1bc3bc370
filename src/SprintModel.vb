' Loads the status of one sprint, given a team project and an iteration path. RefreshData first
' downloads a report image using the current Windows credentials, stamps the time on it, loads it
' fully into memory and deletes the temporary files. It then runs three work item queries. The
' first reads the sprint's name and dates, the second builds per-user tallies and per-state totals
' for sprint backlog items and impediments, and the third builds per-state totals for product
' backlog items and bugs. Users, SBISummary and PBISummary stay Nothing until the first
' RefreshData, and each later call replaces them and resets the counts.
Imports System.Net
Imports System.IO
Imports Microsoft.TeamFoundation
Imports Microsoft.TeamFoundation.Client
Imports Microsoft.TeamFoundation.WorkItemTracking
Imports Microsoft.TeamFoundation.WorkItemTracking.Client
Imports System.Drawing.Imaging

Public Class SprintModel
    Inherits BaseModel

    Private _tfsServerName As String
    Private _tfsIteration As String
    Private _tfsReportServerAddress As String
    ''' <summary>
    ''' Appended straight after _tfsReportServerAddress with no separator, so the two must join into
    ''' a valid absolute URI.
    ''' </summary>
    Private _tfsReportURL As String
    Private _teamProjectName As String
    Private _sprintName As String
    Private _pbiCount As Integer
    Private _bugCount As Integer
    Private _sbiCount As Integer
    Private _impedimentCount As Integer
    Private _reportImage As System.Windows.Media.Imaging.BitmapImage
    Private _sprintStart As Nullable(Of DateTime)
    Private _sprintEnd As Nullable(Of DateTime)
    ''' <summary>
    ''' Keyed by the System.AssignedTo text of each sprint backlog item or impediment.
    ''' </summary>
    Private _users As Dictionary(Of String, UserModel)
    ''' <summary>
    ''' Keyed by work item State. Each entry totals Count and WorkRemaining hours over sprint
    ''' backlog items and impediments.
    ''' </summary>
    Private _sbiSummary As Dictionary(Of String, SummaryData)
    ''' <summary>
    ''' Keyed by work item State for product backlog items and bugs. Hours mix EstimatedEffort and
    ''' WorkRemaining according to state.
    ''' </summary>
    Private _pbiSummary As Dictionary(Of String, SummaryData)

    ''' <summary>
    ''' Only stores settings. Nothing touches the network until RefreshData.
    ''' </summary>
    Public Sub New(ByVal tfsServerName As String, ByVal tfsReportServerAddress As String, ByVal tfsReportURL As String, ByVal teamProjectName As String, ByVal sprintIteration As String)
        _tfsServerName = tfsServerName
        _tfsIteration = sprintIteration
        _tfsReportServerAddress = tfsReportServerAddress
        _tfsReportURL = tfsReportURL
        _teamProjectName = teamProjectName
    End Sub

    Public Property ReportImage As System.Windows.Media.Imaging.BitmapImage
        Get
            Return _reportImage
        End Get
        Set(value As System.Windows.Media.Imaging.BitmapImage)
            _reportImage = value
        End Set
    End Property

    Public Property SprintName As String
        Get
            Return _sprintName
        End Get
        Private Set(value As String)
            _sprintName = value
        End Set
    End Property

    Public Property BugCount As Integer
        Get
            Return _bugCount
        End Get
        Private Set(value As Integer)
            _bugCount = value
        End Set
    End Property

    Public Property PBICount As Integer
        Get
            Return _pbiCount
        End Get
        Private Set(value As Integer)
            _pbiCount = value
        End Set
    End Property

    Public Property SBICount As Integer
        Get
            Return _sbiCount
        End Get
        Private Set(value As Integer)
            _sbiCount = value
        End Set
    End Property

    Public Property ImpedimentCount As Integer
        Get
            Return _impedimentCount
        End Get
        Private Set(value As Integer)
            _impedimentCount = value
        End Set
    End Property

    Public Property SprintStart As Nullable(Of DateTime)
        Get
            Return _sprintStart
        End Get
        Private Set(value As Nullable(Of DateTime))
            _sprintStart = value
        End Set
    End Property

    Public Property SprintEnd As Nullable(Of DateTime)
        Get
            Return _sprintEnd
        End Get
        Private Set(value As Nullable(Of DateTime))
            _sprintEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Days from today to the sprint end, counting both days. DateDiff counts whole days between
    ''' midnights, so the end day itself needs the +1. If today is the 10th and the sprint ends on
    ''' the 12th, the result is 2 + 1 = 3. On the last day it is 1. After the end it is 0 or
    ''' negative.
    ''' </summary>
    Public ReadOnly Property DaysRemainingInSprint As Long
        Get
            If _sprintEnd.HasValue Then
                Return DateDiff(DateInterval.Day, Today, _sprintEnd.Value.Date) + 1
            Else
                ' Returned whenever no end date is set, which is the case before the first
                ' RefreshData and when no Sprint work item matched.
                Return -999
            End If
        End Get
    End Property

    Public ReadOnly Property Users As Dictionary(Of String, UserModel)
        Get
            Return _users
        End Get
    End Property

    Public ReadOnly Property SBISummary As Dictionary(Of String, SummaryData)
        Get
            Return _sbiSummary
        End Get
    End Property

    Public ReadOnly Property PBISummary As Dictionary(Of String, SummaryData)
        Get
            Return _pbiSummary
        End Get
    End Property

    ''' <summary>
    ''' Totals for one state. The one-argument constructor leaves Count and Hours at zero, ready for
    ''' RefreshData to add to.
    ''' </summary>
    Public Class SummaryData
        Public Sub New(ByVal instatus As String, ByVal inCount As Long, ByVal inHours As Double)
            Status = instatus
            Hours = inHours
            Count = inCount
        End Sub
        Public Sub New(ByVal instatus As String)
            Status = instatus
        End Sub
        Public Property Count() As Long
        Public Property Hours() As Double
        Public Property Status() As String
    End Class

    Private Const WISelectColumnsCommon As String = "[System.Id],[System.Rev],[System.Title],[System.State],[System.CreatedDate]," _
    & "[System.AssignedTo],[System.ChangedDate],[System.ChangedBy],[System.WorkItemType],[Conchango.TeamSystem.Scrum.EstimatedEffort]," _
    & "[Conchango.TeamSystem.Scrum.WorkRemaining],[System.TeamProject]"

    Private Const WISelectColumnsProductBacklog As String = "[System.Id],[System.Rev],[System.Title],[System.State],[System.CreatedDate]," _
    & "[System.AssignedTo],[System.ChangedDate],[System.ChangedBy],[System.WorkItemType],[Conchango.TeamSystem.Scrum.EstimatedEffort]," _
    & "[Conchango.TeamSystem.Scrum.WorkRemaining],[System.TeamProject],[System.IterationId],[System.IterationPath]," _
    & "[Conchango.TeamSystem.Scrum.BusinessPriority],[Conchango.TeamSystem.Scrum.DeliveryOrder],[Conchango.TeamSystem.Scrum.Team]," _
    & "[System.Description]"

    ''' <summary>
    ''' Used by both backlog queries. It includes WorkRemaining and EstimatedEffort, which the loops
    ''' read.
    ''' </summary>
    Private Const WISelectColumnsSprintBacklog As String = "[System.Id],[System.Rev],[System.Title],[System.State],[System.CreatedDate]," _
    & "[System.AssignedTo],[System.ChangedDate],[System.ChangedBy],[System.WorkItemType],[Conchango.TeamSystem.Scrum.EstimatedEffort]," _
    & "[Conchango.TeamSystem.Scrum.WorkRemaining],[System.TeamProject],[System.WorkItemType]"

    ''' <summary>
    ''' Adds the SprintStart and SprintEnd fields that the sprint query reads into the dates.
    ''' </summary>
    Private Const WISelectColumnsSprint As String = "[System.Id],[System.Rev],[System.Title],[System.State],[System.CreatedDate]," _
    & "[System.AssignedTo],[System.ChangedDate],[System.ChangedBy],[System.WorkItemType],[Conchango.TeamSystem.Scrum.EstimatedEffort]," _
    & "[Conchango.TeamSystem.Scrum.WorkRemaining],[System.TeamProject],[Conchango.TeamSystem.Scrum.SprintStart],[Conchango.TeamSystem.Scrum.SprintEnd]," _
    & "[System.Description]"

    ''' <summary>
    ''' The image work runs before the queries, so a failed download throws before any counts or
    ''' dictionaries change.
    ''' </summary>
    Public Sub RefreshData()
        ' Cleared first, so ReportImage stays Nothing if the download or drawing throws.
        If Not _reportImage Is Nothing Then
            _reportImage = Nothing
        End If

        'download report to a temporary file
        Dim tempLocalPathSaveReport As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, Path.GetRandomFileName() + ".png")
        ' Clears any leftover file at the random path before writing to it.
        If My.Computer.FileSystem.FileExists(tempLocalPathSaveReport) Then
            File.Delete(tempLocalPathSaveReport)
        End If
        Using client = New WebClient()
            ' Authenticates the download as the logged-on Windows user.
            client.Credentials = CredentialCache.DefaultNetworkCredentials
            client.DownloadFile(New Uri(_tfsReportServerAddress & _tfsReportURL), tempLocalPathSaveReport)
        End Using

        'draw timestamp on report & save to new file
        Dim updatedFileName As String = DrawTextHelper.DrawText(tempLocalPathSaveReport, "As of " & Now)
        ' The file name returned by DrawText is loaded here and then deleted below.
        _reportImage = New System.Windows.Media.Imaging.BitmapImage()
        _reportImage.BeginInit()
        ' OnLoad reads the whole file into memory at EndInit. That is what lets both files be
        ' deleted straight afterwards; a lazily loaded bitmap would still need the file.
        _reportImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        _reportImage.UriSource = New Uri(updatedFileName)
        _reportImage.EndInit()

        'delete temporary files
        If My.Computer.FileSystem.FileExists(tempLocalPathSaveReport) Then
            File.Delete(tempLocalPathSaveReport)
        End If
        If My.Computer.FileSystem.FileExists(updatedFileName) Then
            File.Delete(updatedFileName)
        End If

        'set counts to zero until # found in DB
        _pbiCount = 0
        _bugCount = 0
        _sbiCount = 0
        _impedimentCount = 0

        Dim server As TeamFoundationServer = TeamFoundationServerFactory.GetServer(_tfsServerName)
        server.Authenticate()
        Dim wis As New WorkItemStore(_tfsServerName)
        ' Supplies @teamProject and @iteration to all three queries, so the values are passed as
        ' parameters rather than spliced into the query text.
        Dim queryContext As New Hashtable()
        queryContext.Add("teamProject", _teamProjectName)
        queryContext.Add("iteration", _tfsIteration)
        Dim wic As WorkItemCollection = wis.Query( _
                "SELECT " & WISelectColumnsSprint & " FROM WorkItems" & _
                " WHERE [System.TeamProject] = @teamProject" & _
                " AND ([System.WorkItemType]='Sprint') AND [System.IterationPath]=@iteration", queryContext)

        ' Defaults that remain if no Sprint work item matches the iteration.
        _sprintName = "UNKNOWN"
        SprintStart = Nothing
        SprintEnd = Nothing
        ' If several Sprint items match, the last one enumerated sets the name and dates.
        For Each wi As WorkItem In wic
            ' Keeps the text after the last backslash. For "Proj\Release 1\Sprint 3" (length 23,
            ' last backslash at 14), Right takes 23 - 14 - 1 = 8 characters, giving "Sprint 3".
            ' With no backslash, LastIndexOf is -1 and the whole path is kept.
            SprintName = Right(wi.Fields("System.IterationPath").Value.ToString, wi.Fields("System.IterationPath").Value.ToString.Length - wi.Fields("System.IterationPath").Value.ToString.LastIndexOf("\") - 1)
            SprintStart = CDate(wi.Fields("Conchango.TeamSystem.Scrum.SprintStart").Value)
            SprintEnd = CDate(wi.Fields("Conchango.TeamSystem.Scrum.SprintEnd").Value)
        Next

        'Query for all SBI, Impediments in given iteration that are not deleted
        Dim wicSBI As WorkItemCollection = wis.Query( _
                "SELECT " & WISelectColumnsSprintBacklog & " FROM WorkItems" & _
                " WHERE [System.TeamProject] = @teamProject" & _
                " AND ([System.WorkItemType]='Sprint Backlog Item' OR [System.WorkItemType]='Impediment') AND [System.IterationPath]=@iteration" & _
                " AND [System.State]<>'Deleted' ORDER BY [System.State] ASC,[Conchango.TeamSystem.Scrum.TaskPriority] ASC,[System.CreatedDate] ASC", queryContext)

        Dim summaryData As SummaryData
        ' Fresh dictionaries each call, so a dictionary obtained from an earlier call keeps its
        ' old contents.
        _users = New Dictionary(Of String, UserModel)
        _sbiSummary = New Dictionary(Of String, SummaryData)
        For Each wi As WorkItem In wicSBI
            'add user if not already in dict
            If Not Users.ContainsKey(wi.Fields("System.AssignedTo").Value.ToString) Then
                Users.Add(wi.Fields("System.AssignedTo").Value.ToString, New UserModel(wi.Fields("System.AssignedTo").Value.ToString))
            End If

            'add sbi status if not already in dict
            If Not _sbiSummary.ContainsKey(wi.State) Then
                _sbiSummary.Add(wi.State, New SummaryData(wi.State))
            End If

            Dim user As UserModel = Users.Item(wi.Fields("System.AssignedTo").Value.ToString)
            summaryData = _sbiSummary.Item(wi.State)
            ' Every state is counted here with its WorkRemaining, including states the per-user
            ' Select Case below ignores.
            summaryData.Count += 1
            summaryData.Hours += CDbl(wi.Fields("Conchango.TeamSystem.Scrum.WorkRemaining").Value)
            ' Per-user tallies match only these four exact state strings. Done adds a count but no
            ' hours, and any other state leaves the user's totals unchanged.
            Select Case wi.State
                Case "In Progress"
                    user.inProgressCount += 1
                    user.inProgressHours += CDbl(wi.Fields("Conchango.TeamSystem.Scrum.WorkRemaining").Value)
                Case "Done"
                    user.doneCount += 1
                Case "Ready For Test"
                    user.readyForTestCount += 1
                    user.readyForTestHours += CDbl(wi.Fields("Conchango.TeamSystem.Scrum.WorkRemaining").Value)
                Case "Not Done"
                    user.notDoneCount += 1
                    user.notDoneHours += CDbl(wi.Fields("Conchango.TeamSystem.Scrum.WorkRemaining").Value)
            End Select

            ' ToUpper makes the type match case-insensitive. The query admits only these two
            ' types, so each item bumps one counter.
            Select Case wi.Fields("System.WorkItemType").Value.ToString.ToUpper
                Case "SPRINT BACKLOG ITEM"
                    _sbiCount += 1
                Case "IMPEDIMENT"
                    _impedimentCount += 1
            End Select

        Next

        'Query for all PBI, Bugs in given iteration that are not deleted
        Dim wicPBI As WorkItemCollection = wis.Query( _
                "SELECT " & WISelectColumnsSprintBacklog & " FROM WorkItems" & _
                " WHERE [System.TeamProject] = @teamProject" & _
                " AND ([System.WorkItemType]='Product Backlog Item' OR [System.WorkItemType]='Bug') AND [System.IterationPath]=@iteration" & _
                " AND [System.State]<>'Deleted' ORDER BY [System.State] ASC,[Conchango.TeamSystem.Scrum.TaskPriority] ASC,[System.CreatedDate] ASC", queryContext)

        _pbiSummary = New Dictionary(Of String, SummaryData)
        For Each wi As WorkItem In wicPBI
            'add pbi status if not already in dict
            If Not _pbiSummary.ContainsKey(wi.State) Then
                _pbiSummary.Add(wi.State, New SummaryData(wi.State))
            End If

            summaryData = _pbiSummary.Item(wi.State)
            summaryData.Count += 1
            ' Not Done items add their EstimatedEffort and every other state adds WorkRemaining. A
            ' Not Done item with effort 8 and 5 remaining adds 8, while a Done item with 0
            ' remaining adds 0.
            Select Case wi.State
                Case "Not Done"
                    summaryData.Hours += CDbl(wi.Fields("Conchango.TeamSystem.Scrum.EstimatedEffort").Value)
                Case Else
                    summaryData.Hours += CDbl(wi.Fields("Conchango.TeamSystem.Scrum.WorkRemaining").Value)
            End Select

            Select Case wi.Fields("System.WorkItemType").Value.ToString.ToUpper
                Case "PRODUCT BACKLOG ITEM"
                    _pbiCount += 1
                Case "BUG"
                    _bugCount += 1
            End Select
        Next
    End Sub

End Class
