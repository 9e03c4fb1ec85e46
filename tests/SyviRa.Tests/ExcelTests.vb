Imports ClosedXML.Excel
Imports Xunit

' The Excel export of frmXSLAktar: its writing part, read back through the package the stand-in
' hands on to. Mono cannot load the WPF window, nor a nested type of it by name, so these are taken
' from the types of SyviRa that do load.
Public Class ExcelTests
    Private Shared Function Tur(ad As String) As Type
        Try
            Return GetType(genel).Assembly.GetTypes().First(Function(t) t.FullName = ad)
        Catch ex As Reflection.ReflectionTypeLoadException
            Return ex.Types.First(Function(t) t IsNot Nothing AndAlso t.FullName = ad)
        End Try
    End Function

    Private Shared Function Satir(tarih As Date, seviye As Double, debi As Double, turu As Integer) As Object
        Dim d As Object = Activator.CreateInstance(Tur("SyviRa.frmXSLAktar+datayapisi"))
        d.tarih = tarih
        d.seviye = seviye
        d.debi = debi
        d.turu = turu
        Return d
    End Function

    <Fact>
    Public Sub AktarimSatirlariXlsxDosyasinaYazar()
        Dim dosya = IO.Path.Combine(IO.Path.GetTempPath(), "syvira-aktarim-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim ilk = Satir(New Date(2024, 3, 1, 10, 0, 0), 1.25, 3.5, 0)
        Dim datalar As Object = Activator.CreateInstance(GetType(List(Of )).MakeGenericType(ilk.GetType()))
        datalar.Add(ilk)
        datalar.Add(Satir(New Date(2024, 3, 1, 23, 0, 0), 1.3, 3.75, 3))
        Tur("SyviRa.frmXSLAktar+xlsyazici").GetMethod("yaz").Invoke(Nothing, {datalar, dosya})
        Dim sayfa = New XLWorkbook(dosya).Worksheet(1)
        Assert.Equal("Tarih", sayfa.Cell("A1").GetString())
        Assert.Equal("Saatlik", sayfa.Cell("D2").GetString())
        Assert.Equal(New Date(2024, 3, 1, 23, 0, 0), sayfa.Cell("A3").GetDateTime())
        Assert.Equal(1.3, sayfa.Cell("B3").GetDouble())
        Assert.Equal(3.75, sayfa.Cell("C3").GetDouble())
        Assert.Equal("Ortalama", sayfa.Cell("D3").GetString())
    End Sub
End Class
