Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests run one at a time because they share the default tanım form through My.Forms and look
''' up open forms through Application.OpenForms.
''' </summary>
Public Class RenneNoTests
    ''' <summary>
    ''' The name the year's data file is written under. Yenile_KotVeHavzaGenelTandan expects it to
    ''' be the only file fl1 lists.
    ''' </summary>
    Private Const Ard As String = "2024_12-345.ard"

    ''' <summary>
    ''' A temp folder holding a water year written as 001_SyviRa does (366 dated slots, only
    ''' 2 October written) and, unless told not to, the genel.tan of its station.
    ''' </summary>
    Private Shared Function Klasör(Optional tan As Boolean = True) As String
        ' A random folder name gives each call its own folder, so one test's files never show up
        ' in another's.
        Dim k = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(k)
        ' The tests expect tanım to read a kot of 1234.56 and the basin Yeşilırmak from this line.
        If tan Then File.WriteAllText(Path.Combine(k, "genel.tan"), """12-345"",""Kızılırmak"",""Köprü"",""5"",""01.01.2000"",123456,78900,""39N"",""not"",""0312"",""312"","""",""Yeşilırmak"","""",")
        ' FreeFile gives a file number that is not in use. Records are then put by number, so
        ' record i lands in slot i.
        Dim n = FreeFile()
        FileOpen(n, Path.Combine(k, Ard), OpenMode.Random)
        For i = 1 To 366
            Dim r As New SharedState.sutanim
            ' Slot i is dated 1 October 2023 plus i - 1 days. Slot 366 is therefore 30 September
            ' 2024, since February 2024 has 29 days.
            r.dtar = #10/1/2023#.AddDays(i - 1)
            ' Only slot 2 gets readings. The max of 150 shows as "150" in cm, or as 1.50 when tip1
            ' is set. The mean of 125.4 shows as "125", or as 1.25 in metres.
            If i = 2 Then r.aldigi = "In" : r.dmse = 150 : r.dmsa = r.dtar.AddHours(14.5) : r.dnse = 100 : r.dnsa = r.dtar.AddHours(3) : r.dose = 125.4
            FilePut(n, r, i)
        Next
        FileClose(n)
        Return k
    End Function

    ' Opens the folder's file the way Anaform's menu does.
    Private Shared Function Aç(k As String, tip1 As Boolean) As yıllık
        ' The trailing backslash is part of the folder path passed to yenile.
        ' Yıllık_GenelTanYoksaİstasyonBoş shows that this reload replaces the station read for a
        ' previous folder.
        Global.RenneNo.My.MyProject.Forms.tanım.yenile(k & "\")
        Dim y As New yıllık
        y.tip1 = tip1
        y.dosya = Path.Combine(k, Ard)
        y.Show()
        Return y
    End Function

    Private Shared Function Satır(y As yıllık, i As Integer) As String()
        ' Gives the text of every sub-item of row i. A slot with no readings yields only its date.
        Return y.liste.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
    End Function

    <Fact>
    Sub Başlangıç_AnaformAnaPencere()
        ' Reflection reaches the non-public OnCreateMainForm and MainForm, so the main form's type
        ' is checked without running the application.
        Dim t = GetType(Global.RenneNo.My.MyApplication), b = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim a = Activator.CreateInstance(t, True)
        t.GetMethod("OnCreateMainForm", b).Invoke(a, Nothing)
        Assert.IsType(Of Anaform)(t.GetProperty("MainForm", b).GetValue(a))
    End Sub

    <Fact>
    Sub Yenile_KotVeHavzaGenelTandan()
        Dim k = Klasör()
        Dim t = Global.RenneNo.My.MyProject.Forms.tanım
        t.yenile(k & "\")
        Assert.Equal(CStr(1234.56F), t.kot.Text)
        Assert.Equal("Yeşilırmak", t.havad.Text)
        Assert.Equal({Ard}, t.fl1.Items.Cast(Of String))
    End Sub

    <Fact>
    Sub Yıllık_GünleriVeİstasyonuGösterir()
        Dim y = Aç(Klasör(), False)
        Assert.Equal(366, y.liste.Items.Count)
        Assert.Equal({"02.10.2023", "150", "14:30", "100", "03:00", "125"}, Satır(y, 1))
        Assert.Equal({"01.10.2023"}, Satır(y, 0)) ' a slot no day was written to
        Assert.Contains("İstasyon No: 12-345", y.baslik.Text)
        Assert.Contains("Havza: Yeşilırmak   Kot: " & CStr(1234.56F) & " m", y.baslik.Text)
        Assert.Equal("(cm)", y.maks.Text.Split(" "c).Last)
    End Sub

    <Fact>
    Sub Yıllık_DSİMetreİkiOndalık()
        Dim y = Aç(Klasör(), True)
        Assert.Equal({"02.10.2023", Format(1.5, "0.00"), "14:30", Format(1, "0.00"), "03:00", Format(1.25, "0.00")}, Satır(y, 1))
        Assert.Equal("(m)", y.maks.Text.Split(" "c).Last)
    End Sub

    <Fact>
    Sub Yıllık_GenelTanYoksaİstasyonBoş()
        ' A folder with genel.tan is opened first. The next assert then proves the station fields
        ' are emptied, not kept, when the second folder has none.
        Aç(Klasör(), False)
        Dim y = Aç(Klasör(False), False)
        Assert.StartsWith("İstasyon No:    İstasyon Adı:    Suyun Adı: " & vbCrLf, y.baslik.Text)
        Assert.Equal(366, y.liste.Items.Count)
    End Sub

    <Fact>
    Sub DışaAktar_BaşlıkVeTablo()
        Dim y = Aç(Klasör(), False)
        Dim s = Split(y.Metin, vbCrLf)
        Assert.Equal(y.baslik.Text, String.Join(vbCrLf, s.Take(3)))
        ' Five lines come before the table, so day 1 is s(5) and day 2 is s(6), followed by 366
        ' rows: 371 in all.
        Assert.Equal(4 + 1 + 366, s.Length)
        ' The first 33 characters cover the date, the max and its time in their fixed-width
        ' columns.
        Assert.Equal("02.10.2023    150           14:30", s(6).Substring(0, 33))
    End Sub

    <Fact>
    Sub ÇıktıAl_TabloyuSayfalaraBöler()
        Aç(Klasör(), False)
        Dim a As New Anaform, belge As Drawing.Printing.PrintDocument = Nothing
        ' The timer keeps ticking while the preview dialog is up. It takes the dialog's
        ' PrintDocument and closes the dialog so that PerformClick returns.
        Dim z As New Timer With {.Interval = 500, .Enabled = True}
        AddHandler z.Tick, Sub()
                               Dim d = Application.OpenForms.OfType(Of PrintPreviewDialog).FirstOrDefault
                               If d Is Nothing Then Return
                               z.Stop() : belge = d.Document : d.Close()
                           End Sub
        a.ÇıktıAlToolStripMenuItem.PerformClick()
        ' PreviewPrintController renders the pages in memory, so no printer is needed to count
        ' them.
        Dim c As New Drawing.Printing.PreviewPrintController
        belge.PrintController = c
        belge.Print()
        Assert.InRange(c.GetPreviewPageInfo.Length, 2, 10)
    End Sub

    <Fact>
    Sub Hakkında_UygulamaBilgisi()
        Dim f As New AboutBox1
        f.Show()
        Assert.Contains("Sürüm " & Global.RenneNo.My.MyProject.Application.Info.Version.ToString, f.bilgi.Text)
        f.Close()
    End Sub

    <Fact>
    Sub Çıkış_AnaPencereyiKapatır()
        Dim a As New Anaform
        a.Show()
        a.ÇıkışToolStripMenuItem.PerformClick()
        Assert.True(a.IsDisposed)
    End Sub
End Class
