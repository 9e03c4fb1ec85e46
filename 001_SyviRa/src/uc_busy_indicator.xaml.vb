Imports System.Windows.Threading
Imports System.Windows.Controls

Public Class uc_busy_indicator


    Dim kapsayici As Grid
    Dim dispatcherTimer As DispatcherTimer
    Dim strinf As String = "Lütfen Bekleyiniz"
    ''' <summary>
    ''' A WPF element can have only one parent, so it is removed from the previous Grid, or from the
    ''' same Grid, before being added.
    ''' </summary>
    Public Function ShowThis(ByVal _kapsayici As Grid, Optional ByVal strinfo As String = "Lütfen Bekleyiniz.") As Boolean
        If kapsayici Is _kapsayici Then
            'neden yine yaptım'
            'biliyorum bir anlamı olmamalı'
            kapsayici.Children.Remove(Me)
        ElseIf Not kapsayici Is Nothing Then
            Try
                kapsayici.Children.Remove(Me)
            Catch ex As Exception

            End Try
        Else

        End If
        kapsayici = _kapsayici
        kapsayici.Children.Add(Me)
        ' The new text appears on the next tick, up to one second later.
        strinf = strinfo
        dispatcherTimer.Start()
        Return True
    End Function
    ''' <summary>
    ''' Only valid after ShowThis; otherwise kapsayici is Nothing.
    ''' </summary>
    Function CloseThis() As Boolean
        dispatcherTimer.Stop()
        kapsayici.Children.Remove(Me)
        Return True
    End Function

    Dim iplus As Integer = 0
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        dispatcherTimer = New DispatcherTimer()
        AddHandler dispatcherTimer.Tick, AddressOf saattimer
        dispatcherTimer.Interval = New TimeSpan(0, 0, 1)
        ' Sets the text at once instead of waiting a second; this first call shows two dots.
        saattimer(Nothing, Nothing)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub saattimer(sender As Object, e As System.EventArgs)
        ' Counts 1, 2, 0, giving two, three and one dot in turn.
        iplus += 1
        If iplus > 2 Then
            iplus = 0
        End If
        If iplus = 0 Then
            lblstatus.Content = strinf & "."
        ElseIf iplus = 1 Then
            lblstatus.Content = strinf & ".."
        ElseIf iplus = 2 Then
            lblstatus.Content = strinf & "..."
        End If
    End Sub

End Class
