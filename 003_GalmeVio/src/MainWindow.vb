' Main window code-behind. It restores the window's geometry and background, handles keyboard
' navigation and editing of wavelines, starts captures, and keeps the capture-settings sliders and
' menus in step with saved settings. On initialization it stores itself in the shared Form1
' reference and reads SavedConfig, which the Loaded handler later reads to choose the background
' before clearing the acquisition flags and timers. Waveline edits work on the shared
' SavedVariable arrays: WaveInUse marks which of 32 slots hold a waveline, and WaveOrder maps each
' slot to its screen row. CurrentWaveline holds the selected screen row. Almost every handler ends
' with ArrangeScreen and/or DrawWaves so the display matches the changed state.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports USBeeViewControls
Imports ActiproSoftware.Windows.Controls.Docking
Imports ActiproSoftware.Windows
Imports System.Windows.Shapes
Imports System.Printing


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Controls declared in the markup exist only after InitializeComponent returns, so no handler
    ''' below may touch them earlier.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Init"

    Private Sub Form1Window_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form1Window.Activated
    End Sub

    ''' <summary>
    ''' Last formal or form call as it closes. Everything needs to end before this.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Form1Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form1Window.Closed
        ' The Closing handler also calls EndProgram, earlier in the same shutdown sequence.
        EndProgram()
    End Sub

    Private Sub Form1Window_Initialized(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Form1Window.Initialized

        Form1 = Me 'The window as initialized point back to the form.

        DefaultDataPath = DefaultFolder() 'Set the default data path first up.

        ' Must run before the geometry check below, because that check reads the ScreenLeft and
        ' ScreenTop values loaded here.
        ReadConfig() 'Read the configuration information from the registry database settings.

        'Last position has not been saved in the batabase, set defaults.
        If SavedConfig.ScreenLeft = -1 And SavedConfig.ScreenTop = -1 Then
            ' Both coordinates set to -1 means no saved position, so a 1280x768 window is centered
            ' on the primary screen. On a 1920x1080 screen, Left = (1920-1280)/2 = 320 and Top =
            ' (1080-768)/2 = 156. A screen narrower than 1280, such as one 1024 wide, gives a
            ' negative Left of -128.
            Dim TWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
            Dim THeight As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
            Dim XSize As Integer = 1280
            Dim YSize As Integer = 768
            Form1.Left = (TWidth - XSize) / 2 'Center in the screen.
            Form1.Top = (THeight - YSize) / 2
            Form1.Width = XSize
            Form1.Height = YSize


        Else 'We have a previous job and want to maintain previous settings.

            ' Restores all four saved values as they are, with no clamping to the current screen
            ' size.
            Form1.Left = SavedConfig.ScreenLeft
            Form1.Top = SavedConfig.ScreenTop
            Form1.Width = SavedConfig.ScreenWidth
            Form1.Height = SavedConfig.ScreenHeight

        End If

    End Sub

    Private Sub Form1Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Form1Window.Loaded
        ' With GlassOn set, the glass is extended over the whole window (-1 margins). If that call
        ' throws any exception, the Catch block applies the same gradient used when glass is off.
        If SavedConfig.GlassOn Then
            Try
                VistaGlassHelper.ExtendGlass(Form1, -1, -1, -1, -1) 'Extend all the way.
            Catch


                ' StartPoint (0,0) and EndPoint (1,0) are relative to the window, giving a
                ' horizontal fade from LightGray at the left edge to DimGray at the right.
                Dim myLinearGradientBrush As New LinearGradientBrush
                With myLinearGradientBrush
                    .StartPoint = New Point(0, 0)
                    .EndPoint = New Point(1, 0)
                End With
                With myLinearGradientBrush.GradientStops
                    .Clear()
                    .Add(New GradientStop(Colors.LightGray, 0))
                    .Add(New GradientStop(Colors.DimGray, 1))
                End With
                Me.Background = myLinearGradientBrush

            End Try
        Else
            Dim myLinearGradientBrush As New LinearGradientBrush
            With myLinearGradientBrush
                .StartPoint = New Point(0, 0)
                .EndPoint = New Point(1, 0)
            End With
            With myLinearGradientBrush.GradientStops
                .Clear()
                .Add(New GradientStop(Colors.LightGray, 0))
                .Add(New GradientStop(Colors.DimGray, 1))
            End With
            Me.Background = myLinearGradientBrush

        End If

        ' Clears every acquisition flag and disables all six Acquire timers, so nothing from a
        ' capture runs before the first layout and draw.
        Infinite = False
        Timeouted = False
        AcqRunning = False
        TimerExec = False
        Acquire.Timer1.Enabled = False
        Acquire.Timer2.Enabled = False
        Acquire.Timer3.Enabled = False
        Acquire.Timer4.Enabled = False
        Acquire.Timer5.Enabled = False
        Acquire.Timer6.Enabled = False

        ' Layout comes first so that DrawWaves paints into controls already sized for the current
        ' wavelines.
        ArrangeScreen()
        DrawWaves()

    End Sub

#End Region

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        ' Static locals keep their values between clicks; both start at 0 and rise together by 10
        ' on each click.
        Static StaticIntA, StaticIntB As Integer

        StaticIntA += 10
        StaticIntB += 10

        ' Only the low byte is passed on. After 26 clicks the counter is 260, and 260 And 255 = 4,
        ' so the written value wraps every 256.
        WriteI2C(28, 0, StaticIntA And 255)
        WriteI2C(28, 1, StaticIntB And 255)

    End Sub


#Region "Form and Buttons"

    Private Sub Form1Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Does not cancel the close, so shutdown always continues after EndProgram.
        EndProgram()
    End Sub


    Private Sub Form1Window_Initialized1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        ' Also sets Form1, as the other Initialized handler does.
        Form1 = Me
        ' Year(Today) keeps the year in the label current at each start.
        CopyrightLabel.Text = "Copyright " & Year(Today) & ", TORSALOR, Inc. All Rights Reserved. Designed and Manufactured only in the USA!"
        ' CompositionTarget.Rendering fires once per rendered frame, so
        ' CompositionTarget_Rendering runs on every frame for the life of the window.
        AddHandler System.Windows.Media.CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub

    Private Sub Form1Window_IsKeyboardFocusedChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsKeyboardFocusedChanged
    End Sub

    Private Sub Form1Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Input.Key.Return Then  'Don't reference the Enter key in here!
            VelvovexMoveFocus() 'Move the focus if the user hits the enter key
        End If

        ' This check comes after the Return test, so Return still moves focus while a TextBox is
        ' being edited. Every other key is left to the TextBox.
        If TypeOf Input.Keyboard.FocusedElement Is TextBox Then  'Dont do any of this processing if editing a text box.
            Exit Sub
        End If

        ' Set for every key that reaches here, including those with empty cases, so none of them
        ' pass on to other handlers.
        e.Handled = True 'Made the keys work only once.

        Select Case e.Key

            Case Key.Left
                If My.Computer.Keyboard.ShiftKeyDown Then
                    ' Shift+Left pans by 150 scale units. For example, a TScale of 2 moves
                    ' TStartingSample back by 300.
                    SavedVariable.TStartingSample += SavedVariable.TScale * -50 * 3
                Else
                    ' Inverts WaveOrder to find which slot sits on the selected row. J stays -1 if
                    ' no in-use slot is there, and SearchLeft receives that -1.
                    Dim I, J As Integer
                    J = -1
                    For I = 0 To 31
                        If Not SavedVariable.WaveInUse(I) Then Continue For
                        If SavedVariable.WaveOrder(I) = CurrentWaveline Then
                            J = I
                        End If
                    Next
                    SearchLeft(J)
                End If
            Case Key.Right
                If My.Computer.Keyboard.ShiftKeyDown Then
                    SavedVariable.TStartingSample += SavedVariable.TScale * 50 * 3
                Else
                    ' Same row-to-slot lookup as for Left, but the result is passed to
                    ' SearchRight.
                    Dim I, J As Integer
                    J = -1
                    For I = 0 To 31
                        If Not SavedVariable.WaveInUse(I) Then Continue For
                        If SavedVariable.WaveOrder(I) = CurrentWaveline Then
                            J = I
                        End If
                    Next
                    SearchRight(J)
                End If
            Case Key.Up
                RemoveHighlightWaveline(CurrentWaveline)
                ' Selection stops at row 0 and never goes negative.
                If CurrentWaveline > 0 Then CurrentWaveline -= 1
                HighlightWaveline(CurrentWaveline)
            Case Key.Down
                RemoveHighlightWaveline(CurrentWaveline)
                ' Counts the in-use slots to find the last row. With 5 in use the highest row is
                ' 4. With none in use the selection does not move.
                Dim I, J As Integer
                J = 0
                For I = 0 To 31
                    If SavedVariable.WaveInUse(I) Then J += 1
                Next
                If CurrentWaveline < J - 1 Then CurrentWaveline += 1
                HighlightWaveline(CurrentWaveline)
            ' Key.Enter has the same value as Key.Return, so this empty case leaves a Return press
            ' with only the focus move at the top of the handler.
            Case Key.Enter
            Case Key.Space
                ' Space acts exactly like a click on the capture button, passing Nothing for both
                ' arguments.
                Form1.Command22_Click(Nothing, Nothing)
            Case Key.Home
                Dim J As Long = 0
                ' Home centers the view on sample 0.
                CenterScreenAroundSample(J)
            Case Key.End
                ' End sets the start to 10^18, which fits in a Long; no bound is applied here.
                SavedVariable.TStartingSample = 1000000000000000000
            Case Key.PageUp
            Case Key.PageDown
            Case Key.Insert
                ' Insert takes the first free slot of the 32. If all are in use it beeps and
                ' exits, which also skips the redraw and focus move at the end.
                Dim I, J As Integer
                J = -1
                For I = 0 To 31
                    If Not SavedVariable.WaveInUse(I) Then
                        J = I
                        Exit For
                    End If
                Next
                If J = -1 Then
                    Beep()
                    Exit Sub
                End If
                ' Opens a gap below the selected row. With rows 0 to 3 and row 1 selected, rows 2
                ' and 3 become 3 and 4, and the new slot takes row 2.
                For I = 0 To 31
                    If Not SavedVariable.WaveInUse(I) Then Continue For
                    If SavedVariable.WaveOrder(I) > CurrentWaveline Then SavedVariable.WaveOrder(I) += 1
                Next
                SavedVariable.WaveOrder(J) = CurrentWaveline + 1
                ' The new waveline starts with BusType -1, no signals and blank name and label
                ' text. Arranging is raised before ArrangeScreen runs.
                SavedVariable.BusType(J) = -1
                SavedVariable.WaveInUse(J) = True
                SavedVariable.WaveSignals(J) = 0
                Arranging = True
                WaveNameControl(J).Text = ""
                WaveLabelControl(J).Content = ""
                ArrangeScreen()
            Case Key.Delete
                ' Answering No exits without redrawing.
                If MsgBox("Are you sure you want to delete this waveline on the screen?", MsgBoxStyle.YesNo) = vbNo Then
                    Exit Sub
                End If
                Dim I As Integer
                ' Frees the slot on the selected row and closes the gap. Deleting row 2 of rows 0
                ' to 4 frees that slot and turns rows 3 and 4 into 2 and 3. The freed slot's own
                ' row equals CurrentWaveline, so it is not decremented.
                For I = 0 To 31
                    If Not SavedVariable.WaveInUse(I) Then Continue For
                    If SavedVariable.WaveOrder(I) = CurrentWaveline Then SavedVariable.WaveInUse(I) = False
                    If SavedVariable.WaveOrder(I) > CurrentWaveline Then
                        SavedVariable.WaveOrder(I) -= 1
                    End If
                Next
                ArrangeScreen()
            Case Key.D1
                ' Keys 1 and 2 center the view on the two cursors, TXCursor and TOCursor.
                CenterScreenAroundSample(SavedVariable.TXCursor)
            Case Key.D2
                CenterScreenAroundSample(SavedVariable.TOCursor)
            Case Key.D3
            Case Key.D4
            Case Key.D5
            Case Key.D6
            Case Key.D7
            Case Key.D8
            Case Key.D9
            Case Key.D0
            Case Key.A
                ViewAll()
            Case Key.B
                ' Finds the slot on the selected row (-1 if none) and stores it in ChannelSettings
                ' before the settings dialog opens modally in the screen center.
                Dim I, J As Integer
                J = -1
                For I = 0 To 31
                    If Not SavedVariable.WaveInUse(I) Then Continue For
                    If SavedVariable.WaveOrder(I) = CurrentWaveline Then
                        J = I
                    End If
                Next
                ChangingChannel = J
                Dim A As New ChannelSettings
                A.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
                A.ShowDialog()
            Case Key.C
            Case Key.D
                ' Toggles the decoder area between hidden (width 0) and 225. A re-layout is needed
                ' because the width changes the screen arrangement.
                If SavedConfig.DecoderWidth = 0 Then
                    SavedConfig.DecoderWidth = 225
                Else
                    SavedConfig.DecoderWidth = 0
                End If
                ArrangeScreen()
            Case Key.E
            Case Key.F
            Case Key.G
            Case Key.H
            Case Key.I
                ZoomIn(Form1.PaintGrid.ActualWidth / 2, TimerScrollScaleValue)
            Case Key.J
            Case Key.K
            Case Key.L
            Case Key.M
            Case Key.N
            Case Key.O
                ZoomOut(Form1.PaintGrid.ActualWidth / 2, TimerScrollScaleValue)
            Case Key.P
            Case Key.Q
            Case Key.R
            Case Key.S
            Case Key.T
                ' T centers the view on the trigger sample.
                CenterScreenAroundSample(SavedVariable.TTrigger)
            Case Key.U
            Case Key.V
            Case Key.W
            Case Key.X
            Case Key.Y
            Case Key.Z
            Case Key.OemComma
            Case Key.OemPeriod
            Case Key.OemPipe
            Case Key.OemQuestion
            Case Key.OemSemicolon
            Case Key.OemQuotes
            Case Key.OemOpenBrackets
            Case Key.OemCloseBrackets
            Case Key.OemMinus
            Case Key.OemPlus
            Case Key.OemTilde

        End Select

        ' Runs after every key that reaches the Select, including unassigned ones: it redraws and
        ' returns focus. The Insert-full and Delete-declined paths exit before this.
        IgnoreNextMove = True
        DrawWaves()
        VelvovexMoveFocus()

    End Sub

    Private Sub Form1Window_Loaded1(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub

    Private Sub Form1Window_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        Dim X, Y As Double
        Dim Temp As Point = e.GetPosition(XWindow)
        Y = Temp.Y
        X = Temp.X

    End Sub


    Private Sub Form1Window_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        ' Layout runs on every size change, but drawing waits until ControlsInitialized is set.
        ArrangeScreen()
        If Not ControlsInitialized Then Exit Sub
        Dim WAIT As Integer = GetTickCount()
        DrawWaves()

    End Sub

#End Region

#Region "Manage Capture "

    Sub Command22_Click(sender As Object, e As RoutedEventArgs) Handles Command22.Click

        ClearNext = True 'On repeated data cases, make sure that the screen is cleared before processing.
        VelvovexMoveFocus()
        ' Demo mode shows a progress bar for about 500 ms, polled every 100 ms. At 250 ms elapsed
        ' the bar reads (250/500)*100 = 50. It then loads RXDemo.usbeerx from the application's
        ' startup folder in place of real hardware.
        If DemoMode Then
            Dim I, J As Integer
            Form1.Progress.Visibility = Visibility.Visible
            Form1.Progress.Value = 0
            Form1.Status.Content = "Loading Demo Configuration"
            J = GetTickCount()
            I = GetTickCount()
            Do While (I - J) < 500
                Form1.Progress.Value = ((I - J) / (500)) * 100
                I = GetTickCount()
                DelayMS(100)
            Loop
            Form1.Status.Content = "Loading Demo File"
            ReadData(System.Windows.Forms.Application.StartupPath + "\RXDemo.usbeerx")
            Form1.Progress.Visibility = Visibility.Hidden
            Form1.Status.Content = "Ready"
            ClearNext = True 'On repeated data cases, make sure that the screen is cleared before processing.
            DrawWaves()
        Else
            ' Resets the timeout and running flags, restores the Capture Many caption and stops
            ' Timer4 before Acquire_Click starts a single capture. Both capture buttons are
            ' re-enabled once Acquire_Click returns.
            Timeouted = False
            AcqRunning = False
            Command24.Content = "Capture Many"
            Acquire.Timer4.Enabled = False
            Form1.Progress.Visibility = Visibility.Visible
            Form1.Progress.Value = 0
            Acquire_Click()
            Form1.Command24.IsEnabled = True
            Form1.Command22.IsEnabled = True
        End If

    End Sub

    Private Sub SizeScroll_ManipulationCompleted(ByVal sender As Object, ByVal e As System.Windows.Input.ManipulationCompletedEventArgs) Handles SizeScroll.ManipulationCompleted

    End Sub

    Private Sub SizeScroll_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SizeScroll.MouseLeftButtonUp

    End Sub

    Private Sub SizeScroll_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SizeScroll.MouseUp

    End Sub

    Private Sub SizeScroll_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles SizeScroll.ValueChanged
        ' Slider events can fire while the markup is still loading; the guard skips them until
        ' ControlsInitialized is set.
        If Not ControlsInitialized Then Exit Sub
        SizePanelLabel.Content = Str(SizeAtSliderTick(SizeScroll.Value)) + "M samples"
        If SavedVariable.ExternalClockingOn Then
        Else
            ' Minimum time is size divided by rate. For example, 64 (M) at 100 (Msps) gives 0.64
            ' seconds. Str puts a leading space before positive numbers, so labels read like " 64M
            ' samples".
            TimeMenu.Content = "Minimum Capture Time: " + Str(SizeAtSliderTick(SizeScroll.Value) / RateAtSliderTick(SpeedScroll.Value)) + " seconds"
        End If
        SavedVariable.SizeScrollValue = SizeScroll.Value
        ' Only when FenvaVikType is 9 is the slider size turned into a sample count, multiplied by
        ' 1024*1024. A size of 8 gives 8,388,608.
        If SavedVariable.FenvaVikType = 9 Then
            SavedVariable.NumberOfSamplesToCapture = SizeAtSliderTick(SizeScroll.Value) * &H400 * &H400
        End If

        ' SizePanelLabel is written several times in this handler; the write in the compression
        ' block further down is the one that stays.
        If SavedVariable.CompressionOn Then
            SizePanelLabel.Content = Str(SizeAtSliderTick(SizeScroll.Value)) + "M edges"
        Else
            SizePanelLabel.Content = Str(SizeAtSliderTick(SizeScroll.Value)) + "M samples"
        End If
        ' Mirrors the clocking state into the menus and speed slider. With external clocking the
        ' rate is unknown, so the time label is blanked. SpeedScroll_ValueChanged repeats this
        ' block, and the two must stay matched.
        If SavedVariable.ExternalClockingOn Then
            Form1.ExternalClockingMenu.IsChecked = True
            Form1.InternalClockingMenu.IsChecked = False
            Form1.SpeedScroll.IsEnabled = False
            Form1.SpeedScroll.Visibility = Visibility.Hidden
            Form1.SpeedPanelLabel.Content = "External Clock"
            Form1.TimeMenu.Content = ""
        Else
            Form1.ExternalClockingMenu.IsChecked = False
            Form1.InternalClockingMenu.IsChecked = True
            Form1.SpeedScroll.IsEnabled = True
            Form1.SpeedPanelLabel.Content = Str(RateAtSliderTick(Form1.SpeedScroll.Value)) + "Msps"
            Form1.SpeedScroll.Visibility = Visibility.Visible
            Form1.TimeMenu.Content = "Minimum Capture Time: " + Str(SizeAtSliderTick(Form1.SizeScroll.Value) / RateAtSliderTick(Form1.SpeedScroll.Value)) + " seconds"
        End If
        If SavedVariable.CompressionOn Then
            Form1.CompressMenu.IsChecked = True
            Form1.CompressionOffMenu.IsChecked = False

            Form1.SizePanelLabel.Content = Str(SizeAtSliderTick(Form1.SizeScroll.Value)) + "M edges"
        Else
            Form1.CompressMenu.IsChecked = False
            Form1.CompressionOffMenu.IsChecked = True
            Form1.SizePanelLabel.Content = Str(SizeAtSliderTick(Form1.SizeScroll.Value)) + "M samples"
        End If

        ' Content is Object, so + between the two labels concatenates their text, for example "
        ' 64M samples@ 100Msps".
        Form1.CaptureSettings.Content = Form1.SizePanelLabel.Content + "@" + Form1.SpeedPanelLabel.Content
    End Sub


    Private Sub SpeedScroll_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles SpeedScroll.ValueChanged

        If Not ControlsInitialized Then Exit Sub
        SpeedPanelLabel.Content = Str(RateAtSliderTick(SpeedScroll.Value)) + "Msps"
        TimeMenu.Content = "Minimum Capture Time: " + Str(SizeAtSliderTick(SizeScroll.Value) / RateAtSliderTick(SpeedScroll.Value)) + " seconds"
        ' Rate_Renamed stores an index, not a rate. SampleRateGivenIndex turns that index back
        ' into samples per second.
        SavedVariable.Rate_Renamed = RateIndexAtSliderTick(SpeedScroll.Value)
        SavedVariable.SpeedScrollValue = SpeedScroll.Value
        'Must disable HF Reject is the sample rate is higher than 100 Msps.
        If SampleRateGivenIndex(SavedVariable.Rate_Renamed) > 100000000.0# Then
            ' Above 100 Msps both HF Reject menus are locked, the disabled choice is checked and
            ' HFReject is set to 0. At or below that rate the menus are only re-enabled, and their
            ' check state is left as it was.
            Form1.HFRejectMenu.IsEnabled = False
            Form1.HFRejectDisabledMenu.IsEnabled = False

            Form1.HFRejectMenu.IsChecked = False
            Form1.HFRejectDisabledMenu.IsChecked = True
            SavedVariable.HFReject = 0
        Else
            Form1.HFRejectMenu.IsEnabled = True
            Form1.HFRejectDisabledMenu.IsEnabled = True
        End If

        ' Same clocking and compression sync as in SizeScroll_ValueChanged.
        If SavedVariable.ExternalClockingOn Then
            Form1.ExternalClockingMenu.IsChecked = True
            Form1.InternalClockingMenu.IsChecked = False
            Form1.SpeedScroll.IsEnabled = False
            Form1.SpeedScroll.Visibility = Visibility.Hidden
            Form1.SpeedPanelLabel.Content = "External Clock"
            Form1.TimeMenu.Content = ""
        Else
            Form1.ExternalClockingMenu.IsChecked = False
            Form1.InternalClockingMenu.IsChecked = True
            Form1.SpeedScroll.IsEnabled = True
            Form1.SpeedPanelLabel.Content = Str(RateAtSliderTick(Form1.SpeedScroll.Value)) + "Msps"
            Form1.SpeedScroll.Visibility = Visibility.Visible
            Form1.TimeMenu.Content = "Minimum Capture Time: " + Str(SizeAtSliderTick(Form1.SizeScroll.Value) / RateAtSliderTick(Form1.SpeedScroll.Value)) + " seconds"
        End If
        If SavedVariable.CompressionOn Then
            Form1.CompressMenu.IsChecked = True
            Form1.CompressionOffMenu.IsChecked = False

            Form1.SizePanelLabel.Content = Str(SizeAtSliderTick(Form1.SizeScroll.Value)) + "M edges"
        Else
            Form1.CompressMenu.IsChecked = False
            Form1.CompressionOffMenu.IsChecked = True
            Form1.SizePanelLabel.Content = Str(SizeAtSliderTick(Form1.SizeScroll.Value)) + "M samples"
        End If

        Form1.CaptureSettings.Content = Form1.SizePanelLabel.Content + "@" + Form1.SpeedPanelLabel.Content

    End Sub
    Private Sub SpeedAndSampleMenu_Loaded(sender As Object, e As RoutedEventArgs) Handles SpeedAndSampleMenu.Loaded
        Dim Temp, Temp2 As Double

        ' Setting a slider to its current value raises no ValueChanged, so each slider is nudged
        ' up, down and back. This forces the handlers to fill in the labels. At Maximum the +1 is
        ' coerced away, but the -1 and the restore still raise events.
        Temp = Form1.SizeScroll.Value
        Temp2 = Form1.SpeedScroll.Value
        Form1.SizeScroll.Value = Form1.SizeScroll.Value + 1
        Form1.SizeScroll.Value = Form1.SizeScroll.Value - 1
        Form1.SizeScroll.Value = Temp

        Form1.SpeedScroll.Value = Form1.SpeedScroll.Value + 1
        Form1.SpeedScroll.Value = Form1.SpeedScroll.Value - 1
        Form1.SpeedScroll.Value = Temp2

    End Sub

#End Region

#Region "Draw Color Management "

    ''' <summary>
    ''' Each color menu stores the background as a drawing color and mirrors the check marks between
    ''' its pair of items. It then sets ClearNext so the next draw clears fully, and re-lays out and
    ''' redraws. The other three color handlers follow the same pattern.
    ''' </summary>
    Private Sub AnalogColorBlackMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnalogColorBlackMenu.Click
        SavedConfig.AnalogBackground = DrawingColorFromMediaColor(Colors.Black)
        AnalogColorBlackMenu.IsChecked = True
        AnalogColorWhiteMenu.IsChecked = False
        ClearNext = True
        ArrangeScreen()
        DrawWaves()

    End Sub

    Private Sub AnalogColorWhiteMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnalogColorWhiteMenu.Click
        SavedConfig.AnalogBackground = DrawingColorFromMediaColor(Colors.White)
        AnalogColorBlackMenu.IsChecked = False
        AnalogColorWhiteMenu.IsChecked = True
        ClearNext = True
        ArrangeScreen()
        DrawWaves()

    End Sub

    Private Sub DigitalColorBlackMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles DigitalColorBlackMenu.Click
        SavedConfig.DigitalBackground = DrawingColorFromMediaColor(Colors.Black)
        DigitalColorBlackMenu.IsChecked = True
        DigitalColorWhiteMenu.IsChecked = False
        ClearNext = True
        ArrangeScreen()
        DrawWaves()
    End Sub

    Private Sub DigitalColorWhiteMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles DigitalColorWhiteMenu.Click
        SavedConfig.DigitalBackground = DrawingColorFromMediaColor(Colors.White)
        DigitalColorBlackMenu.IsChecked = False
        DigitalColorWhiteMenu.IsChecked = True
        ClearNext = True
        ArrangeScreen()
        DrawWaves()

    End Sub

#End Region

#Region "Printing"

    Private Sub PrintMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PrintMenu.Click
        Dim CC As Object
        Dim C1 As Object

        Dim NewLevel As PrintTicket
        Dim NewOrientation As PageOrientation
        Dim XX As Object
        Dim Ret As Nullable(Of Boolean)

        ' Any error anywhere below, including partway through the copies, jumps to the end and is
        ' dropped silently.
        On Error GoTo DoneHere
        XX = True
        Ret = printDialog.ShowDialog()

        Ret = CBool(Ret)
        ' Print runs only when the dialog returns True.
        If Ret Then
            ' Prints once per requested copy, calling cmdPrintForm_Click separately with the
            ' ticket's orientation each time. A copy count of 3 gives three separate print calls.
            CC = printDialog.PrintTicket.CopyCount
            For C1 = 1 To CC
                NewLevel = printDialog.PrintTicket
                NewOrientation = NewLevel.PageOrientation


                cmdPrintForm_Click(NewOrientation)


                ' The orientation read before printing is written back to the ticket after each
                ' copy.
                NewLevel.PageOrientation = NewOrientation
            Next
        End If
DoneHere:

    End Sub

#End Region

End Class
