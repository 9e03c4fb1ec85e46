Imports System.Windows.Input

''' <summary>
''' Device window of an m-2008-1-2 logger (VelrerixLim). The fields are bound to the device's
''' record, so what is typed there is what SetDatafromip sends.
''' </summary>
Public Class frm_limnigraph_com
    Private WithEvents cihaz As VelrerixLim

    Public Sub New(ByVal _cihaz As VelrerixLim)
        InitializeComponent()
        cihaz = _cihaz
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cihaz.GetDatafromip()
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        cihaz.Dispose()
    End Sub

    Private Sub vbtnbilgial_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnbilgial.MouseLeftButtonUp
        lbldurum.Content = "Limnigraf bilgileri alınıyor..."
        cihaz.GetDatafromip()
    End Sub

    Private Sub vbtnkur_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnkur.MouseLeftButtonUp
        lbldurum.Content = "Limnigraf kuruluyor..."
        ' SetDatafromip works on the calling thread, so it is given one of its own.
        Dim t As New Threading.Thread(AddressOf cihaz.SetDatafromip)
        t.Start()
    End Sub

    ''' <summary>
    ''' Downloads every block the record names, from sagimbas to the last one, sagimson + 2 as the
    ''' panels count it.
    ''' </summary>
    Private Sub vbtnsagim_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnsagim.MouseLeftButtonUp
        If DataContext Is Nothing Then
            lbldurum.Content = "Önce limnigraf bilgilerini alın."
            Return
        End If
        lbldurum.Content = "Sağım yapılıyor..."
        cihaz.GetSagim(cihaz.sagimbas, cihaz.sagimson + 2)
    End Sub

    Private Sub cihaz_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles cihaz.EventLimnigrafBilgileriniAlindi
        Me.Dispatcher.Invoke(New Action(Sub() BilgiGoster(Me, lbldurum, e, cihaz)))
    End Sub

    Private Sub cihaz_EventLimnigrafKuruldu(sender As Object, e As EventTipi) Handles cihaz.EventLimnigrafKuruldu
        Me.Dispatcher.Invoke(New Action(Sub() KurGoster(lbldurum, e)))
    End Sub

    ''' <summary>
    ''' Writes the downloaded bytes as they came into a raw file under Sagimlar\StationNo, which
    ''' frmVeriKayit reads and splits into days; its report and the .ard files go to the same folder.
    ''' </summary>
    Private Sub cihaz_EventLimnigrafıSagimBitti(sender As Object, e As SagimEventTipi) Handles cihaz.EventLimnigrafıSagimBitti
        Me.Dispatcher.Invoke(New Action(Sub()
                                            If e._Error Or e.bytes Is Nothing Then
                                                lbldurum.Content = "Sağım yapılamadı. " & e._ErrorMessage
                                                Return
                                            End If
                                            lbldurum.Content = "Sağım bitti: " & Now.ToString
                                            Dim frm As New frmVeriKayit
                                            frm.Owner = Me
                                            frm.station = cihaz
                                            frm.ds = My.Settings.appklasoru & "\Sagimlar\" & cihaz.StationNo & "\"
                                            IO.Directory.CreateDirectory(frm.ds)
                                            frm.file = frm.ds & "hamdata" & Now.ToString("yyMMddHHmmss") & ".phmdata"
                                            IO.File.WriteAllBytes(frm.file, e.bytes)
                                            frm.ShowDialog()
                                        End Sub))
    End Sub
End Class
