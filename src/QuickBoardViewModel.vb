' Drives the main board. It builds a SprintModel from the saved settings, exposes its figures as
' read-only properties, and raises a change notice for each one after RefreshData. A one-second
' DispatcherTimer counts elapsed seconds toward RefreshIntervalSeconds, updating the countdown on
' every tick and running the refresh command once the count is reached. The options command shows
' the dialog and, only after OK, rebuilds the SprintModel from the new settings, refreshes it, and
' starts or stops the timer to match AutoRefresh.
Imports Microsoft.TeamFoundation.Client
Imports Microsoft.TeamFoundation.WorkItemTracking.Client
Imports System
Imports System.Collections.Generic
Imports System.IO.Path
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Media.Imaging


Public Class QuickBoardViewModel
    Inherits BaseViewModel

    Private _sprintModel As SprintModel
    Private _refreshCommand As RelayCommand
    Private _optionsCommand As RelayCommand
    ''' <summary>
    ''' WithEvents lets the Handles clause on _UpdateTimer_Tick attach the handler; the timer ticks
    ''' on the dispatcher of the thread that creates this object.
    ''' </summary>
    Private WithEvents _UpdateTimer As New DispatcherTimer
    ''' <summary>
    ''' Seconds counted since the last refresh; only the tick handler resets it to zero.
    ''' </summary>
    Private _ElapsedSeconds As Integer = 0

    'exposed properties

    Public Sub New()
        ' The constructor does not call RefreshData itself; a refresh happens only through
        ' RefreshCommand.
        _sprintModel = New SprintModel(My.Settings.TFSServerName, _
                                       My.Settings.TFSReportServerURL, _
                                      My.Settings.TFSReportURL, _
                                      My.Settings.TeamProjectName, _
                                      My.Settings.IterationPath)
        If My.Settings.AutoRefresh Then
            ' A one-second tick drives the on-screen countdown; the refresh period itself comes
            ' from RefreshIntervalSeconds.
            _UpdateTimer.Interval = New TimeSpan(0, 0, 1)
            _UpdateTimer.Start()
        End If
    End Sub

    Public ReadOnly Property WindowTitle() As String
        Get
            ' The date is always formatted as month/day/year, whatever the user's culture.
            Return "Scrum for Team System QuickBoard (" & VersionModel.AssemblyVersion & " - " & VersionModel.AssemblyLastWriteDate.ToString("MM/dd/yyyy") & ")"
        End Get
    End Property

    Public ReadOnly Property ReportImage() As BitmapImage
        Get
            Return _sprintModel.ReportImage
        End Get
    End Property

    Public ReadOnly Property SprintName() As String
        Get
            Return _sprintModel.SprintName
        End Get
    End Property

    Public ReadOnly Property BugCount() As Integer
        Get
            Return _sprintModel.BugCount
        End Get
    End Property

    Public ReadOnly Property PBICount() As Integer
        Get
            Return _sprintModel.PBICount
        End Get
    End Property

    Public ReadOnly Property SBICount() As Integer
        Get
            Return _sprintModel.SBICount
        End Get
    End Property

    Public ReadOnly Property ImpedimentCount() As Integer
        Get
            Return _sprintModel.ImpedimentCount
        End Get
    End Property

    Public ReadOnly Property DaysRemainingInSprint() As Integer
        Get
            ' -999 is treated as having no value and shown as 0; any other value goes through
            ' CInt, which rounds a fractional number to the nearest integer, with halves going to
            ' the even number.
            If _sprintModel.DaysRemainingInSprint = -999 Then
                Return 0
            Else
                Return CInt(_sprintModel.DaysRemainingInSprint)
            End If
        End Get
    End Property

    Public ReadOnly Property Users() As List(Of UserModel)
        Get
            ' Builds a new list on every read, so a binding gets fresh contents after the Users
            ' notice.
            Return _sprintModel.Users.Values.ToList
        End Get
    End Property

    Public ReadOnly Property PBINotDone() As SprintModel.SummaryData
        Get
            Return _sprintModel.PBISummary("Not Done")
        End Get
    End Property

    Public ReadOnly Property PBITest() As SprintModel.SummaryData
        Get
            Return _sprintModel.PBISummary("Ready For Test")
        End Get
    End Property

    Public ReadOnly Property PBIInProgress() As SprintModel.SummaryData
        Get
            Return _sprintModel.PBISummary("In Progress")
        End Get
    End Property

    Public ReadOnly Property PBIDone() As SprintModel.SummaryData
        Get
            Return _sprintModel.PBISummary("Done")
        End Get
    End Property

    Public ReadOnly Property SBINotDone() As SprintModel.SummaryData
        Get
            Return _sprintModel.SBISummary("Not Done")
        End Get
    End Property

    Public ReadOnly Property SBIInProgress() As SprintModel.SummaryData
        Get
            Return _sprintModel.SBISummary("In Progress")
        End Get
    End Property

    Public ReadOnly Property SBITest() As SprintModel.SummaryData
        Get
            Return _sprintModel.SBISummary("Ready For Test")
        End Get
    End Property

    Public ReadOnly Property SBIDone() As SprintModel.SummaryData
        Get
            Return _sprintModel.SBISummary("Done")
        End Get
    End Property

    Public ReadOnly Property UpdateCountdown() As String
        Get
            ' Seconds left until the next refresh: with an interval of 1200 and 1195 elapsed, 5 is
            ' passed to the formatter.
            Return TimeHelpers.ConvertSecondstoCountdownTime(My.Settings.RefreshIntervalSeconds - _ElapsedSeconds)
        End Get
    End Property

    'Command Structures
    Public ReadOnly Property OptionsCommand() As ICommand
        Get
            If _optionsCommand Is Nothing Then
                _optionsCommand = New RelayCommand(AddressOf OnOptions)
            End If

            Return _optionsCommand
        End Get
    End Property

    Public ReadOnly Property RefreshCommand() As ICommand
        Get
            If _refreshCommand Is Nothing Then
                _refreshCommand = New RelayCommand(AddressOf OnRefreshData)
            End If

            Return _refreshCommand
        End Get
    End Property

    'Command Handlers
    Private Sub OnRefreshData(ByVal s As Object)
        _sprintModel.RefreshData()
        ' Every property that reads _sprintModel must be notified here; a property left off this
        ' list keeps showing stale data after a refresh.
        OnPropertyChanged("ReportImage")
        OnPropertyChanged("SprintName")
        OnPropertyChanged("BugCount")
        OnPropertyChanged("PBICount")
        OnPropertyChanged("SBICount")
        OnPropertyChanged("ImpedimentCount")
        OnPropertyChanged("DaysRemainingInSprint")
        OnPropertyChanged("Users")
        OnPropertyChanged("PBINotDone")
        OnPropertyChanged("PBITest")
        OnPropertyChanged("PBIInProgress")
        OnPropertyChanged("PBIDone")
        OnPropertyChanged("SBINotDone")
        OnPropertyChanged("SBITest")
        OnPropertyChanged("SBIInProgress")
        OnPropertyChanged("SBIDone")
        OnPropertyChanged("UpdateCountdown")
    End Sub


    Private Sub OnOptions(ByVal e As Object)
        Dim obModel As New OptionsViewModel
        ' Execute does not return until the modal dialog closes, so OptionsChanged can be read
        ' straight afterwards.
        obModel.ShowCommand.Execute(Me)

        If obModel.OptionsChanged Then
            ' The old model is replaced outright, and the refresh below loads it and notifies
            ' every bound property.
            _sprintModel = New SprintModel(My.Settings.TFSServerName, _
                                       My.Settings.TFSReportServerURL, _
                                      My.Settings.TFSReportURL, _
                                      My.Settings.TeamProjectName, _
                                      My.Settings.IterationPath)
            RefreshCommand.Execute(Nothing)

            If My.Settings.AutoRefresh Then
                _UpdateTimer.Interval = New TimeSpan(0, 0, 1)
                _UpdateTimer.Start()
            Else
                _UpdateTimer.Stop()
            End If
        End If
    End Sub

    Private Sub _UpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _UpdateTimer.Tick
        If Not My.Settings.AutoRefresh Then
            ' Stopping does not end this tick: the count still rises and can still trigger the
            ' refresh below, which starts the timer again.
            _UpdateTimer.Stop()
        End If
        _ElapsedSeconds += 1
        ' With an interval of 1200, ticks 1 to 1199 only update the countdown and tick 1200
        ' refreshes; the >= test also catches an interval lowered below the seconds already
        ' counted.
        If _ElapsedSeconds >= My.Settings.RefreshIntervalSeconds Then
            ' Stopping and then starting again makes the next tick fall a full second after the
            ' refresh finishes.
            _UpdateTimer.Stop()
            _ElapsedSeconds = 0
            OnPropertyChanged("UpdateCountdown") 'refresh countdown on screen
            ' The field is filled only by the RefreshCommand getter, so this relies on that getter
            ' having been read, for example by a binding, before the first refresh is due.
            _refreshCommand.Execute(Nothing)
            _UpdateTimer.Start()
        Else
            OnPropertyChanged("UpdateCountdown") 'refresh countdown on screen
        End If
    End Sub

End Class
