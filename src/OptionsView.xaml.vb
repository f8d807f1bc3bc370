Imports System.Windows

Public Class OptionsView

    ''' <summary>
    ''' Only builds the XAML controls; option values are not loaded here.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub TFSServerComboBox_SelectionChanged(ByVal sender As Object, ByVal e As Controls.SelectionChangedEventArgs)
        CType(DataContext, OptionsViewModel).TFSServerSelectedCommand.Execute(Nothing)
    End Sub

    Private Sub ProjectComboBox_SelectionChanged(ByVal sender As Object, ByVal e As Controls.SelectionChangedEventArgs)
        CType(DataContext, OptionsViewModel).TFSProjectSelectedCommand.Execute(Nothing)
    End Sub

End Class
