Imports System.Windows

Public Class uc_ProgressBar
    Public Event ProgressValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Dim _prgvalue As Double = 0
    Dim _maxvalue As Double = 1
    Dim _minvalue As Double = 0

    Public Property ProgressValue() As Double
        Get
            Return _prgvalue
        End Get
        Set(ByVal value As Double)

            ' Out-of-range input is clamped, not rejected: with Min 0 and Max 1, setting 1.5
            ' stores 1.
            If value > _maxvalue Then
                _prgvalue = _maxvalue
            ElseIf value < _minvalue Then
                _prgvalue = _minvalue
            Else
                _prgvalue = value
            End If

            ' Raised on every set, even when the stored value is unchanged, and with Nothing as
            ' EventArgs.
            RaiseEvent ProgressValueChanged(Me, Nothing)
            refreshboyutlar()


        End Set
    End Property

    Sub refreshboyutlar()
        Try
            ' Width per unit times the value's distance from MinValue: ActualWidth 200, range 0
            ' to 1, value 0.25 gives 50; range 10 to 20, value 15 gives 100.
            ' A value left below a MinValue set later gives an empty bar, not a negative width.
            Dim oran = ActualWidth / (MaxValue - MinValue)
            Dim pac = Math.Max(0, oran * (_prgvalue - MinValue))
            ProgressGrid.Width = pac
            ProgressGrid.Background = Me.Foreground
        Catch ex As Exception
            Dim oran = Width / (MaxValue - MinValue)
            Dim pac = Math.Max(0, oran * (_prgvalue - MinValue))
            ProgressGrid.Width = pac
            ProgressGrid.Background = Me.Foreground
        End Try

    End Sub
    ''' <summary>
    ''' Changing a bound neither re-clamps the current value nor redraws.
    ''' </summary>
    Public Property MaxValue() As Double
        Get
            Return _maxvalue
        End Get
        Set(ByVal value As Double)
            _maxvalue = value
        End Set
    End Property
    Public Property MinValue() As Double
        Get
            Return _minvalue
        End Get
        Set(ByVal value As Double)
            _minvalue = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' ActualWidth is only known after layout, so the bar is sized again here.
    ''' </summary>
    Private Sub uc_ProgressBar_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        refreshboyutlar()
    End Sub
End Class
