Imports System.Text.RegularExpressions
Imports Oracle.ManagedDataAccess.Client
Imports Xunit

' The database jobs of operations, through the Oracle stand-in to the PostgreSQL database that the
' setting SYVIRA_ORACLE (Oracle.runsettings) names. Each test starts on an empty schema.
Public Class OracleTests
    ''' <summary>
    ''' The whole connection string comes from the environment; every test uses it as given.
    ''' </summary>
    Private Shared ReadOnly baglanti As String = Environment.GetEnvironmentVariable("SYVIRA_ORACLE")
    ''' <summary>
    ''' Enlem and Boylam are given with a decimal comma; BOYLAM is read back below as 32.85.
    ''' </summary>
    Private ReadOnly ip As New Ip_Data_Type With {.sqlname = "test", .Enlem = "39,92", .Boylam = "32,85", .ip = "127.0.0.1"}
    Private ReadOnly ist As New velrerix_lim_data_info With {.StationNo = "D21A001", .StationName = "Ist", .Bolge = "21", .WaterName = "Su",
        .Level = 1.25, .Aku = "125", .HavaSicakligi = "12.5", .SuSicakligi = "8.4", .LimDate = New Date(2024, 3, 1, 10, 20, 30)}

    Public Sub New()
        ' Drops both tables and sequences, so IDs start again at 1 in each test; IF EXISTS lets
        ' this run on an empty database.
        Calistir("DROP TABLE IF EXISTS ISTASYON, OLCUMLER, ANLIKOLCUMLER; DROP SEQUENCE IF EXISTS ISTASYON_SEQ, OLCUMLER_SEQ, ANLIKOLCUMLER_SEQ")
        ' lstSQLIstasyonlar is shared across tests, so its cached stations must be cleared, or
        ' Get_Sql_Istasyon could return an object from an earlier test.
        operations.lstSQLIstasyonlar.Clear()
        genel.apppath = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "syvira-oracle-" & Guid.NewGuid().ToString("N"))).FullName
    End Sub

    ''' <summary>
    ''' Opens a new connection for each statement and returns only the first column of the first
    ''' row. Finally closes the connection even when the SQL fails.
    ''' </summary>
    Private Shared Function Calistir(sql As String) As Object
        Dim conn As New OracleConnection(baglanti)
        conn.Open()
        Try
            Return New OracleCommand(sql, conn).ExecuteScalar()
        Finally
            conn.Close()
        End Try
    End Function

    ' The tables made, and the database saved as frm_sql_database saves it (sqllist.xml), then
    ' read and opened by the program's own refresh.
    Private Sub Kur()
        ' Type 2 is passed in every call here. A new TestSQLData stands for a database where no
        ' table has been made yet.
        operations.CreateDatabaseTableSQLWithstring(baglanti, 2, New operations.TestSQLData)
        genel.DatabaseListKaydet(New List(Of sql_data_type) From {New sql_data_type With {.name = "test", .connection = baglanti, .type = "2", .isTested = True}})
        operations.RefreshSQLDatabaseler()
    End Sub

    <Fact>
    Public Sub TablolarEksikseKurulur()
        Dim once = operations.TestConnectionSQLWithString(baglanti, 2)
        Assert.True(once.IsConnected)
        ' Or over the three flags: after the drops in New, no table may exist yet.
        Assert.False(once.IsTableIstasyon Or once.IsTableOlcumler Or once.IsTableAnlikOlcumler)
        Dim kurulan = operations.CreateDatabaseTableSQLWithstring(baglanti, 2, once)
        Assert.True(kurulan.IsTableIstasyon And kurulan.IsTableOlcumler And kurulan.IsTableAnlikOlcumler)
        Dim sonra = operations.TestConnectionSQLWithString(baglanti, 2)
        Assert.True(sonra.IsConnected And sonra.IsTableIstasyon And sonra.IsTableOlcumler And sonra.IsTableAnlikOlcumler)
    End Sub

    <Fact>
    Public Sub YanlisSifreBaglanmaz()
        ' Replaces the value after Password= up to the next semicolon, so the test needs a
        ' connection string that contains Password=.
        Dim sonuc = operations.TestConnectionSQLWithString(Regex.Replace(baglanti, "Password=[^;]*", "Password=yanlis"), 2)
        Assert.False(sonuc.IsConnected)
        Assert.False(sonuc.IsTableIstasyon)
    End Sub

    ' A station saved without a latitude (frmip leaves it "") is stored with ENLEM NULL, as Oracle
    ' takes an empty string.
    <Fact>
    Public Sub IstasyonBirKezEklenirSonraBulunur()
        Kur()
        ip.Enlem = ""
        Dim ilk = operations.Get_Sql_Istasyon(ip, ist)
        Assert.Equal(1, ilk.SQL_ID)
        ' Assert.Same shows that the second call returns the cached object without a new insert.
        Assert.Same(ilk, operations.Get_Sql_Istasyon(ip, ist))
        operations.lstSQLIstasyonlar.Clear()
        ' With the cache cleared, the station is found in the table again with ID 1, and the count
        ' below confirms that no second row was inserted.
        Assert.Equal(1, operations.Get_Sql_Istasyon(ip, ist).SQL_ID)
        Assert.Equal(1L, CLng(Calistir("SELECT COUNT(*) FROM ISTASYON")))
        Assert.Equal(DBNull.Value, Calistir("SELECT ENLEM FROM ISTASYON"))
        Assert.Equal(32.85D, CDec(Calistir("SELECT BOYLAM FROM ISTASYON")))
    End Sub

    <Fact>
    Public Sub AnlikVeriYazilir()
        Kur()
        operations.AddAnlikData(ip, ist)
        Assert.Equal(ist.LimDate, CDate(Calistir("SELECT TARIH FROM ANLIKOLCUMLER WHERE ISTNO = 'D21A001'")))
        Assert.Equal(1.25D, CDec(Calistir("SELECT SEVIYE FROM ANLIKOLCUMLER")))
        Assert.Equal(12.5D, CDec(Calistir("SELECT AKU FROM ANLIKOLCUMLER")))
        Assert.Equal(8.4D, CDec(Calistir("SELECT SUSICAKLIK FROM ANLIKOLCUMLER")))
    End Sub

    <Fact>
    Public Sub OlcumlerYazilirSonuOkunur()
        Kur()
        operations.AddDataOlcumler(ip, ist, New List(Of operations.OlcumSqlData) From {
            New operations.OlcumSqlData With {.ZAMAN = New Date(2024, 3, 1, 10, 0, 0), .SEVIYE = 1.2},
            New operations.OlcumSqlData With {.ZAMAN = New Date(2024, 3, 1, 11, 0, 0), .SEVIYE = 1.37, .SICAKLIK = -2.5, .ANLIKDEBI = 3.2, .TOPLAMDEBI24 = 77.7}})
        Dim son = operations.GetLastData(ip, ist)
        ' The second row has both the later ZAMAN and KAYIT_ID 2 from the sequence.
        Assert.Equal(2, son.KAYIT_ID)
        Assert.Equal(New Date(2024, 3, 1, 11, 0, 0), son.ZAMAN)
        Assert.Equal(1.37, son.SEVIYE)
        Assert.Equal(-2.5, son.SICAKLIK)
        Assert.Equal(77.7, son.TOPLAMDEBI24)
    End Sub
End Class
