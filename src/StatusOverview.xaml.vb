' A user control that shows a status name, a count and an hours figure as bindable dependency
' properties, with CLR wrappers over GetValue and SetValue. Only Hours has a change callback, and
' it writes the new value into HoursLabel itself.
Imports System.Windows

''' <summary>
''' Interaction logic for StatusOverview.xaml
''' </summary>
Partial Public Class StatusOverview
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Status() As String
        Get
            Return GetValue(StatusProperty)
        End Get
        Set(ByVal value As String)
            SetValue(StatusProperty, value)
        End Set
    End Property
    Public Property Count() As Integer
        Get
            Return GetValue(CountProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(CountProperty, value)
        End Set
    End Property
    Public Property Hours() As Double
        Get
            Return GetValue(HoursProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(HoursProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' The callback fires only when the value actually changes, so the label is not updated while
    ''' Hours stays at its default of 0.
    ''' </summary>
    Public Shared HoursProperty As DependencyProperty = DependencyProperty.Register("Hours", GetType(System.Double), GetType(StatusOverview), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnHoursChanged)))
    Public Shared CountProperty As DependencyProperty = DependencyProperty.Register("Count", GetType(Integer), GetType(StatusOverview))
    Public Shared StatusProperty As DependencyProperty = DependencyProperty.Register("Status", GetType(String), GetType(StatusOverview))

    Private Shared Sub OnHoursChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim obVC As StatusOverview = CType(sender, StatusOverview)

        ' A value of 3.5 is shown as 3.5, while 0 or any negative value leaves the label blank.
        If CDbl(e.NewValue) > 0 Then
            obVC.HoursLabel.Content = e.NewValue
        Else
            obVC.HoursLabel.Content = ""
        End If
    End Sub


End Class
