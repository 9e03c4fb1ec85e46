Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32
Public Class MainWindow
    Sub New()

        ' Bu çağrı Tasarımcı tarafından gereklidir.
        InitializeComponent()

        ' InitializeComponent() çağrısından sonra ilk başlatmanızı ekleyin.

    End Sub

    ''' <summary>
    ''' Both pages are built once with the window and reused on every switch, so their selections
    ''' and loaded data survive moving back and forth. WithEvents lets the NextPageUpdate handlers
    ''' below swap between them.
    ''' </summary>
    Private WithEvents pgipitems As New Page_Ip_Items()
    Private WithEvents pgipstationitems As New Page_Ip_Station_Items()
    ''' <summary>
    ''' Index of the page currently shown in anagrid: 0 for the item page and 1 for the station
    ''' page. The refresh handlers read it to decide which page to reload.
    ''' </summary>
    Dim sayfa As Integer = 0
    Dim basstil As Integer = 0

    ''' <summary>
    ''' Records the page index first, then rebuilds the grid's content. An index other than 0 or 1
    ''' still changes sayfa but leaves the grid untouched.
    ''' </summary>
    Public Sub anaformyenile(ByVal i As Integer)
        sayfa = i
        Select Case i
            Case 0
                anagrid.Children.Clear()
                anagrid.Children.Add(pgipitems)
            Case 1
                anagrid.Children.Clear()

                ' The station page gets the current selection before it is added and refreshed, so
                ' yenile works on whatever the user picked on the item page.
                pgipstationitems.itms = pgipitems.selecteditems
                anagrid.Children.Add(pgipstationitems)
                pgipstationitems.yenile()

        End Select
    End Sub

    Sub cmdZip_Click()

        Dim objShell As Object
        objShell = CreateObject("Shell.Application")
        objShell.NameSpace("c:\testzip.zip").CopyHere("c:\test")

        objShell = Nothing

    End Sub

    ''' <summary>
    ''' Compares the update stamp returned by the web service with the text stored in appinfo.txt
    ''' beside the executable. The comparison is an exact string match, so any difference in spacing
    ''' or format counts as a new version.
    ''' </summary>
    Private Sub güncellemedenetleyeni()
        Try
            genel.errlogadd("Güncelleme denetimi başladı...")
            Dim uygulamayolu As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            Dim uygulamaklasoru As String = My.Application.Info.DirectoryPath
            Dim appadi As String = System.Reflection.Assembly.GetExecutingAssembly().Location.Substring(Reflection.Assembly.GetExecutingAssembly().Location.LastIndexOf("\") + 1)

            Dim wbs As New ServiceReference1.WebServiceSoapClient(New ServiceModel.BasicHttpBinding, New System.ServiceModel.EndpointAddress("http://ixvemex.example/Services/WebService.asmx"))
            Dim updated As String = wbs.GetHidroServerUpdateDate()
            ' Stays empty when appinfo.txt is missing, so any non-empty stamp from the service
            ' then starts the updater.
            Dim currentupdated As String = ""
            If System.IO.File.Exists(uygulamaklasoru & "\appinfo.txt") Then
                currentupdated = System.IO.File.ReadAllText(uygulamaklasoru & "\appinfo.txt")
            End If


            If currentupdated = updated Then
                lbldurum.Content = " Uygulama Güncel."
            Else
                ' On a mismatch the separate updater program is launched and this process ends at
                ' once through Environment.Exit.
                System.Diagnostics.Process.Start(uygulamaklasoru & "\Ixvemex_HidroServer_Update_App.exe")
                System.Environment.[Exit](0)
                Application.Current.Shutdown()
            End If
        Catch ex As Exception
            genel.errlogadd("Güncelleme hata : " & ex.ToString)
            lbldurum.Content = " GÜNCELLEME GERÇEKLEŞTİRİLEMEDİ..."
        End Try
    End Sub

    Private Sub GuncellemeDenetle()
        Try


            ' Get the object used to communicate with the server.
            Dim velrerix As New ServiceReference1.WebServiceSoapClient()
            Dim gelentarih As String = velrerix.GetHidroServerUpdateDate()
            ' HTTP ya da FTP adresindeki dosyayı çekiyoruz
            Dim istek As System.Net.WebRequest = System.Net.WebRequest.Create("https://ixvemex.example/guncel/hidroserver2010.txt")
            ' İsteğimize karşılık gelen cevap bilgimiz

            Dim cevap As System.Net.WebResponse = istek.GetResponse()
            ' Cevabımızın akış bilgisi
            Dim okuyucu As New System.IO.StreamReader(cevap.GetResponseStream())
            ' HTTP akış bilgisine göre dosyayı okumaya başlıyoruz
            Dim guncellik As String = okuyucu.ReadToEnd()
            Dim versiyon As String = My.Application.Info.Version.ToString()
            ' Both the version text and the package it names come over HTTPS, so neither the
            ' address to download from nor the package can be swapped on the way.
            If guncellik.Split("#"c)(0) <> versiyon AndAlso guncellik.Split("#"c)(1).StartsWith("https://") Then
                If MessageBox.Show("Güncelleme Mevcut, Güncelleme Yapılsın mı?", "IXVEMEX", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ' The package goes to the all-users application data folder, and any earlier
                    ' copy there is deleted before the new download is written.
                    Dim dosya As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\HidroServerGuncel.zip"
                    If File.Exists(dosya) Then File.Delete(dosya)
                    My.Computer.Network.DownloadFile(guncellik.Split("#"c)(1), dosya)
                    ' Process.Start on the zip opens it with whatever program the shell associates
                    ' with that file type, after which the application shuts down.
                    System.Diagnostics.Process.Start(dosya)
                    Application.Current.Shutdown()
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            Dim test As String = Nothing
            test.Trim()
        Catch ex As Exception

        End Try
        ' The update check runs before anything else on load, since a pending update ends the
        ' process before timers or database tests start.
        güncellemedenetleyeni()

        Dim saatzamanlayici As New System.Windows.Threading.DispatcherTimer()
        AddHandler saatzamanlayici.Tick, AddressOf saattimer
        ' One-minute interval. The direct call after Start fills the date and time labels
        ' immediately instead of leaving them blank for the first minute.
        saatzamanlayici.Interval = New TimeSpan(0, 1, 0)
        saatzamanlayici.Start()
        saattimer(Nothing, Nothing)
        ' The startup setting picks the opening page: "1" gives the item page, "0" the station
        ' page, and any other value leaves sayfa at its default of 0.
        If My.Settings.yazilimbaslangici = "1" Then
            sayfa = 0
        End If
        If My.Settings.yazilimbaslangici = "0" Then
            sayfa = 1
        End If

        Try
            operations.RefreshSQLDatabaseler()
            ' Clearing the label here replaces the update message with the database report, so it
            ' ends up listing only databases that failed.
            lbldurum.Content = ""
            For Each sd As sql_data_type In operations.lstSQLDatabase

                ' A database counts as healthy only when the connection succeeds and all three
                ' required tables are found. Each failing one appends its name to the status
                ' label.
                Dim anasonuc As operations.TestSQLData = operations.TestConnectionSQLWithString(sd.connection, sd.type, 1)
                If anasonuc.IsConnected And anasonuc.IsTableIstasyon And anasonuc.IsTableOlcumler And anasonuc.IsTableAnlikOlcumler Then
                Else
                    lbldurum.Content += sd.name & " isimli databasede bir hata mevcut.   "
                End If
            Next
        Catch ex As Exception
        End Try
        anaformyenile(sayfa)
        ' The application folder is created if missing, so both reading the notes here and saving
        ' them later have a folder to use.
        If Not System.IO.Directory.Exists(My.Settings.appklasoru) Then
            System.IO.Directory.CreateDirectory(My.Settings.appklasoru)
        End If
        If System.IO.File.Exists(My.Settings.appklasoru & "\Nots.txt") Then
            txtnot.Text = System.IO.File.ReadAllText(My.Settings.appklasoru & "\Nots.txt")
        Else
            txtnot.Text = "Notunuzu yazın ve kaydediniz." & vbCrLf & "Write your nots and save."
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the date and time labels on each timer tick. The day is zero-padded, so the 5th
    ''' shows as "05".
    ''' </summary>
    Private Sub saattimer(sender As Object, e As EventArgs)
        If Date.Now.Day < 10 Then
            Me.lblgeneltargun.Content = "0" & Date.Now.Day.ToString
        Else
            Me.lblgeneltargun.Content = Date.Now.Day.ToString
        End If
        Try
            ' DayOfWeek counts from Sunday as 0, so adding 6 and taking mod 7 makes Monday 0 and
            ' Sunday 6 for the name table. The month is likewise shifted to a zero-based index.
            Me.lblgeneltargunyazi.Content = genel.sTarihGun((Date.Now.DayOfWeek + 6) Mod 7)
            Me.lblgeneltarsaat.Content = Date.Now.ToShortTimeString
            Me.lblgeneltaryil.Content = Date.Now.Year.ToString()
            Me.lblgentaray.Content = genel.sTarihAy(Date.Now.Month - 1).ToString()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub ipbaglantisiyenile()

    End Sub
    Private Sub menuitem_about_Click(sender As Object, e As RoutedEventArgs) Handles menuitem_about.Click, vLinkButton8.MouseLeftButtonUp
        My.Windows.frmAbout.Show()
    End Sub

    ''' <summary>
    ''' After the IP list dialog closes, the station page is reloaded even when the item page is the
    ''' one on screen.
    ''' </summary>
    Private Sub vbtnipsett_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vbtnipsett.MouseLeftButtonUp
        My.Windows.frm_iplist.ShowDialog()
        pgipstationitems.yenile()
    End Sub

    ''' <summary>
    ''' Each page raises NextPageUpdate to ask for the other one, so these two handlers form a
    ''' back-and-forth navigation.
    ''' </summary>
    Private Sub pgipitems_NextPageUpdate(sender As Object, e As EventArgs) Handles pgipitems.NextPageUpdate
        anaformyenile(1)
    End Sub

    Private Sub pgipstationitems_NextPageUpdate(sender As Object, e As EventArgs) Handles pgipstationitems.NextPageUpdate
        anaformyenile(0)
    End Sub

    Private Sub vLinkButton7_MouseLeftButtonUp(sender As Object, e As RoutedEventArgs) Handles vLinkButton7.MouseLeftButtonUp, MenuItem2.Click
        System.Diagnostics.Process.Start("http://ixvemex.example/")
    End Sub

    ''' <summary>
    ''' Only the item page is reloaded here; when the station page is shown nothing happens.
    ''' </summary>
    Private Sub VLinkButton1_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        If sayfa = 0 Then
            pgipitems.yenile()
        Else

        End If
    End Sub

    Private Sub MenuItem1_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem1.Click
        Application.Current.Shutdown()
    End Sub

    Private Sub vLinkButton2_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vLinkButton2.MouseLeftButtonUp
        My.Windows.frmServerAyarlari.Show()
    End Sub

    ''' <summary>
    ''' Answering Yes kills the process outright rather than letting the close continue. Answering
    ''' No cancels the close and keeps the window open.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If MsgBox("Çıkmak istediğinizden eminmisiniz.", vbYesNo, My.Application.Info.Title) = vbYes Then
                Process.GetCurrentProcess.Kill()
            Else
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub mnserverayarlari_Click(sender As Object, e As RoutedEventArgs) Handles mnserverayarlari.Click
        My.Windows.frmServerAyarlari.Show()
    End Sub
    ''' <summary>
    ''' The dialog is modal, so the reload of whichever page sayfa names runs only after the user
    ''' has finished with the IP list.
    ''' </summary>
    Private Sub mniplistesi_Click(sender As Object, e As RoutedEventArgs) Handles mniplistesi.Click
        My.Windows.frm_iplist.ShowDialog()
        If sayfa = 0 Then pgipitems.yenile()
        If sayfa = 1 Then pgipstationitems.yenile()
    End Sub

    Private Sub MenuItem3_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem3.Click
        My.Windows.frmServerAyarlari.ShowDialog()
        If sayfa = 0 Then pgipitems.yenile()
        If sayfa = 1 Then pgipstationitems.yenile()
    End Sub

    Private Sub vlinkbtngnlayarlar_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vlinkbtngnlayarlar.MouseLeftButtonUp
        My.Windows.frm_ayarlar.ShowDialog()
        If sayfa = 1 Then

        Else

        End If
    End Sub

    ''' <summary>
    ''' Public entry point for reloading the station page from outside this window.
    ''' </summary>
    Sub istyenileee()
        pgipstationitems.yenile()
    End Sub

    Private Sub mngenelayarlar_MouseLeftButtonUp(sender As Object, e As RoutedEventArgs) Handles mngenelayarlar.Click
        My.Windows.frm_ayarlar.ShowDialog()
        If sayfa = 1 Then

        Else

        End If
    End Sub

    Private Sub VLinkButton3_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles VLinkButton3.MouseLeftButtonUp
        My.Windows.frm_lim_manuel_baglanti.ShowDialog()
    End Sub

    ''' <summary>
    ''' Overwrites the notes file with the box's text and stamps the label with the save time. On a
    ''' write failure the label keeps its previous text.
    ''' </summary>
    Private Sub vbtnnotekaydet_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vbtnnotekaydet.MouseLeftButtonUp
        Try
            System.IO.File.WriteAllText(My.Settings.appklasoru & "\Nots.txt", txtnot.Text)
            lblnotdurum.Content = "Kaydedildi. " & Now.ToLongTimeString
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The two mode buttons act as a pair: checking one unchecks the other, swaps their border
    ''' highlights and sets the station page's display mode. If unchecking raises the other handler,
    ''' that handler does nothing because it acts only when Checked is True.
    ''' </summary>
    Private Sub vbtnstandart_CheckedChanged(sender As Object, e As Boolean) Handles vbtnstandart.CheckedChanged
        If vbtnstandart.Checked = True Then
            vbtnharita.Checked = False
            brdrharita.BorderBrush = New SolidColorBrush(Color.FromArgb(0, 255, 255, 255))
            brdrharita.Background = New SolidColorBrush(Color.FromArgb(0, 0, 74, 122))
            ' Alpha 60 gives a faint white border to the chosen mode, while the alpha 0 colors
            ' leave the other mode's border and fill fully transparent.
            brdrstandart.BorderBrush = New SolidColorBrush(Color.FromArgb(60, 255, 255, 255))
            brdrstandart.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
            pgipstationitems.isMode = Page_Ip_Station_Items.mode.Standart
        End If
    End Sub

    Private Sub vbtnharita_CheckedChanged(sender As Object, e As Boolean) Handles vbtnharita.CheckedChanged
        If vbtnharita.Checked = True Then
            vbtnstandart.Checked = False
            brdrharita.BorderBrush = New SolidColorBrush(Color.FromArgb(60, 255, 255, 255))
            brdrharita.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
            brdrstandart.BorderBrush = New SolidColorBrush(Color.FromArgb(0, 255, 255, 255))
            brdrstandart.Background = New SolidColorBrush(Color.FromArgb(0, 0, 74, 122))
            pgipstationitems.isMode = Page_Ip_Station_Items.mode.Map
        End If
    End Sub

    ''' <summary>
    ''' Every keystroke passes the whole text to the station page's filter, so filtering follows
    ''' typing with no separate search step.
    ''' </summary>
    Private Sub textBox1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles textBox1.TextChanged
        pgipstationitems.SetFilter(textBox1.Text)
    End Sub

    Private Sub vbtnserial_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vbtnserial.MouseLeftButtonUp
        Dim frmserial As New Window1
        frmserial.ShowDialog()
    End Sub

    Private Sub label1_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles label1.MouseLeftButtonUp

        Dim frmserial As New frmXSLAktar
        frmserial.ShowDialog()
    End Sub

    ''' <summary>
    ''' Clicking the clock label lets the user choose a background image. UniformToFill fills the
    ''' grid and crops what overflows, and the choice is not saved, so it lasts only for this
    ''' session.
    ''' </summary>
    Private Sub lblgeneltarsaat_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles lblgeneltarsaat.MouseLeftButtonUp
        Dim ofd As New Microsoft.Win32.OpenFileDialog
        ofd.Filter = "Image files (*.jpg, *.jpeg, *.jpe, *.jfif, *.png) | *.jpg; *.jpeg; *.jpe; *.jfif; *.png"

        If ofd.ShowDialog = True Then

            Dim ib As New ImageBrush
            ' The Image control only holds the bitmap before it is handed to the brush; it is
            ' never added to the window.
            Dim i As New Image
            i.Source = New BitmapImage(New Uri(ofd.FileName))
            ib.ImageSource = i.Source
            ib.Stretch = Stretch.UniformToFill
            grdarkaplan.Background = ib
        End If
    End Sub

    Private Sub vbtnsqldatabase_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vbtnsqldatabase.MouseLeftButtonUp
        Dim sql As New frm_sql_databaseler
        sql.ShowDialog()
    End Sub
End Class
