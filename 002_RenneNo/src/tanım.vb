''' <summary>
''' Shows the definition of the station whose folder is chosen in the directory list dırk1. Each
''' time that folder is set or changes, isttanimoku is called and the fields of istasyon are copied
''' into the text boxes, then the three file lists and fltext are pointed at the same folder.
''' Clicking a file list writes the chosen file's full path into its text box, and the delete menu
''' items and the fl1 double-click read that path back from there. tarama re-reads the lists after
''' deletes so removed files drop out.
''' </summary>
Public Class tanım
    Dim x As Integer = 0, grafno As String, ok As Boolean, ok2 As Boolean, KloserleriOluştur As Boolean
    Dim datason As Integer
    ''' <summary>
    ''' VB array bounds are inclusive, so veri holds 131073 bytes.
    ''' </summary>
    Private veri(131072) As Byte
    Dim sonklasör As String

    Private Sub Hızlıİslem()
        ' Nothing clears tarıs first, so calling Hızlıİslem twice would list each month twice.
        tarıs.Items.Add("Ocak Ayı")
        tarıs.Items.Add("Şubat Ayı")
        tarıs.Items.Add("Mart Ayı")
        tarıs.Items.Add("Nisan Ayı")
        tarıs.Items.Add("Mayıs Ayı")
        tarıs.Items.Add("Haziran Ayı")
        tarıs.Items.Add("Temmuz Ayı")
        tarıs.Items.Add("Agustos Ayı")
        tarıs.Items.Add("Eylül Ayı")
        tarıs.Items.Add("Ekim Ayı")
        tarıs.Items.Add("Kasım Ayı")
        tarıs.Items.Add("Aralık Ayı")

        ' Index 0 is the first month added, so January is selected after loading.
        tarıs.SelectedIndex = 0
        x = 0
    End Sub

    Private Sub tarama()
        ' Refresh makes each list re-read its folder, so files deleted on disk disappear from
        ' view.
        fl1.Refresh()
        fl2.Refresh()
        fl3.Refresh()
    End Sub

    ''' <summary>
    ''' Months must be filled before yenile. sonklasör holds whatever folder was last passed to yenile.
    ''' </summary>
    Private Sub tanım_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Hızlıİslem()
        yenile(sonklasör)
    End Sub

    Public Sub yenile(ByVal klasör As String)
        ' Setting Path can also raise dırk1.Change, whose handler repeats the same loading steps.
        dırk1.Path = klasör
        dırt.Text = dırk1.Path
        sonklasör = klasör

        ' The handler is set only after the path is stored, so only failures while reading the
        ' definition or filling fields jump to L0, leaving the remaining boxes and list paths with
        ' their earlier values.
        On Error GoTo L0

        Call isttanimoku()

        isno.Text = istasyon.istn
        suad.Text = istasyon.suadi
        isad.Text = istasyon.ista
        havad.Text = istasyon.Basin
        bolnoad.Text = istasyon.bolge
        actar.Text = istasyon.acilistarihi
        kot.Text = istasyon.Elevation
        yagal.Text = istasyon.yagisalani
        kor.Text = istasyon.kordinat
        telno.Text = istasyon.telefon
        dıs.Text = istasyon.telefondis
        dusunce.Text = istasyon.istnot

        fl1.Path = dırk1.Path
        fl2.Path = dırk1.Path
        fl3.Path = dırk1.Path
        fltext.Path = dırk1.Path
L0:
        ' Clears the error state whether L0 was reached by a jump or by falling through.
        Err.Clear()
    End Sub

    Private Sub dırk1_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles dırk1.Change

        ' Same steps as yenile, but sonklasör is not updated here, so it keeps the folder last
        ' passed to yenile.
        dırt.Text = dırk1.Path
        On Error GoTo L0
        Call isttanimoku()

        isno.Text = istasyon.istn
        suad.Text = istasyon.suadi
        isad.Text = istasyon.ista
        havad.Text = istasyon.Basin
        bolnoad.Text = istasyon.bolge
        actar.Text = istasyon.acilistarihi
        kot.Text = istasyon.Elevation
        yagal.Text = istasyon.yagisalani
        kor.Text = istasyon.kordinat
        telno.Text = istasyon.telefon
        dıs.Text = istasyon.telefondis
        dusunce.Text = istasyon.istnot

        fl1.Path = dırk1.Path
        fl2.Path = dırk1.Path
        fl3.Path = dırk1.Path
        fltext.Path = dırk1.Path
