#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Global.GalmeVio.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.GalmeVio.Application)
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Provides access to WPF windows
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Returns application log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property


        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows

            Public m_ChannelSettings As ChannelSettings
            Public m_ConfigSelect As ConfigSelect
            Public m_DockingStandardMdiWindow1 As DockingStandardMdiWindow1
            Public m_Form1Window As MainWindow
            Public m_MDIWPFWindow As MDIWPFWindow
            Public m_SplashWindow As SplashScreen
            Public m_TriggerSettings As CaptureSettingsWindow

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub


            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            <ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable


            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            Public Property ChannelSettings() As ChannelSettings
                Get
                    Me.m_ChannelSettings = Create__Instance__(Me.m_ChannelSettings)
                    Return Me.m_ChannelSettings
                End Get
                Set(ByVal value As ChannelSettings)
                    If value Is Me.m_ChannelSettings Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_ChannelSettings)
                End Set
            End Property

            Public Property ConfigSelect() As ConfigSelect
                Get
                    Me.m_ConfigSelect = Create__Instance__(Me.m_ConfigSelect)
                    Return Me.m_ConfigSelect
                End Get
                Set(ByVal value As ConfigSelect)
                    If value Is Me.m_ConfigSelect Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_ConfigSelect)
                End Set
            End Property

            Public Property DockingStandardMdiWindow1() As DockingStandardMdiWindow1
                Get
                    Me.m_DockingStandardMdiWindow1 = Create__Instance__(Me.m_DockingStandardMdiWindow1)
                    Return Me.m_DockingStandardMdiWindow1
                End Get
                Set(ByVal value As DockingStandardMdiWindow1)
                    If value Is Me.m_DockingStandardMdiWindow1 Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_DockingStandardMdiWindow1)
                End Set
            End Property

            Public Property Form1Window() As MainWindow
                Get
                    Me.m_Form1Window = Create__Instance__(Me.m_Form1Window)
                    Return Me.m_Form1Window
                End Get
                Set(ByVal value As MainWindow)
                    If value Is Me.m_Form1Window Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_Form1Window)
                End Set
            End Property

            Public Property MDIWPFWindow() As MDIWPFWindow
                Get
                    Me.m_MDIWPFWindow = Create__Instance__(Me.m_MDIWPFWindow)
                    Return Me.m_MDIWPFWindow
                End Get
                Set(ByVal value As MDIWPFWindow)
                    If value Is Me.m_MDIWPFWindow Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_MDIWPFWindow)
                End Set
            End Property

            Public Property SplashWindow() As SplashScreen
                Get
                    Me.m_SplashWindow = Create__Instance__(Me.m_SplashWindow)
                    Return Me.m_SplashWindow
                End Get
                Set(ByVal value As SplashScreen)
                    If value Is Me.m_SplashWindow Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_SplashWindow)
                End Set
            End Property

            Public Property TriggerSettings() As CaptureSettingsWindow
                Get
                    Me.m_TriggerSettings = Create__Instance__(Me.m_TriggerSettings)
                    Return Me.m_TriggerSettings
                End Get
                Set(ByVal value As CaptureSettingsWindow)
                    If value Is Me.m_TriggerSettings Then Return
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_TriggerSettings)
                End Set
            End Property
        End Class
    End Module
End Namespace

#End If
