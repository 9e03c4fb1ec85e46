Imports System.Windows.Input

''' <summary>
''' Device window of an m-2014-2 logger over TCP. The fields are bound to
''' cihaz.pemliminfo, so what is typed there is what Lim_Bilgileri_Kur sends.
''' </summary>
Public Class frm_limnigraph_2014
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the device's events, which are raised off
    ''' the UI thread.
    ''' </summary>
    Private WithEvents cihaz As velrerix_lim_2014_2

    Public Sub New(ByVal _cihaz As velrerix_lim_2014_2)
        InitializeComponent()
        ' Must be set before the combo box is filled, because selecting an item raises
        ' cbaralik_SelectionChanged, which writes through cihaz.
        cihaz = _cihaz
        ' Example: a station saved with the interval "7" finds no match, so "15" is selected, and
        ' the handler stores "15" back into ipdata.
        cbaralik.ItemsSource = Araliklar
        ' The reading asks for the sample count of this interval; a station without one is read
        ' as 15 minutes.
        cbaralik.SelectedItem = If(Araliklar.Contains(cihaz.ipdata.otokayitsiklik), cihaz.ipdata.otokayitsiklik, "15")
    End Sub

    Private Sub cbaralik_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbaralik.SelectionChanged
        ' SelectedItem is an Object and is converted to the field's type here; the choice is kept
        ' on the device's record, not only in the window.
        cihaz.ipdata.otokayitsiklik = cbaralik.SelectedItem
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Reads the logger as soon as the window shows, so the bound fields fill in without a
        ' click.
        cihaz.Lim_Bilgileri_Al()
    End Sub

    Private Sub vbtnbilgial_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnbilgial.MouseLeftButtonUp
        lbldurum.Content = "Limnigraf bilgileri alınıyor..."
        cihaz.Lim_Bilgileri_Al()
    End Sub

    Private Sub vbtnkur_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnkur.MouseLeftButtonUp
        lbldurum.Content = "Limnigraf kuruluyor..."
        cihaz.Lim_Bilgileri_Kur()
    End Sub

    Private Sub vbtndosyalar_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtndosyalar.MouseLeftButtonUp
        lbldurum.Content = "Dosyalar alınıyor..."
        cihaz.Lim_Dosyalari_Al()
    End Sub

    Private Sub vbtnsagimaralik_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnsagimaralik.MouseLeftButtonUp
        ' With no file selected this gives "", for which SagimTarihi keeps the device's LimDate; a
        ' file named 140325… gives 25 March 2014 instead.
        Dim ds As String = If(lstdosyalar.SelectedItem, "")
        lbldurum.Content = "Sağım yapılıyor..."
        cihaz.Lim_Sagim_Yap(ds, txtbassaat.Text, txtbitsaat.Text, cbaralik.SelectedItem, SagimTarihi(ds, cihaz.pemliminfo.LimDate))
    End Sub

    Private Sub cihaz_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles cihaz.EventLimnigrafBilgileriniAlindi
        ' Dispatcher.Invoke waits, so the device's thread is held until the fields have been
        ' rebound.
        Me.Dispatcher.Invoke(New Action(Sub() BilgiGoster(Me, lbldurum, e, cihaz.pemliminfo)))
    End Sub

    Private Sub cihaz_EventLimnigrafKuruldu(sender As Object, e As EventTipi) Handles cihaz.EventLimnigrafKuruldu
        Me.Dispatcher.Invoke(New Action(Sub() KurGoster(lbldurum, e)))
    End Sub

    Private Sub cihaz_EventLimnigrafFiles(sender As Object, e As EventTipi) Handles cihaz.EventLimnigrafFiles
        Me.Dispatcher.Invoke(New Action(Sub() DosyaGoster(lstdosyalar, lbldurum, e, cihaz.files)))
    End Sub

    Private Sub cihaz_EventLimnigrafYaniSagimBitti(sender As Object, e As SagimEventTipi) Handles cihaz.EventLimnigrafYaniSagimBitti
        ' frmroot is Nothing, so no folder is handed to the record window and no page is read
        ' again afterwards.
        Me.Dispatcher.Invoke(New Action(Sub() SagimKaydet(Me, lbldurum, cihaz.pemliminfo, e, Nothing)))
    End Sub
End Class
