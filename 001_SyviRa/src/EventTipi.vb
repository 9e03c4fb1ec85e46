' Event argument holding a timestamp with an optional error flag and message, which default to no
' error and an empty message.
Imports System.Net.Sockets
Imports System.Data.OleDb

Public Class EventTipi
    Public _Error As Boolean
    Public _ErrorMessage As String
    Public _Tarih As DateTime
    Public str As String
    Public Sub New(dt As DateTime, Optional err As Boolean = False, Optional errmsg As String = "")
        Me._Error = err
        Me._ErrorMessage = errmsg
        Me._Tarih = dt
    End Sub
End Class
