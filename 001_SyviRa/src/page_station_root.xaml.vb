' Shows one station root folder. It reads the station definition from genel.tan in that folder
' into the text boxes, lists the subfolders and the .ard/.txt files in two explorer lists, and
' stores the folder in settings. StationRootPath is the shared state: loading, going up, opening a
' folder, saving the definition and closing a device dialog all end in rootyenile, which re-reads
' the disk. The two device buttons first make sure the selected serial port is present, then open
' a limnigraph dialog over a serial connection.
Imports SpreadsheetLight
Imports System.IO
Imports System.Xml.Serialization
Imports System.IO.Ports
Public Class page_station_root
    Public StationRootPath As String
    ''' <summary>
    ''' Holds the definition last read from genel.tan, or Nothing when that read failed.
    ''' </summary>
    Dim istasyon As genel.istasyontanim = Nothing
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' An empty path does nothing. A failed definition read clears the fields and sets the caption
    ''' to "Oluştur"; a good read sets it to "Kaydet". If the folder listing fails, StationRootPath
    ''' and the path boxes have already changed, but the lists and the stored setting keep their old
    ''' values.
    ''' </summary>
    Public Sub rootyenile(ByVal path As String)
        If (path <> "") Then
            StationRootPath = path
            Dim istanimv As String = path + "\genel.tan"
            Try
                istasyon = genel.istanimoku(istanimv)
                txtistno.Text = istasyon.istn
                txtistadi.Text = istasyon.ista
                txtsuadi.Text = istasyon.suadi
                txtbolgeadi.Text = istasyon.bolge
                vbtnistasyonolustur.Content = "Kaydet"
            Catch ex As Exception
                istasyon = Nothing
                txtistno.Text = ""
                txtistadi.Text = ""
                txtsuadi.Text = ""
                txtbolgeadi.Text = ""
                vbtnistasyonolustur.Content = "Oluştur"
            End Try
            txtrootpath.Text = StationRootPath
            txtdizintitle.Text = StationRootPath
            Dim Foldernames() As String
            Try
                Foldernames = Directory.GetDirectories(StationRootPath)
            Catch ex As Exception
                ' A missing or unreadable folder is reported and not saved as the root.
                MessageBox.Show("Klasör açılamadı: " + StationRootPath)
                Return
            End Try
            Dim pathvs As New List(Of UCListExplorerViewer.PathType)
            Dim i As Integer
            For i = 0 To Foldernames.Length - 1
                pathvs.Add(New UCListExplorerViewer.PathType(Foldernames(i).Trim, UCListExplorerViewer.PathTypes.Folder))
            Next
            ucrootlist.Review(pathvs)

            Dim Filenames() As String = Directory.GetFiles(StationRootPath)
            Dim pathvsfile As New List(Of UCListExplorerViewer.PathType)
            Dim k As Integer
            For k = 0 To Filenames.Length - 1
                ' Blank names and a bare line-feed entry are dropped before any extension is
                ' checked.
                If (Filenames(k).Trim <> "" And Filenames(k) <> Chr(10)) Then
                    ' The dot is searched in the whole path, so for "C:\st\data.ARD" the extension
                    ' is "ard" and the file is listed. For "C:\a.b\file" the text after the dot is
                    ' "b\file", which matches neither extension, so the file is dropped.
                    Dim dotlocfile As Integer = Filenames(k).LastIndexOf(".")
                    If (dotlocfile <> -1) Then ' File Detected
                        If (Filenames(k).Substring(dotlocfile + 1).ToLower = "ard" Or _
                            Filenames(k).Substring(dotlocfile + 1).ToLower = "txt") Then
                            pathvsfile.Add(New UCListExplorerViewer.PathType(Filenames(k).Trim, UCListExplorerViewer.PathTypes.File))
                        End If

                    Else
                        ' A name with no dot anywhere in its path is added with the Folder type,
                        ' not File.
                        pathvsfile.Add(New UCListExplorerViewer.PathType(Filenames(k).Trim, UCListExplorerViewer.PathTypes.Folder))
                    End If

                End If
            Next
            ucfileslist.Review(pathvsfile)
            ' The root is saved to settings once its folder has been read, so it is restored on
            ' the next load.
            My.Settings.selectedstationroot = StationRootPath
            My.Settings.Save()
        End If
    End Sub
    Private Sub page_station_root_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Settings and disk are read only at run time, not in the designer.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) = False Then
            StationRootPath = My.Settings.selectedstationroot
            If (String.IsNullOrEmpty(StationRootPath)) Then
                ' The application folder is used when no root has been stored yet.
                StationRootPath = My.Settings.appklasoru
            End If
            rootyenile(StationRootPath)
        End If

    End Sub

    Private Sub vrothexplorerup_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles vrothexplorerup.MouseLeftButtonUp
        ' The path goes up one level. "C:\data\st1\" splits into {"C:","data","st1",""}; because
        ' the last part is empty, parts 0..1 are kept, giving "C:\data\". "C:\data\st1" gives the
        ' same result through the other branch. "C:\data" has two parts and becomes "C:\". "C:\"
        ' also splits into two parts and stays "C:\".
        Dim strrootp() As String = StationRootPath.Split({"\"c})
        Dim newpath As String = ""
        If (strrootp.Length > 2) Then
            If (String.IsNullOrEmpty(strrootp(strrootp.Length - 1))) Then
                For i = 0 To strrootp.Length - 3
                    newpath += strrootp(i) + "\"
                Next
            Else
                For i = 0 To strrootp.Length - 2
                    newpath += strrootp(i) + "\"
                Next
            End If
        ElseIf strrootp.Length = 2 Then
            newpath = strrootp(0) + "\"
        Else
            ' A single part such as "C:" is kept unchanged.
            newpath = StationRootPath
        End If
        rootyenile(newpath)
    End Sub

    Private Sub ucrootlist_PathOpen(sender As Object, e As UCListExplorerViewer.PathType) Handles ucrootlist.PathOpen
        If (e.Type = UCListExplorerViewer.PathTypes.Folder) Then
            ' The trailing backslash makes the up-navigation split end with an empty part.
            StationRootPath = e.Path + "\"
            rootyenile(StationRootPath)
        End If
    End Sub

    ''' <summary>
    ''' The number, name and water-name fields are required; the region may be empty.
    ''' </summary>
    Private Sub vbtnistasyonolustur_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles vbtnistasyonolustur.MouseLeftButtonUp
        Dim istanimv As String = StationRootPath + "\genel.tan"
        If (String.IsNullOrEmpty(txtistno.Text) Or _
            String.IsNullOrEmpty(txtistadi.Text) Or _
            String.IsNullOrEmpty(txtsuadi.Text)) Then
            MessageBox.Show("Lütfen Bilgileri Doldurunuz.")
        Else
            Try
                ' An existing file is read again so that fields not shown on this page keep their
                ' stored values.
                istasyon = genel.istanimoku(istanimv)
                istasyon.istn = txtistno.Text
                istasyon.ista = txtistadi.Text
                istasyon.suadi = txtsuadi.Text
                istasyon.bolge = txtbolgeadi.Text
            Catch ex As Exception
                ' When no readable definition exists, a new one is made and stamped with today's
                ' short date as its opening date.
                istasyon = New genel.istasyontanim
                istasyon.istn = txtistno.Text
                istasyon.ista = txtistadi.Text
                istasyon.suadi = txtsuadi.Text
                istasyon.bolge = txtbolgeadi.Text
                istasyon.acilistarihi = Now.ToShortDateString
            End Try
            genel.istanimyaz(istanimv, istasyon)
            MessageBox.Show("İstasyon Oluşturuldu.")
            ' The refresh reads the file just written, so the caption turns to "Kaydet".
            rootyenile(StationRootPath)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the stored port name exactly matches one of the ports present now.
    ''' </summary>
    Public Function PortSorgula() As Boolean
        If (SerialPort.GetPortNames.Length > 0) Then
            Dim Ports() As String = SerialPort.GetPortNames()
            For Each port As String In Ports
                If port = My.Settings.selectedserialname Then
                    Return True
                End If
            Next
            Return False
        Else
            Return False
        End If

    End Function

    Private Sub vbtn2015samandirali_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles vbtn2015samandirali.MouseLeftButtonUp
' After the port dialog is accepted, the check runs again. The loop goes on until the port is
' found or the dialog is cancelled. With no ports at all, the click does nothing.
LoopEntry:
        If (SerialPort.GetPortNames.Length > 0) Then
            If PortSorgula() Then
                ' The connection descriptor is set to serial mode, with the port taken from
                ' settings.
                Dim ip As New Ip_Data_Type
                ip.ip = "Serial : " + My.Settings.selectedserialname + " "
                ip.isSerial = True
                ip.SerialPortName = My.Settings.selectedserialname
                Dim yeni As New frm_limnigraph_2015_Samandirali_1(New velrerix_lim_2015_1_Samandirali(ip))
                yeni.frmroot = Me
                yeni.ShowDialog()
                ' The folder is read again after the modal dialog closes, so files written during
                ' the session appear.
                rootyenile(StationRootPath)
            Else
                Dim frm As New frm_SeriPortSet
                Dim sonuc As Boolean? = frm.ShowDialog
                If (sonuc = True) Then
                    GoTo LoopEntry
                Else
                    MessageBox.Show("İletişim Kurabilmeniz için lütfen bir port seçin.")
                End If
            End If
        End If
    End Sub

    Private Sub vlinkbtngnlayarlar_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles vlinkbtngnlayarlar.MouseLeftButtonUp
        Dim frm As New frm_SeriPortSet
        frm.ShowDialog()
    End Sub

    Private Sub vbtn2014basincli_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles vbtn2014basincli.MouseLeftButtonUp
' Same port check and retry loop as the 2015 button, but for the 2014 pressure device.
LoopEntry:
        If (SerialPort.GetPortNames.Length > 0) Then
            If PortSorgula() Then
                Dim ip As New Ip_Data_Type
                ip.ip = "Serial : " + My.Settings.selectedserialname + " "
                ip.isSerial = True
                ip.SerialPortName = My.Settings.selectedserialname
                Dim yeni As New frm_limnigraph_2014_3_basincli(New velrerix_lim_2014_3_basincli(ip))
                yeni.frmroot = Me
                yeni.ShowDialog()
                rootyenile(StationRootPath)
            Else
                Dim frm As New frm_SeriPortSet
                Dim sonuc As Boolean? = frm.ShowDialog
                If (sonuc = True) Then
                    GoTo LoopEntry
                Else
                    MessageBox.Show("İletişim Kurabilmeniz için lütfen bir port seçin.")
                End If
            End If
        End If
    End Sub

    Private Sub ucfileslist_FileOpen(ByVal sender As Object, ByVal e As UCListExplorerViewer.PathType) Handles ucfileslist.FileOpen
        Try
            ' The file opens in its associated program; any failure is ignored without a message.
            System.Diagnostics.Process.Start(e.Path)
        Catch ex As Exception

        End Try

    End Sub
End Class
