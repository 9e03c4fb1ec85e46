' Stands in for Oracle.ManagedDataAccess (the managed Oracle client): the members the station
' server's database code uses, handed on to PostgreSQL through Npgsql. The Oracle connection string
' and the Oracle SQL the callers send are carried over to PostgreSQL's.
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.Oracle.ManagedDataAccess.Client

    Public Enum OracleDbType
        Int64
    End Enum

    Public Class OracleConnection
        Implements IDisposable

        Friend ReadOnly Baglanti As NpgsqlConnection

        Public Sub New(connectionString As String)
            Baglanti = New NpgsqlConnection(PostgreBaglanti(connectionString))
        End Sub

        ' "User Id=U;Password=P;Data Source=host:port/name" gives Username, Password, Host, Port and
        ' Database. Oracle takes a user name in any case, as PostgreSQL does an unquoted one.
        Private Shared Function PostgreBaglanti(oracle As String) As String
            Dim b As New NpgsqlConnectionStringBuilder()
            For Each parca In oracle.Split(";"c)
                Dim i = parca.IndexOf("="c)
                If i < 0 Then Continue For
                Dim deger = parca.Substring(i + 1).Trim()
                Select Case parca.Substring(0, i).Trim().ToUpperInvariant()
                    Case "USER ID" : b.Username = deger.ToLowerInvariant()
                    Case "PASSWORD" : b.Password = deger
                    Case "DATA SOURCE"
                        Dim m = Regex.Match(deger, "^([^:/]+)(?::(\d+))?/(.+)$")
                        b.Host = m.Groups(1).Value
                        If m.Groups(2).Success Then b.Port = CInt(m.Groups(2).Value)
                        b.Database = m.Groups(3).Value
                End Select
            Next
            Return b.ConnectionString
        End Function

        Public Sub Open()
            Baglanti.Open()
        End Sub

        Public Sub Close()
            Baglanti.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Baglanti.Dispose()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Baglanti.State
            End Get
        End Property

        Public ReadOnly Property ServerVersion As String
            Get
                Return Baglanti.ServerVersion
            End Get
        End Property
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object
        Public Property Direction As ParameterDirection = ParameterDirection.Input

        Public Sub New(parameterName As String, obj As Object)
            Me.ParameterName = parameterName
            Value = obj
        End Sub

        Public Sub New(parameterName As String, oraType As OracleDbType, direction As ParameterDirection)
            Me.ParameterName = parameterName
            Me.Direction = direction
        End Sub
    End Class

    Public Class OracleCommand
        Private ReadOnly sql As String
        Private ReadOnly baglanti As OracleConnection
        ' The parameter that "RETURNING x INTO :name" fills, or Nothing.
        Private ReadOnly donusAdi As String

        Public Property BindByName As Boolean
        Public ReadOnly Property Parameters As New List(Of OracleParameter)

        Public Sub New(commandText As String, connection As OracleConnection)
            baglanti = connection
            Dim donus = Regex.Match(commandText, "(RETURNING\s+\w+)\s+INTO\s+:(\w+)", RegexOptions.IgnoreCase)
            If donus.Success Then
                donusAdi = donus.Groups(2).Value
                commandText = commandText.Replace(donus.Value, donus.Groups(1).Value)
            End If
            sql = PostgreSql(commandText)
        End Sub

        ' A CREATE TABLE loses the storage clauses that follow its primary key, and its types take
        ' PostgreSQL's names (Oracle's DATE holds the time too). Outside quoted literals, a quoted
        ' name folds as a bare one does, X.nextval becomes nextval('X'), :name becomes @name and
        ' TO_DATE becomes TO_TIMESTAMP; a quoted number with a decimal comma, as an Oracle session
        ' with Turkish settings reads it, takes a point.
        Private Shared Function PostgreSql(metin As String) As String
            If Regex.IsMatch(metin, "^\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase) Then
                metin = Regex.Replace(metin, "(PRIMARY KEY\s*\([^)]*\)).*", "$1)", RegexOptions.Singleline)
                metin = Regex.Replace(metin, "\bENABLE\b", "")
                metin = Regex.Replace(metin, "\bNUMBER\b", "NUMERIC")
                metin = Regex.Replace(metin, "\bVARCHAR2\((\d+)\s*BYTE\)", "VARCHAR($1)")
                metin = Regex.Replace(metin, "\bDATE\b", "TIMESTAMP")
            End If
            Return Regex.Replace(metin, "'[^']*'|""(\w+)""|(\w+)\.nextval\b|:(\w+)|\bTO_DATE\b", AddressOf Cevir, RegexOptions.IgnoreCase)
        End Function

        Private Shared Function Cevir(m As Match) As String
            If m.Value.StartsWith("'") Then Return OndalikNokta(m.Value, "'")
            If m.Groups(1).Success Then Return m.Groups(1).Value
            If m.Groups(2).Success Then Return "nextval('" & m.Groups(2).Value & "')"
            If m.Groups(3).Success Then Return "@" & m.Groups(3).Value
            Return "TO_TIMESTAMP"
        End Function

        Private Shared Function OndalikNokta(metin As String, tirnak As String) As String
            Return Regex.Replace(metin, "^" & tirnak & "(-?\d+),(\d+)" & tirnak & "$", tirnak & "$1.$2" & tirnak)
        End Function

        ' Text goes untyped, so PostgreSQL reads it as the column's type, as Oracle converts it. An
        ' empty string goes as NULL, as Oracle reads it.
        Private Function PostgreKomut() As NpgsqlCommand
            Dim k As New NpgsqlCommand(sql, baglanti.Baglanti)
            For Each p In Parameters
                If p.Direction = ParameterDirection.Output Then Continue For
                Dim np As New NpgsqlParameter(p.ParameterName.TrimStart(":"c), If(p.Value Is Nothing OrElse "".Equals(p.Value), DBNull.Value, p.Value))
                If TypeOf np.Value Is String Then
                    np.NpgsqlDbType = NpgsqlDbType.Unknown
                    np.Value = OndalikNokta(p.Value, "")
                End If
                k.Parameters.Add(np)
            Next
            Return k
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using k = PostgreKomut()
                If donusAdi Is Nothing Then Return k.ExecuteNonQuery()
                Dim deger = k.ExecuteScalar()
                Parameters.Find(Function(p) p.ParameterName.TrimStart(":"c) = donusAdi).Value = deger
                Return 1
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using k = PostgreKomut()
                Return k.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(PostgreKomut().ExecuteReader())
        End Function
    End Class

    Public Class OracleDataReader
        Private ReadOnly okuyucu As NpgsqlDataReader

        Friend Sub New(okuyucu As NpgsqlDataReader)
            Me.okuyucu = okuyucu
        End Sub

        Public Function Read() As Boolean
            Return okuyucu.Read()
        End Function

        Public Function GetInt32(i As Integer) As Integer
            Return Convert.ToInt32(okuyucu.GetValue(i))
        End Function

        Public Function GetDouble(i As Integer) As Double
            Return Convert.ToDouble(okuyucu.GetValue(i))
        End Function

        Public Function GetDateTime(i As Integer) As DateTime
            Return okuyucu.GetDateTime(i)
        End Function

        Public Function IsDBNull(i As Integer) As Boolean
            Return okuyucu.IsDBNull(i)
        End Function

        Public Sub Close()
            okuyucu.Close()
        End Sub
    End Class

End Namespace
