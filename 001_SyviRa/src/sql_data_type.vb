''' <summary>
''' Plain record of a named database entry: its connection text, type, create and update dates,
''' state flags and a log string.
''' </summary>
Public Class sql_data_type
    Public name As String
    Public connection As String
    Public type As String
    Public database_create_date As DateTime
    Public database_update_date As DateTime
    Public isactive As Boolean
    Friend isconnected As Boolean
    Public isCrated As Boolean
    Public isTested As Boolean
    Public sqlLog As String
End Class
