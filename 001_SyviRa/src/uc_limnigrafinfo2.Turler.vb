' Declares the delegate signatures and enumerations the rest of the partial class shares: handlers
' carrying a Boolean status, a numbered click, timer-state changes and a parameterless callback,
' plus an enum of timer start and stop actions and an enum of model codes whose values run 0 to 5,
' then jump to 8.
Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    Public Delegate Sub DurumEventHandler(ByVal sender As Object, ByVal bl As Boolean)

    Public Enum TimerDurumlari
        YenidenDenemeBaslat
        YenidenDenemeDurdur
        LimYenilemeBaslat
        LimYenilemeDurdur
        LimDurdur
    End Enum

    Public Delegate Sub TimerDurumlariDegistiEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Delegate Sub clickevent(ByVal sender As Object, ByVal no As Integer)

    Public Delegate Sub arkaplanhataguncelle()

    ''' <summary>
    ''' The model codes velrerix_lims.LimTurSorgula returns.
    ''' </summary>
    Public Enum LimTurids
        Velrerix_Lim_2010_1 = 0
        Velrerix_Lim_M_2014_1 = 1
        Velrerix_Lim_M_2014_2 = 2
        Velrerix_Lim_M_2014_1_basincli = 3
        Velrerix_Lim_M_2014_1_samandirali = 4
        Velrerix_Lim_M2014_1_samandirali_rev1 = 5
        Velrerix_Lim_m_2015_1_Samandirali = 8
    End Enum

End Class
