''' <summary>
''' One station in the selection list: a check box showing its ip and info.
''' </summary>
Public Class uc_ip_select
    Public no As Integer
    Dim _data As Ip_Data_Type

    Public Property Data As Ip_Data_Type
        Get
            Return _data
        End Get
        Set(ByVal value As Ip_Data_Type)
            _data = value
            chkip.Content = value.ip & " " & value.bilgi
        End Set
    End Property

    Public Property MeChecked As Boolean
        Get
            Return chkip.IsChecked
        End Get
        Set(ByVal value As Boolean)
            chkip.IsChecked = value
        End Set
    End Property
End Class
