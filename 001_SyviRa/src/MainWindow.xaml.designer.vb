'''<summary>
'''MainWindow
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\MainWindow.xaml",53)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents grdarkaplan As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",93)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents label1 As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",127)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents menu1 As System.Windows.Controls.Menu
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",128)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItem1 As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",129)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItem3 As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",131)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents mnserverayarlari As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",136)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents mngenelayarlar As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",138)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents mniplistesi As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",139)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents menuitem_about As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",141)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItem2 As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",150)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents grid2 As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",151)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents grid1 As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",155)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents stackPanel1 As System.Windows.Controls.StackPanel
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",161)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents label2 As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",163)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents label3 As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",165)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents label4 As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",169)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents VLinkButton1 As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",182)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents VLinkButton3 As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",197)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vbtnserial As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",200)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents expander2 As System.Windows.Controls.Expander
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",208)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vLinkButton2 As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",215)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vlinkbtngnlayarlar As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",222)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vbtnipsett As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",238)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vbtnsqldatabase As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",250)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents expander6 As System.Windows.Controls.Expander
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",259)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vbtnnotekaydet As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",262)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents txtnot As System.Windows.Controls.TextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",264)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblnotdurum As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",268)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents expander3 As System.Windows.Controls.Expander
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",275)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vLinkButton7 As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",276)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vLinkButton8 As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",280)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents border1 As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",290)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents anagrid As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",305)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents grid3 As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",312)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents label6 As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",313)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lbldurum As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",316)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents brdrstandart As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",317)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vbtnstandart As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",318)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents brdrharita As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",319)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents vbtnharita As SyviRa.vLinkButton
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",329)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents border2 As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",333)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents label5 As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",335)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents textBox1 As System.Windows.Controls.TextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",346)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblgeneltargun As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",347)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblgentaray As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",350)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblgeneltaryil As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",351)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblgeneltargunyazi As System.Windows.Controls.Label
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\MainWindow.xaml",352)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lblgeneltarsaat As System.Windows.Controls.Label
    
    #End ExternalSource
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/SyviRa;component/mainwindow.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\MainWindow.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.grdarkaplan = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.label1 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 3) Then
            Me.menu1 = CType(target,System.Windows.Controls.Menu)
            Return
        End If
        If (connectionId = 4) Then
            Me.MenuItem1 = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 5) Then
            Me.MenuItem3 = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 6) Then
            Me.mnserverayarlari = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 7) Then
            Me.mngenelayarlar = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 8) Then
            Me.mniplistesi = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 9) Then
            Me.menuitem_about = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 10) Then
            Me.MenuItem2 = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 11) Then
            Me.grid2 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 12) Then
            Me.grid1 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 13) Then
            Me.stackPanel1 = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 14) Then
            Me.label2 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 15) Then
            Me.label3 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 16) Then
            Me.label4 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 17) Then
            Me.VLinkButton1 = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 18) Then
            Me.VLinkButton3 = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 19) Then
            Me.vbtnserial = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 20) Then
            Me.expander2 = CType(target,System.Windows.Controls.Expander)
            Return
        End If
        If (connectionId = 21) Then
            Me.vLinkButton2 = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 22) Then
            Me.vlinkbtngnlayarlar = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 23) Then
            Me.vbtnipsett = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 24) Then
            Me.vbtnsqldatabase = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 25) Then
            Me.expander6 = CType(target,System.Windows.Controls.Expander)
            Return
        End If
        If (connectionId = 26) Then
            Me.vbtnnotekaydet = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 27) Then
            Me.txtnot = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 28) Then
            Me.lblnotdurum = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 29) Then
            Me.expander3 = CType(target,System.Windows.Controls.Expander)
            Return
        End If
        If (connectionId = 30) Then
            Me.vLinkButton7 = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 31) Then
            Me.vLinkButton8 = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 32) Then
            Me.border1 = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 33) Then
            Me.anagrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 34) Then
            Me.grid3 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 35) Then
            Me.label6 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 36) Then
            Me.lbldurum = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 37) Then
            Me.brdrstandart = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 38) Then
            Me.vbtnstandart = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 39) Then
            Me.brdrharita = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 40) Then
            Me.vbtnharita = CType(target,SyviRa.vLinkButton)
            Return
        End If
        If (connectionId = 41) Then
            Me.border2 = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 42) Then
            Me.label5 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 43) Then
            Me.textBox1 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 44) Then
            Me.lblgeneltargun = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 45) Then
            Me.lblgentaray = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 46) Then
            Me.lblgeneltaryil = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 47) Then
            Me.lblgeneltargunyazi = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 48) Then
            Me.lblgeneltarsaat = CType(target,System.Windows.Controls.Label)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
