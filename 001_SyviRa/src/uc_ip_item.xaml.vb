''' <summary>
''' One station in the station-list editor. Both events pass the row's no.
''' </summary>
Public Class uc_ip_item
    Public Event SilClick(ByVal sender As Object, ByVal index As Integer)
    Public Event GoruntuleClick(ByVal sender As Object, ByVal index As Integer)
    ''' <summary>
    ''' Stays 0 until the owner assigns it, so both events report 0 for a row whose number was never
    ''' set.
    ''' </summary>
    Public no As Integer
    Dim _data As Ip_Data_Type

    Public Property Data As Ip_Data_Type
        Get
            Return _data
        End Get
        Set(ByVal value As Ip_Data_Type)
            _data = value
            ' The label is rebuilt only in this setter, joining ip, bilgi and LimTuru with two
            ' spaces each.
            lblip.Content = value.ip & "  " & value.bilgi & "  " & value.LimTuru
        End Set
    End Property

    ''' <summary>
    ''' Raised when the left button is released over the control, with Me as sender.
    ''' </summary>
    Private Sub vbtnsil_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vbtnsil.MouseLeftButtonUp
        RaiseEvent SilClick(Me, no)
    End Sub

    Private Sub vbtngoruntule_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles vbtngoruntule.MouseLeftButtonUp
        RaiseEvent GoruntuleClick(Me, no)
    End Sub
End Class
