' Creates and uses an Oracle schema of three tables (ISTASYON, OLCUMLER, ANLIKOLCUMLER) that hold
' stations and their readings. The DDL is kept as text, and the class keeps process-wide caches of
' database configurations, open connections and known stations. TestConnectionSQLWithString
' reports which tables exist, and CreateDatabaseTableSQLWithstring takes those flags and builds
' only the missing tables and their sequences. RefreshSQLDatabaseler must run before the lookups,
' so that GetSqlDatabaseName and GetOracleConnection can find configurations and connections by
' name. AddAnlikData, GetLastData and AddDataOlcumler each call Get_Sql_Istasyon first to resolve
' the station's ID, and that call inserts an ISTASYON row when none matches; only configurations
' of type "2" reach Oracle.
Imports Oracle.ManagedDataAccess.Client

Public Class operations

    ''' <summary>
    ''' DDL for ANLIKOLCUMLER. Every "SYSTEM" in the text is replaced by the database name at
    ''' creation, so the table and its index land in that tablespace. The ID values come from
    ''' ANLIKOLCUMLER_SEQ, which is created together with the table.
    ''' </summary>
    Public Shared oracle_anlikolcumler_table As String = <![CDATA[
      CREATE TABLE "ANLIKOLCUMLER" 
       (	"ID" NUMBER(12,0) NOT NULL ENABLE,
    	"IST_ID" NUMBER(4,0) NOT NULL ENABLE, 
    	"ISTNO" VARCHAR2(20 BYTE), 
    	"TARIH" DATE, 
    	"PCTARIH" DATE, 
    	"SEVIYE" NUMBER(12,2), 
    	"DEBI" NUMBER(8,1), 
    	"SICAKLIK" NUMBER(4,1), 
    	"SUSICAKLIK" NUMBER(4,1), 
    	"NEM" NUMBER(4,0), 
    	"AKU" NUMBER(4,2), 
    	"HIZ" NUMBER(4,1), 
    	 CONSTRAINT "ANLIKOLCUMLER_PK" PRIMARY KEY ("ID")
      USING INDEX PCTFREE 10 INITRANS 2 MAXTRANS 255 
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"  ENABLE
       ) PCTFREE 10 PCTUSED 40 INITRANS 1 MAXTRANS 255 NOCOMPRESS LOGGING
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"]]>.Value()


    ''' <summary>
    ''' DDL for OLCUMLER. GetLastData reads columns by ordinal after SELECT *, so reordering these
    ''' columns changes what each field of OlcumSqlData receives.
    ''' </summary>
    Public Shared oracle_olcumler_table As String = <![CDATA[
     CREATE TABLE "OLCUMLER" 
       (	"KAYIT_ID" NUMBER(12,0) DEFAULT NULL NOT NULL ENABLE, 
    	"ID" NUMBER(4,0) NOT NULL ENABLE, 
    	"ZAMAN" DATE, 
    	"SICAKLIK" NUMBER(4,1), 
    	"SUSICAKLIK" NUMBER(4,1), 
    	"NEM" NUMBER(4,0), 
    	"YAGIS" NUMBER(4,1), 
    	"SEVIYE" NUMBER(12,2), 
    	"HIZ" NUMBER(4,1), 
    	"ANLIKDEBI" NUMBER(8,1), 
    	"TOPLAMDEBI24" NUMBER(12,1), 
    	 CONSTRAINT "OLCUMLER_PK" PRIMARY KEY ("KAYIT_ID")
      USING INDEX PCTFREE 10 INITRANS 2 MAXTRANS 255 COMPUTE STATISTICS 
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"  ENABLE
       ) PCTFREE 10 PCTUSED 40 INITRANS 1 MAXTRANS 255 NOCOMPRESS LOGGING
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"]]>.Value()

    ''' <summary>
    ''' DDL for ISTASYON. Get_Sql_Istasyon reads ID as the first column and fills ID from
    ''' ISTASYON_SEQ when it inserts a station.
    ''' </summary>
    Public Shared oracle_istasyon_table As String = <![CDATA[
      CREATE TABLE "ISTASYON" 
       (	"ID" NUMBER(3,0) NOT NULL ENABLE, 
    	"ISTNO" VARCHAR2(50 BYTE), 
    	"AD" VARCHAR2(50 BYTE),
    	"ENLEM" NUMBER(8,6), 
    	"BOYLAM" NUMBER(8,6), 
    	"BOLGE" VARCHAR2(50 BYTE), 
    	"SUAD" VARCHAR2(50 BYTE), 
    	"IP" VARCHAR2(50 BYTE), 
    	"TIP" NUMBER(1,0), 
    	"CREATEDATE" DATE, 
    	"UPDATEDATE" DATE, 
    	"LASTCONNECTION" DATE, 
    	 CONSTRAINT "ISTASYON_PK" PRIMARY KEY ("ID")
      USING INDEX PCTFREE 10 INITRANS 2 MAXTRANS 255 
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"  ENABLE
       ) PCTFREE 10 PCTUSED 40 INITRANS 1 MAXTRANS 255 NOCOMPRESS LOGGING
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"]]>.Value()


    ''' <summary>
    ''' Unlike the other three DDL strings, this one also qualifies the table with a schema written
    ''' as "SYSTEM", so a Replace of that word would change the schema as well as the tablespace.
    ''' </summary>
    Public Shared oracle_versiyon_table As String = <![CDATA[
      CREATE TABLE "SYSTEM"."IXNEVIADATABASE" 
       (	"ID" NUMBER(3,0) NOT NULL ENABLE, 
    	"TAG" VARCHAR2(200 BYTE), 
    	"CREATEDATE" DATE, 
    	"VER" NUMBER(4,0), 
    	 CONSTRAINT "IXNEVIADATABASE_PK" PRIMARY KEY ("ID")
      USING INDEX PCTFREE 10 INITRANS 2 MAXTRANS 255 
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"  ENABLE
       ) PCTFREE 10 PCTUSED 40 INITRANS 1 MAXTRANS 255 NOCOMPRESS LOGGING
      STORAGE(INITIAL 65536 NEXT 1048576 MINEXTENTS 1 MAXEXTENTS 2147483645
      PCTINCREASE 0 FREELISTS 1 FREELIST GROUPS 1 BUFFER_POOL DEFAULT FLASH_CACHE DEFAULT CELL_FLASH_CACHE DEFAULT)
      TABLESPACE "SYSTEM"
        ]]>.Value()

    ''' <summary>
    ''' Station cache keyed by configuration name. Get_Sql_Istasyon fills it lazily, and
    ''' RefreshSQLDatabaseler does not clear it.
    ''' </summary>
    Public Shared lstSQLIstasyonlar As New Dictionary(Of String, List(Of SQL_Istasyon))
    ''' <summary>
    ''' Tested configurations only, rebuilt in full by RefreshSQLDatabaseler and searched by name in
    ''' GetSqlDatabaseName.
    ''' </summary>
    Public Shared lstSQLDatabase As New List(Of sql_data_type)
    ''' <summary>
    ''' One long-lived open connection per Oracle configuration name, shared by every caller in the
    ''' process.
    ''' </summary>
    Public Shared lstOracleSqlClient As New Dictionary(Of String, OracleConnection)

    ''' <summary>
    ''' Result of probing a connection string. The three table flags drive which CREATE statements
    ''' CreateDatabaseTableSQLWithstring runs.
    ''' </summary>
    Structure TestSQLData
        Dim IsConnected As Boolean
        Dim Versiyon As Integer
        Dim LastUpdate As Integer
        Dim IsTableIstasyon As Boolean
        Dim IsTableOlcumler As Boolean
        Dim IsTableAnlikOlcumler As Boolean
    End Structure

    ''' <summary>
    ''' Returns the default structure, with every flag False and numbers zero, when the string
    ''' cannot be parsed, when the connection fails, or when tur is not 2; in the last case control
    ''' falls off the end of the function.
    ''' </summary>
    Public Shared Function TestConnectionSQLWithString(ByVal con_str As String, ByVal tur As Integer, Optional ByVal ver As Integer = 1) As TestSQLData
        Dim retiData As New TestSQLData
        Try
            ' Takes the value of the first key=value pair, so "User Id=abc;Password=x" gives
            ' "abc". A first segment with no "=" throws and lands in the outer Catch.
            Dim dbname As String = con_str.Split(";")(0).Split("=")(1)
            If tur = 1 Then
            End If
            If tur = 2 Then
                ' If Open throws, control jumps to the outer Catch, and IsConnected stays False.
                Dim conn As New OracleConnection(con_str)
                conn.Open()
                retiData.IsConnected = True
                ' Each table is probed separately, so one missing table does not affect the other
                ' two flags; any error from the query counts as the table being absent.
                Try
                    Dim create_command As New OracleCommand("SELECT COUNT(*) FROM ISTASYON", conn)
                    create_command.ExecuteScalar()
                    retiData.IsTableIstasyon = True
                Catch ex As Exception
                    retiData.IsTableIstasyon = False
                End Try
                Try
                    Dim create_command As New OracleCommand("SELECT COUNT(*) FROM OLCUMLER", conn)
                    create_command.ExecuteScalar()
                    retiData.IsTableOlcumler = True
                Catch ex As Exception
                    retiData.IsTableOlcumler = False
                End Try
                Try
                    Dim create_command As New OracleCommand("SELECT COUNT(*) FROM ANLIKOLCUMLER", conn)
                    create_command.ExecuteScalar()
                    retiData.IsTableAnlikOlcumler = True
                Catch ex As Exception
                    retiData.IsTableAnlikOlcumler = False
                End Try

                Console.WriteLine("Connected to Oracle " + conn.ServerVersion)
                conn.Close()
                conn.Dispose()
                Return retiData
            End If
        Catch ex As Exception
            Return retiData
        End Try
    End Function

    ''' <summary>
    ''' The structure is passed ByVal, so callers must use the returned copy to see the updated
    ''' flags. A failure before any table step returns the input unchanged.
    ''' </summary>
    Public Shared Function CreateDatabaseTableSQLWithstring(ByVal con_str As String, ByVal tur As Integer, ByVal testsql As TestSQLData, Optional ByVal ver As Integer = 1) As TestSQLData
        Try
            ' Same parsing as in TestConnectionSQLWithString; this value replaces every "SYSTEM"
            ' in the DDL text.
            Dim dbname As String = con_str.Split(";")(0).Split("=")(1)
            If tur = 1 Then
            End If
            If tur = 2 Then
                Dim conn As New OracleConnection(con_str)
                conn.Open()
                ' The table and its sequence share one Try. If the table is created but the
                ' sequence fails, the flag is left False even though the table now exists.
                Try
                    If testsql.IsTableIstasyon = False Then
                        Dim create_command As New OracleCommand(oracle_istasyon_table.Replace("SYSTEM", dbname), conn)
                        create_command.ExecuteNonQuery()
                        create_command = New OracleCommand("CREATE SEQUENCE ISTASYON_SEQ START WITH 1 INCREMENT BY 1 CACHE 100", conn)
                        create_command.ExecuteNonQuery()
                        testsql.IsTableIstasyon = True
                    End If
                Catch ex As Exception
                    testsql.IsTableIstasyon = False
                End Try
                Try
                    If testsql.IsTableOlcumler = False Then
                        Dim create_command As New OracleCommand(oracle_olcumler_table.Replace("SYSTEM", dbname), conn)
                        create_command.ExecuteNonQuery()
                        create_command = New OracleCommand("CREATE SEQUENCE OLCUMLER_SEQ START WITH 1 INCREMENT BY 1 CACHE 100", conn)
                        create_command.ExecuteNonQuery()
                        testsql.IsTableOlcumler = True
                    End If
                Catch ex As Exception
                    testsql.IsTableOlcumler = False
                End Try
                Try
                    If testsql.IsTableAnlikOlcumler = False Then
                        Dim create_command As New OracleCommand(oracle_anlikolcumler_table.Replace("SYSTEM", dbname), conn)
                        create_command.ExecuteNonQuery()
                        create_command = New OracleCommand("CREATE SEQUENCE ANLIKOLCUMLER_SEQ START WITH 1 INCREMENT BY 1 CACHE 100", conn)
                        create_command.ExecuteNonQuery()
                        testsql.IsTableAnlikOlcumler = True
                    End If
                Catch ex As Exception
                    testsql.IsTableAnlikOlcumler = False
                End Try

                conn.Close()
                conn.Dispose()
                Return testsql
            End If
        Catch ex As Exception
            Return testsql
        End Try
    End Function

    ''' <summary>
    ''' Closes the cached connections, empties both lists, then reopens a connection for each tested
    ''' type "2" entry. A duplicate name throws from Dictionary.Add, and a failed Open propagates to
    ''' the caller with the caches only partly rebuilt.
    ''' </summary>
    Public Shared Sub RefreshSQLDatabaseler()
        lstSQLDatabase.Clear()
        For Each item In lstOracleSqlClient
            If item.Value.State = ConnectionState.Open Then
                item.Value.Close()
            End If
        Next
        lstOracleSqlClient.Clear()
        For Each item In genel.DatabaseListOku()
            If item.isTested Then
                lstSQLDatabase.Add(item)
                If item.type = "2" Then
                    Dim connection As New OracleConnection(item.connection)
                    connection.Open()
                    lstOracleSqlClient.Add(item.name, connection)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' An unknown name yields Nothing. A cached connection that is not open is reopened, and if
    ''' that throws, every cache is rebuilt and Nothing is returned, so the caller must handle a
    ''' Nothing result.
    ''' </summary>
    Public Shared Function GetOracleConnection(_name As String) As OracleConnection
        Try
            Dim currentconnection As OracleConnection = Nothing
            If lstOracleSqlClient.TryGetValue(_name, currentconnection) Then
                If currentconnection.State <> ConnectionState.Open Then
                    currentconnection.Open()
                End If
                Return currentconnection
            End If
        Catch ex As Exception
            RefreshSQLDatabaseler()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Linear search over the tested configurations; the first entry whose name matches wins, and
    ''' Nothing is returned when none does.
    ''' </summary>
    Public Shared Function GetSqlDatabaseName(_name As String) As sql_data_type
        For Each item In lstSQLDatabase
            If item.name = _name Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks in the per-database cache for the station number first and touches the database only
    ''' on a miss. It throws when the configuration is missing or untested; any Oracle error,
    ''' including a Nothing connection, returns Nothing.
    ''' </summary>
    Public Shared Function Get_Sql_Istasyon(ipdata As Ip_Data_Type, istasyon As velrerix_lim_data_info) As SQL_Istasyon
        Dim lstistasyonlar As New List(Of SQL_Istasyon)
        If lstSQLIstasyonlar.TryGetValue(ipdata.sqlname, lstistasyonlar) Then
            For Each item In lstistasyonlar
                If item.ist_no = istasyon.StationNo Then
                    Return item
                End If
            Next
        Else
            ' Registers an empty list for this database so later hits and additions share it, even
            ' if the lookup below fails.
            lstistasyonlar = New List(Of SQL_Istasyon)
            lstSQLIstasyonlar.Add(ipdata.sqlname, lstistasyonlar)
        End If
        Dim sqlname = GetSqlDatabaseName(ipdata.sqlname)
        If sqlname Is Nothing Then Throw New Exception("SQL Database Bulunamadı")
        If sqlname.isTested = False Then Throw New Exception("SQL Database Config False")
        ' Other configuration types get Nothing, while the empty cache list created above stays in
        ' place.
        If sqlname.type = "2" Then
            Try
                Dim tsorgu As OracleConnection = GetOracleConnection(sqlname.name)
                Dim command As New OracleCommand("SELECT * FROM ISTASYON WHERE ISTNO = :istno", tsorgu)
                command.Parameters.Add(New OracleParameter("istno", istasyon.StationNo))
                Dim reader As OracleDataReader = command.ExecuteReader
                Dim addstation As Boolean = False
                ' One SQL_Istasyon instance is filled by every row read, so with several rows
                ' matching ISTNO the last row's ID is the one kept.
                Dim newsql As New SQL_Istasyon
                While reader.Read
                    newsql.SQL_ID = reader.GetInt32(0)
                    newsql.ist_no = istasyon.StationNo
                    lstistasyonlar.Add(newsql)
                    addstation = True
                End While
                reader.Close()
                If addstation = False Then
                    Dim command2 As New OracleCommand("INSERT INTO ISTASYON (ID, ISTNO, AD, ENLEM, BOYLAM, BOLGE, SUAD, IP, TIP) VALUES (ISTASYON_SEQ.nextval, :istno, :ad, :enlem, :boylam, :bolge, :suad, :ip, '" & "1" & "') RETURNING ID INTO :id", tsorgu)
                    ' BindByName matches parameters by name rather than by order, which lets the
                    ' output :id be added first and read back as Item(0).
                    command2.BindByName = True
                    command2.Parameters.Add(New OracleParameter(":id", OracleDbType.Int64, System.Data.ParameterDirection.Output))
                    command2.Parameters.Add(New OracleParameter("istno", istasyon.StationNo))
                    command2.Parameters.Add(New OracleParameter("ad", istasyon.StationName))
                    command2.Parameters.Add(New OracleParameter("enlem", ipdata.Enlem))
                    command2.Parameters.Add(New OracleParameter("boylam", ipdata.Boylam))
                    command2.Parameters.Add(New OracleParameter("bolge", istasyon.Bolge))
                    command2.Parameters.Add(New OracleParameter("suad", istasyon.WaterName))
                    command2.Parameters.Add(New OracleParameter("ip", ipdata.ip))
                    command2.ExecuteNonQuery()

                    ' The ID produced by ISTASYON_SEQ.nextval is returned through RETURNING INTO
                    ' and is converted implicitly from its text form into the integer field.
                    Dim id = command2.Parameters.Item(0).Value
                    newsql.SQL_ID = id.ToString
                    newsql.ist_no = istasyon.StationNo
                    lstistasyonlar.Add(newsql)
                End If
                Return newsql
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an Oracle TO_DATE expression for inlining into SQL text. HH is the 24-hour clock,
    ''' matching HH24 in the Oracle mask.
    ''' </summary>
    Public Shared Function DateToOracleSqlDateString(dt As DateTime) As String
        Dim format_dt As String = String.Format("{0:yyyy-MM-dd HH:mm:ss}", dt)
        Return "TO_DATE('" & format_dt & "', 'YYYY-MM-DD HH24:MI:SS')"
    End Function

    ''' <summary>
    ''' Exceptions from either lookup or the insert propagate to the caller. A Nothing result from
    ''' Get_Sql_Istasyon makes the SQL_ID access throw.
    ''' </summary>
    Public Shared Function AddAnlikData(ipdata As Ip_Data_Type, istasyon As velrerix_lim_data_info)
        Dim sqlname = GetSqlDatabaseName(ipdata.sqlname)
        Dim sqlistasyon = Get_Sql_Istasyon(ipdata, istasyon)
        If sqlname.type = "2" Then
            Dim tsorgu As OracleConnection = GetOracleConnection(sqlname.name)
            ' TARIH is the reading's own time and PCTARIH the local machine time at insert. Level
            ' is multiplied by 100 before Get_Debi, so 1.25 becomes 125. Aku is divided by 10, so
            ' 125 becomes "12,5". NEM and HIZ are written as 0. The numbers are sent as quoted
            ' text with a comma as the decimal mark, so they depend on the session's numeric
            ' character settings to convert.
            Dim command2 As New OracleCommand("INSERT INTO ANLIKOLCUMLER (ID, IST_ID, ISTNO, TARIH, PCTARIH, SEVIYE, DEBI, SICAKLIK, SUSICAKLIK,NEM,AKU,HIZ) VALUES (ANLIKOLCUMLER_SEQ.nextval, '" & sqlistasyon.SQL_ID.ToString & "', :istno, " & DateToOracleSqlDateString(istasyon.LimDate) & ", " & DateToOracleSqlDateString(Now) & ", '" & istasyon.Level.ToString.Replace(".", ",") & "', '" & genel.Get_Debi(ipdata.debiakimdosyasi, istasyon.Level * 100).ToString.Replace(".", ",") & "', :sicaklik, :susicaklik, '" & "0" & "', '" & CStr(istasyon.Aku / 10).Replace(".", ",") & "', '" & "0" & "')", tsorgu)
            command2.BindByName = True
            command2.Parameters.Add(New OracleParameter("istno", istasyon.StationNo))
            ' The temperature strings arrive as text and get the same dot-to-comma change as the
            ' inlined numbers.
            command2.Parameters.Add(New OracleParameter("sicaklik", istasyon.HavaSicakligi.Replace(".", ",")))
            command2.Parameters.Add(New OracleParameter("susicaklik", istasyon.SuSicakligi.Replace(".", ",")))
            command2.ExecuteNonQuery()
        End If
    End Function

    ''' <summary>
    ''' Field for field, the same columns in the same order as ANLIKOLCUMLER.
    ''' </summary>
    Public Structure AnlikSqlData
        Dim ID As Integer
        Dim IST_ID As Integer
        Dim ISTNO As String
        Dim TARIH As Date
        Dim PCTARIH As Date
        Dim SEVIYE As Double
        Dim DEBI As Double
        Dim SICAKLIK As Double
        Dim SUSICAKLIK As Double
        Dim NEM As Double
        Dim AKU As Double
        Dim HIZ As Double
    End Structure

    ''' <summary>
    ''' Cache entry pairing the ISTASYON ID with the station number used to look it up.
    ''' </summary>
    Public Class SQL_Istasyon
        Public SQL_ID As Integer
        Public ist_no As String
    End Class

    ''' <summary>
    ''' Fields follow OLCUMLER's column order, which GetLastData relies on when reading by ordinal.
    ''' </summary>
    Public Class OlcumSqlData
        Public KAYIT_ID As Integer
        Public ID As Integer
        Public ZAMAN As Date
        Public SICAKLIK As Double
        Public SUSICAKLIK As Double
        Public NEM As Double
        Public YAGIS As Double
        Public SEVIYE As Double
        Public HIZ As Double
        Public ANLIKDEBI As Double
        Public TOPLAMDEBI24 As Double
    End Class

    ''' <summary>
    ''' Returns the OLCUMLER row with the highest KAYIT_ID for this station. It returns Nothing when
    ''' the station has no rows, because max() is null and nothing matches, and also for non-Oracle
    ''' types.
    ''' </summary>
    Public Shared Function GetLastData(ipdata As Ip_Data_Type, istasyon As velrerix_lim_data_info) As OlcumSqlData
        Dim sqlname = GetSqlDatabaseName(ipdata.sqlname)
        Dim sqlistasyon = Get_Sql_Istasyon(ipdata, istasyon)
        If sqlname.type = "2" Then
            Dim tsorgu As OracleConnection = GetOracleConnection(sqlname.name)
            Dim command2 As New OracleCommand("SELECT * FROM OLCUMLER where KAYIT_ID=(select max(KAYIT_ID) from OLCUMLER WHERE ID='" & sqlistasyon.SQL_ID.ToString & "')", tsorgu)
            Dim reader As OracleDataReader = command2.ExecuteReader
            While reader.Read
                Dim data As New OlcumSqlData
                data.KAYIT_ID = reader.GetInt32(0)
                data.ID = reader.GetInt32(1)
                ' ZAMAN is read without a null check, unlike the optional columns below, which
                ' keep 0 when NULL.
                data.ZAMAN = reader.GetDateTime(2)
                If Not reader.IsDBNull(3) Then data.SICAKLIK = reader.GetDouble(3)
                If Not reader.IsDBNull(4) Then data.SUSICAKLIK = reader.GetDouble(4)
                If Not reader.IsDBNull(5) Then data.NEM = reader.GetDouble(5)
                If Not reader.IsDBNull(6) Then data.YAGIS = reader.GetDouble(6)
                If Not reader.IsDBNull(7) Then data.SEVIYE = reader.GetDouble(7)
                If Not reader.IsDBNull(8) Then data.HIZ = reader.GetDouble(8)
                If Not reader.IsDBNull(9) Then data.ANLIKDEBI = reader.GetDouble(9)
                If Not reader.IsDBNull(10) Then data.TOPLAMDEBI24 = reader.GetDouble(10)
                ' The reader is closed before returning from inside the loop; only the first row
                ' is ever used.
                reader.Close()
                Return data
            End While
            reader.Close()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts the items one statement at a time, with no explicit transaction. If one insert
    ''' fails, the earlier rows stay written and the exception reaches the caller. It returns True
    ''' for an empty list or a non-Oracle type without inserting anything, though Get_Sql_Istasyon
    ''' may still have added a station.
    ''' </summary>
    Public Shared Function AddDataOlcumler(ipdata As Ip_Data_Type, istasyon As velrerix_lim_data_info, _datalar As List(Of OlcumSqlData)) As Boolean
        Dim sqlname = GetSqlDatabaseName(ipdata.sqlname)
        Dim sqlistasyon = Get_Sql_Istasyon(ipdata, istasyon)
        If sqlname.type = "2" Then
            Dim Tsorgu As OracleConnection = GetOracleConnection(sqlname.name)
            For i As Integer = 0 To _datalar.Count - 1
                Dim st = _datalar.Item(i)
                ' KAYIT_ID comes from OLCUMLER_SEQ, so GetLastData's max(KAYIT_ID) picks the
                ' latest of these inserts. Numbers are inlined with a comma decimal mark, the same
                ' as in AddAnlikData.
                Dim command2 As New OracleCommand("INSERT INTO OLCUMLER (KAYIT_ID, ID, ZAMAN, SICAKLIK, SUSICAKLIK, NEM, YAGIS, SEVIYE, HIZ,ANLIKDEBI,TOPLAMDEBI24) VALUES (OLCUMLER_SEQ.nextval, '" & sqlistasyon.SQL_ID.ToString & "', " & DateToOracleSqlDateString(st.ZAMAN) & ", '" & st.SICAKLIK.ToString.Replace(".", ",") & "', '" & st.SUSICAKLIK.ToString.Replace(".", ",") & "', '" & st.NEM.ToString.Replace(".", ",") & "', '" & st.YAGIS.ToString.Replace(".", ",") & "', '" & st.SEVIYE.ToString.Replace(".", ",") & "', '" & st.HIZ.ToString.Replace(".", ",") & "', '" & st.ANLIKDEBI.ToString.Replace(".", ",") & "', '" & st.TOPLAMDEBI24.ToString.Replace(".", ",") & "')", Tsorgu)
                command2.ExecuteNonQuery()
            Next
            Return True
        Else
            Return True
        End If
    End Function

    Public Shared Function AddStationSQL(sqlname As String, istasyon As velrerix_lim_data_info)
        Return True
    End Function


End Class
