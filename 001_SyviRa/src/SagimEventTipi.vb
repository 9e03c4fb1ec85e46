''' <summary>
''' Plain result record for a block download. The constructor sets the time, the error flag, the
''' message and the raw bytes, and callers fill the remaining public fields.
''' </summary>
Public Class SagimEventTipi
    Public _Error As Boolean
    Public _ErrorMessage As String
    Public _Tarih As DateTime
    Public bytes() As Byte
    Public blokdurumu As Integer

    Public basbilgiler As String
    Public bassat As String
    Public bitsat As String
    Public dk As String
    Public ds As String
    Public tar As String

    Public Sub New(ByVal dt As DateTime, ByVal err As Boolean, Optional ByVal errmsg As String = "", Optional ByVal _byts() As Byte = Nothing)
        _Error = err
        _ErrorMessage = errmsg
        _Tarih = dt
        bytes = _byts
    End Sub
End Class
