Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Xunit

' The station list, genel.tan, the rating table and the model-0 day blocks: the rules of genel
' that the program's jobs rest on. File numbers and apppath are shared, so nothing runs in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class GenelTests
    ''' <summary>
    ''' Each test gets its own instance, so each gets a new folder and points the shared apppath at
    ''' it.
    ''' </summary>
    Private ReadOnly klasor As String = Path.Combine(Path.GetTempPath(), "syvira-genel-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(klasor)
        genel.apppath = klasor
        Thread.CurrentThread.CurrentCulture = New CultureInfo("tr-TR")
    End Sub

    Private Shared Function Istasyon(ip As String) As Ip_Data_Type
        Return New Ip_Data_Type With {.ip = ip, .port = "4001", .grup = "G", .bilgi = "B " & ip, .LimTuru = "m-2014-1 Limnigraf Basınçlı."}
    End Function

    <Theory>
    <InlineData(False, "iplist.xml")>
    <InlineData(True, "iplist.txt")>
    Public Sub IpListesiEkleDegistirSilKayitModundaKalir(txtmodu As Boolean, dosya As String)
        ' txtmodu picks the store: iplist.txt when True, iplist.xml when False, as the InlineData
        ' pairs show.
        SyviRa.My.MySettings.Default.txtmodu = txtmodu
        Try
            genel.Ip_Data_Ekle_Sil(Istasyon("127.0.0.1"))
            genel.Ip_Data_Ekle_Sil(Istasyon("127.0.0.2"))
            genel.Ip_Data_Ekle_Sil(Istasyon("127.0.0.3"))
            genel.Ip_Data_Ekle_Sil(Istasyon("127.0.0.4"))
            Assert.True(File.Exists(Path.Combine(klasor, dosya)))
            ' An index replaces the entry at that 0-based place, so the list becomes .1, .9, .3,
            ' .4.
            genel.Ip_Data_Ekle_Sil(Istasyon("127.0.0.9"), 1)
            ' frmip and frm_ip_istasyon_bilgi edit by ip; frm_iplist deletes by the stored index.
            Dim duzelt = Istasyon("127.0.0.3")
            duzelt.bilgi = "Yeni"
            genel.SetIPDataWithIp("127.0.0.3", duzelt)
            ' With Nothing the entry at the index is removed. Deleting 0 leaves .9, .3, .4, and
            ' deleting 2 then leaves .9 and .3, the order asserted below.
            genel.Ip_Data_Ekle_Sil(Nothing, 0)
            genel.Ip_Data_Ekle_Sil(Nothing, 2)
            Dim ls = genel.Ip_Data_Oku()
            Assert.Equal({"127.0.0.9", "127.0.0.3"}, ls.Select(Function(x) x.ip).ToArray())
            Assert.Equal("Yeni", ls(1).bilgi)
            Assert.Equal("m-2014-1 Limnigraf Basınçlı.", ls(1).LimTuru)
        Finally
            ' Reset in Finally so that later tests run in xml mode even if this one fails.
            SyviRa.My.MySettings.Default.txtmodu = False
        End Try
    End Sub

    <Fact>
    Public Sub IstasyonTanimiYuzKatSaklanirVeOkunur()
        Dim ds = Path.Combine(klasor, "genel.tan")
        genel.istanimyaz(ds, New genel.istasyontanim With {.istn = "D18A001", .suadi = "Su", .ista = "Ist", .bolge = "18",
            .acilistarihi = "01.10.2020", .kot = 123.5, .yagisalani = 67.25, .kordinat = "K", .istnot = "not", .telefon = "1", .telefondis = "2", .havza = "Havza"})
        ' Values are stored as hundredths in whole numbers: 123.5 becomes 12350 and 67.25 becomes
        ' 6725, written side by side.
        Assert.Contains(",12350,6725,", File.ReadAllText(ds))
        Dim ist = genel.istanimoku(ds)
        Assert.Equal("D18A001", ist.istn)
        Assert.Equal(123.5F, ist.kot)
        Assert.Equal(67.25F, ist.yagisalani)
        Assert.Equal("Havza", ist.havza)
        ' A second write keeps the stored kot over the caller's, and an empty stored opening date becomes today.
        genel.istanimyaz(ds, New genel.istasyontanim With {.istn = "D18A001", .kot = 1})
        Assert.Equal(123.5F, genel.istanimoku(ds).kot)
        ' A file with too few fields fails to read, and still leaves file number 1 free for the next write.
        File.WriteAllText(ds, """D18A001"",""Su""" & vbCrLf)
        ' ThrowsAny accepts any exception type, so the test does not fix which error a short file
        ' gives.
        Assert.ThrowsAny(Of Exception)(Function() genel.istanimoku(ds))
        genel.istanimyaz(ds, New genel.istasyontanim With {.istn = "D18A002", .kot = 2})
        Assert.Equal("D18A002", genel.istanimoku(ds).istn)
    End Sub

    <Fact>
    Public Sub DebiCedveldenSeviyeSantimIleOkunur()
        Dim hq = Path.Combine(klasor, "a.HQ")
        Dim t As New genel.hqtanim
        t.Initialize()
        t.deger(150) = 12.5F
        ' Record length 5758 with the structure at record 1; the length check below confirms that
        ' the initialised hqtanim fills exactly one record.
        FileOpen(1, hq, OpenMode.Random, OpenAccess.Write, OpenShare.Default, 5758)
        FilePut(1, t, 1)
        FileClose(1)
        Assert.Equal(5758, New FileInfo(hq).Length)
        ' Get_Debi indexes the table by level in cm. 150 gives the stored 12.5 and 151 gives 0
        ' from an unset entry. 1001 gives -1, a missing file gives -2 and an empty path gives 0.
        Assert.Equal(12.5F, genel.Get_Debi(hq, 150))
        Assert.Equal(0F, genel.Get_Debi(hq, 151))
        Assert.Equal(-1F, genel.Get_Debi(hq, 1001))
        Assert.Equal(-2F, genel.Get_Debi(Path.Combine(klasor, "yok.HQ"), 150))
        Assert.Equal(0F, genel.Get_Debi("", 150))
    End Sub

    <Fact>
    Public Sub DataCikarGunleriAyirirVeTekrarlananGunuYeniler()
        Dim veri As Byte() = {254, 254, 1, 3, 26, 5, 1, 44, 200, 1, 54,
                              254, 254, 2, 3, 26, 7, 0, 100,
                              254, 254, 1, 3, 26, 3, 2, 0, 3, 2, 10, 3, 1, 250,
                              255, 255, 255, 255}
        ' Three blocks give two days. A day that appears again replaces its earlier block rather
        ' than adding a third day.
        Dim gunler = genel.DataCikar(veri, 0)
        Assert.Equal(2, gunler.Count)
        Assert.Equal(New Date(2026, 3, 1), gunler(0).Tarih)
        Assert.Equal(52.2, gunler(0).MaksimumSev)
        Assert.Equal(New Date(2026, 3, 1, 8, 0, 0), gunler(0).MaksimumSaat)
        Assert.Equal(50.6, gunler(0).MinumumSev)
        Assert.Equal(51.3, gunler(0).Seviye)
        Assert.Equal(3, gunler(0).SaatlikVeri.Count)
        Assert.Equal(New Date(2026, 3, 2), gunler(1).Tarih)
        Assert.Equal(10.0, gunler(1).MaksimumSev)
        ' Four 255 bytes close a day; the scan goes on from them to the next day without reading the closed day again.
        gunler = genel.DataCikar({254, 254, 1, 3, 26, 5, 1, 44, 255, 255, 255, 255, 254, 254, 2, 3, 26, 7, 0, 100, 255, 255, 255, 255}, 0)
        Assert.Equal(2, gunler.Count)
        Assert.Equal(30.0, gunler(0).MaksimumSev)
    End Sub

    <Fact>
    Public Sub LimTurKodlari()
        ' Both the empty string and an unknown name give 0, the same code as model 0.
        Assert.Equal(0, velrerix_lims.LimTurSorgula(""))
        Assert.Equal(3, velrerix_lims.LimTurSorgula("m-2014-3 Limnigraf Baraj Basınçlı."))
        Assert.Equal(7, velrerix_lims.LimTurSorgula("Android Serisi"))
        Assert.Equal(8, velrerix_lims.LimTurSorgula("m-2015-1 Limnigraf Samandirali."))
        Assert.Equal(10, velrerix_lims.LimTurSorgula("m-2017-1 Limnigraf Samandirali."))
        Assert.Equal(0, velrerix_lims.LimTurSorgula("bilinmeyen"))
    End Sub
End Class
