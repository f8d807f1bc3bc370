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

End Class