L0:
        Err.Clear()
    End Sub


    Private Sub fl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fl1.Click
        fl1t.Text = fl1.Path & "\" & fl1.FileName
    End Sub


    Private Sub fl2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fl2.Click
        fl2t.Text = fl2.Path & "\" & fl2.FileName
    End Sub

    Private Sub fl3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fl3.Click
        fl3t.Text = fl3.Path & "\" & fl3.FileName
    End Sub

    Public Sub BuİstasyonHakkındakiDüToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        dusunce.Text = dusunce.Text
    End Sub

    Private Sub fl1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fl1.DoubleClick
        ' dosya is set before Show, so the path is already in place when yıllık is shown.
        yıllık.dosya = fl1t.Text
        yıllık.Show()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub BuKlasörüSilToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ' Both checks are case-sensitive. For "C:\HIDRO2000\a", Mid gives "C:\HIDRO2000\", which
        ' does not equal "c:\Hidro2000\", so nothing is deleted.
        If dırt.Text = "c:\Hidro2000" Then Exit Sub

        ' The 13 characters are the length of "c:\Hidro2000\". Only folders below it can be
        ' deleted, never that folder itself nor a sibling such as "c:\Hidro2000yedek".
        If Mid(dırt.Text, 1, 13) = "c:\Hidro2000\" Then
            If MsgBox(Dir1.Text & " bu klasoru silmek istediğinizden eminmisiniz.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' DeleteAllContents removes files and subfolders too. Under Resume Next a failed
                ' delete is skipped and tarama still runs.
                My.Computer.FileSystem.DeleteDirectory(dırt.Text & "\", FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        End If
        tarama()
    End Sub

    Private Sub SevDosyasınıSilToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        DeleteWithConfirm(fl3t.Text, fl3.Text)
        tarama()
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeleteWithConfirm(fl1t.Text, fl1.Text)
        tarama()
    End Sub

    Private Sub fl2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fl2.SelectedIndexChanged
        fl2t.Text = fl2.Path & "\" & fl2.FileName
    End Sub

    Private Sub actar_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles actar.MouseDoubleClick
        ' Fills the opening date with today's date in the current culture's short format.
        actar.Text = Now.ToShortDateString
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike the other delete handlers, this one does not call tarama afterwards.
        DeleteWithConfirm(fl2t.Text, fl2.Text)
    End Sub

    Private Sub Brasaza96KlasoruneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Changing Path raises dırk1.Change, which reloads the definition from this folder and
        ' re-points the file lists.
        dırk1.Path = "C:\brasaza96\istasyon\"
        tarama()
    End Sub

    Private Sub BulunduğuKonumuAçToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Starting a folder path opens it in the shell's file browser.
        System.Diagnostics.Process.Start(dırk1.Path)
    End Sub

    Private Sub dırk1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dırk1.SelectedIndexChanged


        ' Selecting an entry runs the same load as dırk1_Change, so both events leave the boxes
        ' and lists in the same state.
        dırt.Text = dırk1.Path
        On Error GoTo L0
        Call isttanimoku()
        isno.Text = istasyon.istn
        suad.Text = istasyon.suadi
        isad.Text = istasyon.ista
        havad.Text = istasyon.Basin
        bolnoad.Text = istasyon.bolge
        actar.Text = istasyon.acilistarihi
        kot.Text = istasyon.Elevation
        yagal.Text = istasyon.yagisalani
        kor.Text = istasyon.kordinat
        telno.Text = istasyon.telefon
        dıs.Text = istasyon.telefondis
        dusunce.Text = istasyon.istnot

        fl1.Path = dırk1.Path
        fl2.Path = dırk1.Path
        fl3.Path = dırk1.Path
        fltext.Path = dırk1.Path
L0:
        Err.Clear()
    End Sub

    Private Sub fl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fl1.SelectedIndexChanged

    End Sub

End Class
