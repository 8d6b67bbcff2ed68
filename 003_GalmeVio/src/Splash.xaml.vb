Imports System.Windows
Imports System.Windows.Controls
Imports System.IO
Imports System.IO.Ports
Imports Microsoft.Win32
Imports ActiproSoftware.Windows.Controls.Docking
Partial Public Class SplashScreen
    Inherits Window

    Private Sub Splash_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub


    Private Sub Splash_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Dim tForm As New MainWindow()
        Dim mystr As String
        Dim ParamCount As Integer
        Dim i As Integer


        ' Set first so the splash is reachable through Globals for the rest of startup.
        Globals.Splash = Me

        ' Must run before the first Log call.
        LogInit()
        mystr = "Hello"
        Log(mystr)

        ParamCount = Environment.GetCommandLineArgs().Count
        mystr = "Number Of Parameters = " + CStr(ParamCount)
        Log(mystr)
        ' Index 0 is the program path, so the count is always at least 1.
        For i = 0 To ParamCount - 1 Step 1
            mystr = "Parameter(" + CStr(i) + "=" & Environment.GetCommandLineArgs()(i)
            Log(mystr)
        Next


        ' The waveline controls exist before anything arranges the screen.
        Draw.CreateControls()
        ' Every waveline's two decode lists exist before a capture or file is decoded into them.
        Decode.InitDecodeLists()

        Try

            mystr = "Before LAInit"
            Log(mystr)
            ' Any exception here switches to demo mode, and startup continues.
            Init.LAInit(0)
            mystr = "After LAInit"
            Log(mystr)
        Catch ex As Exception
            DemoMode = True
            mystr = "LAInit Exception"
            Log(mystr)
        End Try
        ' The board panel's HID board, if one is plugged in (ArrangeScreen reads HidDev).
        Proto.InitProtolyzer()


        ' A count above 1 means an argument was passed, so the last capture is not reloaded.
        If Environment.GetCommandLineArgs().Count > 1 Then
        Else
            mystr = "Loading Last File"
            Log(mystr)
            ReadData(DefaultDataPath & "last.usbeerx")
        End If
        mystr = "Showing tForm"
        Log(mystr)
        ' Loaded stops Timer1 to Timer6, so the pod hot-plug timer starts after it.
        AddHandler tForm.Loaded, Sub() Acquire.Timer2.Enabled = True
        tForm.Show()
        ' A session with no last file has no time scale until the zoom knob sets one: set it as the
        ' knob does (a loaded file's scale stays as it was).
        Draw.SetHorizontalScale(SavedVariable.KnobValue2)
        ' A loaded file has filled the pod control panel already; a fresh session fills it here.
        If SaveFilename = "" Then RxControlPanel.InitRXControlPanelFromGlobals()
        ' Set before DrawWaves, which runs only after the main window is shown.
        Globals.ClearNext = True
        Call DrawWaves()
        ' The command line, the live pod monitor, the memory readout and the zoom and navigation
        ' countdowns run from here on.
        Acquire.ScriptingTimer.Enabled = True
        Acquire.BackgroundTimer.Enabled = True
        Acquire.Timer10.Interval = 1000
        Acquire.Timer10.Enabled = True
        Acquire.TimerScrollScale.Enabled = True
        Acquire.TimerDisplayDetails.Enabled = True
        Me.Hide()
    End Sub


    Private Sub Splash_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized

        CopyrightLabel.Content = "Copyright " & Year(Today) & ", TORSALOR, Inc. All Rights Reserved."
        VersionLabel.Content = "Version " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision

    End Sub


    Private Sub Splash_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub
End Class
