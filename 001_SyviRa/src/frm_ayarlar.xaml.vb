' Settings window where the user picks a data folder and whether the program starts in server or
' client mode. Values are read from My.Settings on load and written back when the user confirms.
' Closing is cancelled and the window only hidden, so the same instance can be shown again.
' Confirming creates the folder, stores the choices, appends the folder to a pipe-separated
' history of used paths, saves the settings and ends the process so they take effect on restart.
Imports System.ComponentModel

''' <summary>
''' frm_ayarlar.xaml etkileşim mantığı
''' </summary>
Partial Public Class frm_ayarlar
    Sub New()
        ' Bu çağrı tasarımcı için gereklidir.
        InitializeComponent()
        ' InitializeComponent() çağrısından sonra herhangi bir başlangıç işlemini ekleyin.
    End Sub
    ''' <summary>
    ''' Because this cancels every close, each Me.Close() elsewhere in the class only hides the
    ''' window.
    ''' </summary>
    Private Sub frm_ayarlar_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Visibility = Visibility.Hidden
    End Sub
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        cbdatakayitkonum.Items.Clear()
        If Not String.IsNullOrEmpty(My.Settings.baslatmapaths) Then
            ' The history ends with a separator, so "c:\a\|d:\b\|" splits into "c:\a\", "d:\b\"
            ' and "", and the empty last entry is skipped below.
            Dim arrstr() As String = My.Settings.baslatmapaths.Split("|"c)
            For Each tmpstr As String In arrstr
                If Not String.IsNullOrEmpty(tmpstr) Then
                    cbdatakayitkonum.Items.Add(tmpstr)
                End If
            Next
        End If
        ' Stored codes "0" to "3" map to rb1 to rb4; any other value leaves no option checked.
        If My.Settings.datakayitsecimi = "0" Then
            rb1.IsChecked = True
        End If
        If My.Settings.datakayitsecimi = "1" Then
            rb2.IsChecked = True
        End If
        If My.Settings.datakayitsecimi = "2" Then
            rb3.IsChecked = True
        End If
        If My.Settings.datakayitsecimi = "3" Then
            rb4.IsChecked = True
        End If
        If My.Settings.yazilimbaslangici = "0" Then
            rbserverduzeniilecalis.IsChecked = True
        End If
        cbonkayitsistemi.IsChecked = My.Settings.onkayitsistemi
        If My.Settings.yazilimbaslangici = "1" Then
            rbclientduzeniilecalis.IsChecked = True
        End If
        ' Setting IsChecked above raises the Checked handlers, which overwrite the text. This line
        ' must come last to restore the saved folder, while keeping the read-only state the
        ' handler set.
        cbdatakayitkonum.Text = My.Settings.appklasoru
    End Sub

    Private Sub rb1_Checked(sender As Object, e As RoutedEventArgs) Handles rb1.Checked
        If rb1.IsChecked = True Then
            ' The preset choices fill in a fixed folder and lock the box so it cannot be edited.
            cbdatakayitkonum.Text = "c:\peminternet2013\"
            cbdatakayitkonum.IsReadOnly = True
        End If
    End Sub
    Private Sub rb2_Checked(sender As Object, e As RoutedEventArgs) Handles rb2.Checked
        If rb2.IsChecked = True Then
            cbdatakayitkonum.Text = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Ixvemex\"
            cbdatakayitkonum.IsReadOnly = True
        End If

    End Sub

    Private Sub rb3_Checked(sender As Object, e As RoutedEventArgs) Handles rb3.Checked
        If rb3.IsChecked = True Then
            cbdatakayitkonum.Text = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Ixvemex\"
            cbdatakayitkonum.IsReadOnly = True
        End If
    End Sub

    Private Sub rb4_Checked(sender As Object, e As RoutedEventArgs) Handles rb4.Checked
        If rb4.IsChecked = True Then
            ' The custom choice clears the box and unlocks it so the user can type or pick a path.
            cbdatakayitkonum.Text = ""
            cbdatakayitkonum.IsReadOnly = False
        End If
    End Sub

    Private Sub VLinkButton2_CheckedChanged(sender As Object, e As Boolean) Handles VLinkButton2.CheckedChanged

    End Sub

    Private Sub VLinkButton2_MouseLeftButtonUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
        Dim di As IO.DirectoryInfo
        Try
            ' An empty or malformed path makes this throw. Create also makes any missing parent
            ' folders.
            di = New IO.DirectoryInfo(cbdatakayitkonum.Text)
            If Not di.Exists Then
                di.Create()
            End If
        Catch ex As Exception
            ' On failure nothing is saved and the window is hidden.
            MessageBox.Show("Hatalı konum Kaydı.")
            Me.Close()
            Exit Sub
        End Try

        My.Settings.appklasoru = cbdatakayitkonum.Text
        If rb1.IsChecked = True Then
            My.Settings.datakayitsecimi = "0"
        End If
        If rb2.IsChecked = True Then
            My.Settings.datakayitsecimi = "1"
        End If
        If rb3.IsChecked = True Then
            My.Settings.datakayitsecimi = "2"
        End If
        If rb4.IsChecked = True Then
            My.Settings.datakayitsecimi = "3"
        End If
        If rbserverduzeniilecalis.IsChecked = True Then
            My.Settings.yazilimbaslangici = "0"
        End If
        My.Settings.onkayitsistemi = CBool(cbonkayitsistemi.IsChecked)
        If rbclientduzeniilecalis.IsChecked = True Then
            My.Settings.yazilimbaslangici = "1"
        End If
        ' The comparison is exact, so "C:\Data\" and "c:\data\" or "c:\data" are treated as
        ' different and the new form is appended.
        Dim varmi As Boolean = False
        If Not String.IsNullOrEmpty(My.Settings.baslatmapaths) Then
            Dim arrstr() As String = My.Settings.baslatmapaths.Split("|"c)
            For Each tmpstr As String In arrstr
                If Not String.IsNullOrEmpty(tmpstr) Then
                    If cbdatakayitkonum.Text = tmpstr Then
                        varmi = True
                    End If
                End If
            Next
        End If
        If varmi = False Then
            My.Settings.baslatmapaths += cbdatakayitkonum.Text + "|"
        End If

        ' Settings must be saved before Environment.Exit, since the process ends immediately after
        ' the message.
        My.Settings.Save()
        MsgBox("Yazılımınızın Gerekli Ayarları Yapması için yazılımı yeniden başlatınız...")
        Environment.Exit(0)

        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves without writing any setting.
    ''' </summary>
    Private Sub VLinkButton1_MouseLeftButtonUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        Me.Close()
    End Sub
End Class
