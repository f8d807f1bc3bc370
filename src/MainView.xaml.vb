Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Threading
Imports System.Timers

Public Class MainView
    Dim _viewmodel As QuickBoardViewModel

    Sub New() 'Konstruktor, der das Fenster erzeugt
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me._viewmodel = New QuickBoardViewModel()
        Me.DataContext = _viewmodel
        ' Loads data once at startup, after DataContext is set, without waiting for Refresh.
        Me._viewmodel.RefreshCommand.Execute(Nothing)

    End Sub

End Class
