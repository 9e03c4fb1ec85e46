' Edits one saved database entry, or creates a new one when item is Nothing, and stores the change
' in the shared list returned by DatabaseListOku. yenile copies item into the fields when the
' window loads. The test button calls TestConnectionSQLWithString and keeps the pass or fail
' result in btntestsqlcon.Tag, which saving copies into isTested. The create button calls
' CreateDatabaseTableSQLWithstring and then retests. Saving rebuilds the list, passes it to
' DatabaseListKaydet and closes the window with DialogResult True, so item must be set before the
' window is shown.
Imports System.Windows
Imports System.Windows.Media

Public Class frm_sql_database
    Public item As sql_data_type = Nothing
    ''' <summary>
    ''' Set by each test and passed to the create call; if tables are created before any test,
    ''' Nothing is passed.
    ''' </summary>
    Private tp As TestSQLData = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub yenile()

        If item Is Nothing Then
            Button1.Content = "Ekle"
            Return
        End If
        txtsqlname.Text = item.name
        txtsqlconnection.Text = item.connection
        txtlog.Text = item.sqlLog
        If item.isTested Then
            btntestsqlcon.Background = New SolidColorBrush(Colors.LimeGreen)
            ' Tag carries the test outcome into Button1_Click, so saving an unchanged tested entry
            ' keeps isTested True.
            btntestsqlcon.Tag = True
        End If
        ' Saving finds the stored entry by name, so a renamed entry would match nothing and no
        ' entry would be replaced.
        txtsqlname.IsReadOnly = True
        ' Type codes "0", "1" and "2" stand for MS SQL, MySQL and Oracle, the same mapping
        ' Button1_Click writes back; any other code checks no radio button here.
        If item.type = "0" Then
            rbmssql.IsChecked = True
        ElseIf item.type = "1" Then
            rbmysql.IsChecked = True
        ElseIf item.type = "2" Then
            rboraclesql.IsChecked = True
        End If
        Button1.Content = "Kaydet"
    End Sub
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Dim dbl = New List(Of sql_data_type)
        dbl = DatabaseListOku()
        Dim db As New sql_data_type
        db.name = txtsqlname.Text
        db.connection = txtsqlconnection.Text
        db.sqlLog = txtlog.Text
        db.isTested = btntestsqlcon.Tag
        ' isCrated is only ever set to True here; a failed test does not clear it in this method.
        If db.isTested = True Then
            db.isCrated = True
        End If
        If rbmssql.IsChecked = True Then
            db.type = "0"
        ElseIf rbmysql.IsChecked = True Then
            db.type = "1"
        ElseIf rboraclesql.IsChecked = True Then
            db.type = "2"
        End If
        ' Add mode appends without checking names, so reusing an existing name leaves two entries
        ' with that name.
        If item Is Nothing Then
            dbl.Add(db)
        Else
            ' Every entry with a matching name is replaced; if none matches, the list is saved
            ' unchanged.
            For i As Integer = 0 To dbl.Count - 1

                If dbl(i).name = db.name Then
                    dbl(i) = db

                End If

            Next
        End If
        DatabaseListKaydet(dbl)
        ' Closing with True makes the caller's ShowDialog return True, which tells it to reload
        ' its list.
        Me.DialogResult = True
    End Sub

    Private Sub frm_sql_database_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        yenile()
    End Sub
    Public Sub LogaEkle(ByVal str As String)
        ' Each log line is the short date, the long time, " : " and the message.
        txtlog.AppendText(Now.ToShortDateString() & " " & Now.ToLongTimeString & " : " & str & vbNewLine)
    End Sub
    Private Sub btntestsqlcon_Click(sender As Object, e As RoutedEventArgs) Handles btntestsqlcon.Click
        Dim str As String = ""

        ' Stays -1 when no radio button is checked, and is passed on as -1.
        Dim typ As Integer = -1
        If rbmssql.IsChecked = True Then
            typ = 0
        ElseIf rbmysql.IsChecked = True Then
            typ = 1
        ElseIf rboraclesql.IsChecked = True Then
            typ = 2
        End If
        tp = TestConnectionSQLWithString(txtsqlconnection.Text, typ, 1)
        str = str & vbNewLine & "IsConnected : " & tp.IsConnected.ToString & vbNewLine
        str = str & "Is Table ISTASYON ON DATABASE : " & tp.IsTableIstasyon.ToString & vbNewLine
        str = str & "Is Table OLCUMLER ON DATABASE : " & tp.IsTableOlcumler.ToString & vbNewLine
        str = str & "Is Table ANLIKOLCUMLER ON DATABASE : " & tp.IsTableAnlikOlcumler.ToString & vbNewLine
        ' A failed connection clears the tested state, as missing tables do.
        If tp.IsConnected Then
            ' Any of the three tables missing shows the create button and marks the entry
            ' untested.
            If tp.IsTableIstasyon = False Or tp.IsTableOlcumler = False Or tp.IsTableAnlikOlcumler = False Then
                btntestreadwrite.Visibility = Windows.Visibility.Visible
                btntestsqlcon.Background = Nothing
                btntestsqlcon.Tag = False
            Else
                btntestsqlcon.Tag = True
                btntestsqlcon.Background = New SolidColorBrush(Colors.LimeGreen)


            End If
        Else
            btntestsqlcon.Background = Nothing
            btntestsqlcon.Tag = False
        End If
        LogaEkle("Test Result : " & str)
    End Sub

    Private Sub btntestreadwrite_Click(sender As Object, e As RoutedEventArgs) Handles btntestreadwrite.Click
        Dim typ As Integer = -1
        If rbmssql.IsChecked = True Then
            typ = 0
        ElseIf rbmysql.IsChecked = True Then
            typ = 1
        ElseIf rboraclesql.IsChecked = True Then
            typ = 2
        End If
        CreateDatabaseTableSQLWithstring(txtsqlconnection.Text, typ, tp, 1)
        ' Retesting after the create call means the log reports whether the tables now exist; it
        ' does not update btntestsqlcon.Tag, so the entry counts as tested only after the test
        ' button is pressed again.
        tp = TestConnectionSQLWithString(txtsqlconnection.Text, typ, 1)
        Dim str As String = ""
        str = str & vbNewLine & "IsConnected : " & tp.IsConnected.ToString & vbNewLine
        str = str & "Create Table ISTASYON ON DATABASE : " & tp.IsTableIstasyon.ToString & vbNewLine
        str = str & "Create Table OLCUMLER ON DATABASE : " & tp.IsTableOlcumler.ToString & vbNewLine
        str = str & "Create Table ANLIKOLCUMLER ON DATABASE : " & tp.IsTableAnlikOlcumler.ToString & vbNewLine
        LogaEkle("Create Result : " & str)
    End Sub
End Class
