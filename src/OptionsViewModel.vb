' Supplies the options dialog with bindable lists, values and commands. ShowCommand builds an
' OptionsView with this instance as its DataContext and blocks in ShowDialog until OK or Cancel
' sets _result and closes it; once ShowDialog returns, a false result reloads the saved settings.
' The server and project selection commands raise change notices for the dependent lists, so the
' project list follows the chosen server and the iteration list follows the chosen project. Each
' list getter calls out again with the current server and project every time a binding reads it.
Imports System.Windows.Input

''' <summary>
''' Backs the options dialog. Its property setters write straight into My.Settings, and the values
''' are persisted only when OK calls Save. Closing the dialog any other way reloads the saved values.
''' </summary>
Public Class OptionsViewModel
        Inherits BaseViewModel

#Region " Declarations "
        Private _showCommand As RelayCommand
        Private _okCommand As RelayCommand
        Private _cancelCommand As RelayCommand
        ''' <summary>
        ''' Assigned only in OnShowCommand, so OK and Cancel work only while a dialog opened by
        ''' ShowCommand is on screen.
        ''' </summary>
        Private _obView As OptionsView
        ''' <summary>
        ''' Stays False until OK runs; the main view model creates a new instance for every dialog,
        ''' so each dialog starts out unconfirmed.
        ''' </summary>
        Private _result As Boolean

        Private _TFSServerSelectedCommand As RelayCommand
        Private _TFSProjectSelectedCommand As RelayCommand
#End Region

#Region " Exposed Properties "
    Public ReadOnly Property TFSServers() As List(Of String)
        Get
            Return SfTSQuickBoard.TFSServer.Servers()
        End Get
    End Property

    Public Property TFSServer() As String
        Get
            Return My.Settings.TFSServerName
        End Get
        Set(ByVal value As String)
            ' The equality test skips the notice when a binding writes back the value it already
            ' holds.
            If Not My.Settings.TFSServerName = value Then
                My.Settings.TFSServerName = value
                OnPropertyChanged("TFSServer")
            End If
        End Set
    End Property

    Public ReadOnly Property OptionsChanged() As Boolean
        Get
            Return _result
        End Get
    End Property

    Public ReadOnly Property TFSProjects() As List(Of String)
        Get
            Return SfTSQuickBoard.TFSServer.Projects(Me.TFSServer)
        End Get
    End Property

    Public Property TFSProject() As String
        Get
            Return My.Settings.TeamProjectName
        End Get
        Set(ByVal value As String)
            If Not My.Settings.TeamProjectName = value Then
                My.Settings.TeamProjectName = value
                OnPropertyChanged("TFSProject")
            End If
        End Set
    End Property

    Public ReadOnly Property TFSIterations() As List(Of String)
        Get
            ' Only the keys of the iteration lookup are listed; the chosen key is stored as
            ' IterationPath.
            Return SfTSQuickBoard.TFSProject.Iterations(Me.TFSServer, Me.TFSProject).Keys.ToList
        End Get
    End Property

    Public Property TFSIteration() As String
        Get
            Return My.Settings.IterationPath
        End Get
        Set(ByVal value As String)
            If Not My.Settings.IterationPath = value Then
                My.Settings.IterationPath = value
                OnPropertyChanged("TFSIteration")
            End If
        End Set
    End Property

    Public Property AutoRefresh() As Boolean
        Get
            Return My.Settings.AutoRefresh
        End Get
        Set(ByVal value As Boolean)
            If Not My.Settings.AutoRefresh = value Then
                My.Settings.AutoRefresh = value
                OnPropertyChanged("AutoRefresh")
            End If
        End Set
    End Property

    Public Property RefreshIntervalSeconds() As Integer
        Get
            ' Integer division turns seconds into minutes: 1200 shows as 20, and a stored 90 shows
            ' as 1, so a value that is not a whole number of minutes loses its remainder if it is
            ' written back.
            Return (My.Settings.RefreshIntervalSeconds \ 60)
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other setters this one has no equality check, so it always stores minutes
            ' times 60 and always raises the notice.
            My.Settings.RefreshIntervalSeconds = (value * 60)
            OnPropertyChanged("RefreshIntervalSeconds")
        End Set
    End Property

#End Region

#Region " Command Structures "
    Public ReadOnly Property ShowCommand() As ICommand
            Get
                ' Created on first read and reused, so bindings always see the same command
                ' object.
                If _showCommand Is Nothing Then
                    _showCommand = New RelayCommand(AddressOf OnShowCommand)
                End If

                Return _showCommand
            End Get
        End Property

        Public ReadOnly Property OkCommand() As ICommand
            Get
                If _okCommand Is Nothing Then
                    _okCommand = New RelayCommand(AddressOf OnOkCommand)
                End If

                Return _okCommand
            End Get
        End Property

        Public ReadOnly Property CancelCommand() As ICommand
            Get
                If _cancelCommand Is Nothing Then
                    _cancelCommand = New RelayCommand(AddressOf OnCancelCommand)
                End If

                Return _cancelCommand
            End Get
        End Property

    Public ReadOnly Property TFSServerSelectedCommand() As ICommand
        Get
            If _TFSServerSelectedCommand Is Nothing Then
                _TFSServerSelectedCommand = New RelayCommand(AddressOf OnTFSServerSelected)
            End If

            Return _TFSServerSelectedCommand
        End Get
    End Property

    Public ReadOnly Property TFSProjectSelectedCommand() As ICommand
        Get
            If _TFSProjectSelectedCommand Is Nothing Then
                _TFSProjectSelectedCommand = New RelayCommand(AddressOf OnTFSProjectSelected)
            End If

            Return _TFSProjectSelectedCommand
        End Get
    End Property

#End Region

#Region " Command Handlers "
    Private Sub OnOkCommand(ByVal e As Object)
        ' Save runs after Close, so only confirmed edits reach disk; the setters have already
        ' written them into My.Settings.
        _obView.DialogResult = True
        _result = True
        _obView.Close()

        My.Settings.Save()
    End Sub

    Private Sub OnCancelCommand(ByVal e As Object)
        _obView.DialogResult = False
        _result = False
        _obView.Close()
    End Sub

    Private Sub OnShowCommand(ByVal e As Object)
        _obView = New OptionsView()
        _obView.DataContext = Me
        ' ShowDialog blocks until the window closes, so the check below runs after OK, Cancel or
        ' any other close; without OK, Reload throws away the edits the bindings wrote.
        _obView.ShowDialog()
        If Not _result Then My.Settings.Reload()
    End Sub

    Private Sub OnTFSServerSelected(ByVal e As Object)
        ' Tells the bound project list to read TFSProjects again with the newly chosen server.
        OnPropertyChanged("TFSProjects")
    End Sub

    Private Sub OnTFSProjectSelected(ByVal e As Object)
        ' Tells the bound iteration list to read TFSIterations again with the current server and
        ' project.
        OnPropertyChanged("TFSIterations")
    End Sub

#End Region

End Class
