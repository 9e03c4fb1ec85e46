' Shows one monitored station as a WPF user control that owns one device driver object, picked by
' the device type in the connection data. The constructor stores that data, builds four dispatcher
' timers, creates the matching driver, fills the station labels when allowed and refreshes the
' background. ipdataguncelle later releases the current driver and builds one for new connection
' data, carrying stored device info across for some types. HataYenile moves its work onto the
' control's UI thread.
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Net.Sockets
Imports SyviRa.Ixvemex_Framework.Functions

Partial Public Class uc_limnigrafinfo2
    Inherits UserControl
    ''' <summary>
    ''' The constructor assigns at most one of these driver fields, chosen by device type.
    ''' WithEvents makes any Handles clause on a field rebind automatically when ipdataguncelle
    ''' reassigns or clears it.
    ''' </summary>
    Public WithEvents _mpemlim08 As VelrerixLim
    Public WithEvents _mpemlim14 As velrerix_lim_2014
    Public WithEvents _mpemlim2014_2 As velrerix_lim_2014_2
    Public WithEvents _mpemlim2014_3_basincli As velrerix_lim_2014_3_basincli
    Public WithEvents _mpemlim2014_4_samandirali As velrerix_lim_2014_4_samandirali
    Public WithEvents _mpemlim2014_4_rev1_samandirali As velrerix_lim_2014_4_samandirali_rev1
    Public WithEvents _mpemlim2015_1_samandirali As velrerix_lim_2015_1_Samandirali
    Public Event Durum As DurumEventHandler
    Public Event GoruntuleClick As clickevent
    Public Event TimerDurumlariDegisti As TimerDurumlariDegistiEventHandler
    Public Property TimerDurumu As TimerDurumlari



    Public isFirstConnected As Boolean = False
    ''' <summary>
    ''' DispatcherTimer raises Tick on the control's dispatcher thread, so these handlers may touch
    ''' UI elements directly. The constructor configures all four timers but starts none of them.
    ''' </summary>
    Public dispatcherLimYenilemeTimer As DispatcherTimer
    Public dispatcherYenidenBaglantiDenemeTimer As DispatcherTimer
    Public dispatcheralarmTimer As DispatcherTimer
    Public dispatcheriletisimegecemedialarmTimer As DispatcherTimer
    Private _haritaitem As uc_harita_limnigraf_connect_item
    Property HaritaItem As uc_harita_limnigraf_connect_item
        Get
            Return _haritaitem
        End Get
        Set(ByVal value As uc_harita_limnigraf_connect_item)
            _haritaitem = value
        End Set
    End Property
    Private hatayadüsmesayisi As Integer = 0
    Dim hatalar As New List(Of String)
    Dim uc_tiphata As New uc_hatatooltip
    Dim ttip As New ToolTip
    Dim iletisimegecemedialrmred As Integer = 0
    Dim iletisimegecemedialarmi1 As Integer = 1
    Dim alrmred As Integer = 0
    Dim alarmi1 As Integer = 1
    Dim yenidendeneme_timeritime As Integer = 0
    Dim yenidendeneme_timeriplus As Integer = 0
    Dim yenidendeneme_sayisi As Integer = 0
    Dim limyenilemetime As Integer = 0

    Public Sub New(ByVal _data As Ip_Data_Type)
        InitializeComponent()
        ' Stored first because the driver constructors and the label block below read ipdata
        ' rather than _data.
        ipdata = _data
        dispatcherLimYenilemeTimer = New DispatcherTimer
        AddHandler dispatcherLimYenilemeTimer.Tick, AddressOf limyenilemetimertick
        ' With four arguments TimeSpan reads days, hours, minutes, seconds, so this is a
        ' one-second tick; the reconnect timer uses the same value.
        dispatcherLimYenilemeTimer.Interval = New TimeSpan(0, 0, 0, 1)

        dispatcherYenidenBaglantiDenemeTimer = New DispatcherTimer
        AddHandler dispatcherYenidenBaglantiDenemeTimer.Tick, AddressOf yenidendenemetimertick
        dispatcherYenidenBaglantiDenemeTimer.Interval = New TimeSpan(0, 0, 0, 1)
        ' Runs the reconnect handler once, synchronously, with no sender or arguments, before the
        ' driver is created further down.
        yenidendenemetimertick(Nothing, Nothing)

        dispatcheralarmTimer = New DispatcherTimer
        AddHandler dispatcheralarmTimer.Tick, AddressOf alarmtimer
        ' With five arguments the last one is milliseconds, so both alarm timers ask for a 1 ms
        ' tick. A DispatcherTimer cannot fire faster than its dispatcher works through its queue,
        ' so the real rate is lower.
        dispatcheralarmTimer.Interval = New TimeSpan(0, 0, 0, 0, 1)

        dispatcheriletisimegecemedialarmTimer = New DispatcherTimer
        AddHandler dispatcheriletisimegecemedialarmTimer.Tick, AddressOf iletisimegecemedialarmtimer
        dispatcheriletisimegecemedialarmTimer.Interval = New TimeSpan(0, 0, 0, 0, 1)

        ' LimTurSorgula is called again for each branch until one matches. Exactly one driver is
        ' created, or none if no branch matches. The last branch compares against the literal 10
        ' rather than a LimTurids member.
        If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_2010_1 Then
            _mpemlim08 = New VelrerixLim("", ipdata.ip, ipdata.port, ipdata.LimTuru)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1 Then
            _mpemlim14 = New velrerix_lim_2014(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_2 Then
            _mpemlim2014_2 = New velrerix_lim_2014_2(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_basincli Then
            _mpemlim2014_3_basincli = New velrerix_lim_2014_3_basincli(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_samandirali Then
            _mpemlim2014_4_samandirali = New velrerix_lim_2014_4_samandirali(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M2014_1_samandirali_rev1 Then
            _mpemlim2014_4_rev1_samandirali = New velrerix_lim_2014_4_samandirali_rev1(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_m_2015_1_Samandirali Then
            _mpemlim2015_1_samandirali = New velrerix_lim_2015_1_Samandirali(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 10 Then
            _mpemlim2017_samandirali = New velrerix_lim_2017_samandirali(ipdata)
        End If
        ' And evaluates both operands. The labels are filled only when the station number is
        ' non-empty and the onkayitsistemi setting is on; otherwise they keep their XAML content.
        If Not String.IsNullOrEmpty(ipdata.IstasyonNo) And My.Settings.onkayitsistemi = True Then
            lblistasyonno.Content = ipdata.IstasyonNo
            lblistasyonadi.Content = ipdata.IstasyonBolge_Adi
            lblistasyonno.Tag = ipdata.KayitDataKonum
        End If
        ArkaPlanYenile()
    End Sub
    ''' <summary>
    ''' Works in two passes that both branch on ipdata.LimTuru. The first pass releases the driver
    ''' of the old type and the second builds one for the new type, so ipdata must be replaced only
    ''' between them, as at 125.
    ''' </summary>
    Public Sub ipdataguncelle(ByVal ipd As Ip_Data_Type)
        ' Copies the current yenileme value onto the incoming record, so switching address or type
        ' keeps it.
        ipd.yenileme = ipdata.yenileme
        ' Starts as a newly built info object; only the basincli, samandirali, rev1, 2015 and
        ' code-10 branches overwrite it with the old driver's pemliminfo.
        Dim liminfo As New velrerix_lim_data_info
        If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_2010_1 Then
            _mpemlim08.Dispose()
            _mpemlim08 = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1 Then
            _mpemlim14 = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_2 Then
            _mpemlim2014_2 = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_basincli Then
            liminfo = _mpemlim2014_3_basincli.pemliminfo
            _mpemlim2014_3_basincli.Dispose()
            _mpemlim2014_3_basincli = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_samandirali Then
            liminfo = _mpemlim2014_4_samandirali.pemliminfo
            _mpemlim2014_4_samandirali = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M2014_1_samandirali_rev1 Then
            liminfo = _mpemlim2014_4_rev1_samandirali.pemliminfo
            _mpemlim2014_4_rev1_samandirali.Dispose()
            _mpemlim2014_4_rev1_samandirali = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_m_2015_1_Samandirali Then
            liminfo = _mpemlim2015_1_samandirali.pemliminfo
            _mpemlim2015_1_samandirali.Dispose()
            _mpemlim2015_1_samandirali = Nothing
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 10 Then
            liminfo = _mpemlim2017_samandirali.pemliminfo
            _mpemlim2017_samandirali.Dispose()
            _mpemlim2017_samandirali = Nothing
        End If

        ipdata = ipd
        If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_2010_1 Then
            _mpemlim08 = New VelrerixLim("", ipdata.ip, ipdata.port, ipdata.LimTuru)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1 Then
            _mpemlim14 = New velrerix_lim_2014(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_2 Then
            _mpemlim2014_2 = New velrerix_lim_2014_2(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_basincli Then
            _mpemlim2014_3_basincli = New velrerix_lim_2014_3_basincli(ipdata)
            ' Example: if the old type was M_2014_2, liminfo is still the fresh object from 96, so
            ' the new basincli driver receives that. If old and new are both basincli, the
            ' previous driver's info is handed on.
            _mpemlim2014_3_basincli.pemliminfo = liminfo
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_samandirali Then
            ' No liminfo is assigned here, so this driver keeps whatever pemliminfo its own
            ' constructor sets.
            _mpemlim2014_4_samandirali = New velrerix_lim_2014_4_samandirali(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M2014_1_samandirali_rev1 Then
            _mpemlim2014_4_rev1_samandirali = New velrerix_lim_2014_4_samandirali_rev1(ipdata)
            _mpemlim2014_4_rev1_samandirali.pemliminfo = liminfo
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_m_2015_1_Samandirali Then
            _mpemlim2015_1_samandirali = New velrerix_lim_2015_1_Samandirali(ipdata)
            _mpemlim2015_1_samandirali.pemliminfo = liminfo
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 10 Then
            _mpemlim2017_samandirali = New velrerix_lim_2017_samandirali(ipdata)
            _mpemlim2017_samandirali.pemliminfo = liminfo
        End If
    End Sub
    ''' <summary>
    ''' Dispatcher.Invoke runs the delegate synchronously on the control's UI thread, so a caller on
    ''' another thread waits until it has finished. The lambda can read hata and isalarm as captured
    ''' values.
    ''' </summary>
    Public Sub HataYenile(ByVal hata As String, ByVal isalarm As Boolean)
        Me.Dispatcher.Invoke(New arkaplanhataguncelle(Sub()



                                                      End Sub))
    End Sub

End Class
