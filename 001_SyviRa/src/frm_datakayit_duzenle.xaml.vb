''' <summary>
''' frm_datakayit_duzenle.xaml etkileşim mantığı
''' </summary>
Partial Public Class frm_datakayit_duzenle

    ''' <summary>
    ''' Only loads the XAML; this window defines no controls or behaviour.
    ''' </summary>
    Public Sub New()

        ' Bu çağrı tasarımcı için gereklidir.
        InitializeComponent()

        ' InitializeComponent() çağrısından sonra herhangi bir başlangıç işlemini ekleyin.

    End Sub
End Class
