' Exposes the My.Application, My.Computer, My.User, My.Log and My.Windows properties for a WPF
' project, and is compiled only when _MyType is not "Empty". Computer, User, Log and Windows each
' come from a ThreadSafeObjectProvider that creates its object on the first GetInstance call.
' MyWindows builds windows on demand through Create__Instance__. That method keeps a per-thread
' table of window types under construction, so a window's own constructor cannot re-enter it.
' Dispose__Instance__ clears a stored reference, so the next Create__Instance__ call on it builds
' a fresh window.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider keeps its object per thread, so the same thread always gets the same
        ''' instance.
        ''' </summary>
        Private s_Computer As ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer) = New  _
            ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User) = New  _
            ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' Unlike the other providers, this one has no initializer; the Windows property creates it
        ''' on first read.
        ''' </summary>
        Private s_Windows As ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log) = New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' The cast is done on every read, so the result always follows the current
        ''' Application.Current.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Global.SyviRa.Application
            Get
                ' Throws InvalidCastException if the running application is not
                ' SyviRa.Application. Yields Nothing when no application exists.
                Return CType(Global.System.Windows.Application.Current, Global.SyviRa.Application)
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' GetInstance builds the Computer object on first use and returns that same object
                ' afterwards.
                Return s_Computer.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' The provider is created on first access here; after that, only GetInstance runs.
                If s_Windows Is Nothing Then s_Windows = New ThreadSafeObjectProvider(Of MyWindows)
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' The attribute groups System.Windows.Window types under this class and names
        ''' Create__Instance__ and Dispose__Instance__ as their create and dispose methods.
        ''' </summary>
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")> _
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' ThreadStatic leaves this Nothing on every thread until that thread first builds a
            ''' window, so the guard only catches re-entry on the same thread.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                ' A non-Nothing instance is returned as is; only Nothing leads to construction.
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' For example, suppose the constructor of a window type MainWindow reads
                        ' its own My.Windows entry. The stored instance is still Nothing and
                        ' MainWindow is already a key here, so the call throws instead of
                        ' recursing.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' Marks the type before the constructor runs, so any re-entry during New T
                    ' hits the check above. The mark is cleared once the constructor is done.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T
                    Finally
                        ' The key is removed even when the constructor throws, so a later access
                        ' can try again instead of failing the guard.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' ByRef lets this clear the caller's own stored reference rather than a local
                ' copy.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                ' A public parameterless constructor is needed because ThreadSafeObjectProvider(Of
                ' T) requires T to have New.
                MyBase.New()
            End Sub

            ''' <summary>
            ''' These overrides keep the base behaviour and exist only to hide the members from
            ''' IntelliSense.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                ' Always reports MyWindows, without calling the base GetType.
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

        End Class

    End Module
End Namespace

#End If
