' Event handlers for the main window's zoom and pan knobs, capture menus, control panel expander,
' analog and digital signal generator controls, vertical scale fields and quick-setup grids.
' Nearly every handler follows one path: it writes the control's value into the shared
' SavedVariable settings, then calls a routine on Draw, RxControlPanel or Acquire that applies
' those settings to the display or the generator. Several handlers return early until
' ControlsInitialized or InitializedFlag is set, so change events raised before then leave the
' settings untouched. Redraws happen either directly through Draw.DrawWaves or through a per-frame
' rendering handler that repaints only when the starting sample or time scale has moved, or when
' DrawItStart asks for it.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.Win32

#End Region

Partial Public Class MainWindow
    Inherits Window

#Region " Knobs "

    ''' <summary>
    ''' Zoom knob handler. It stores the new sector, mirrors it onto the zoom scroll bar, then
    ''' rescales the time axis while keeping the sample under the middle of the paint grid in place.
    ''' Setting the bar's Value from code does not raise the WPF ScrollBar.Scroll event, so this
    ''' does not loop back through HScroll1_Scroll.
    ''' </summary>
    Private Sub Knob_Zoom1_ValueChanged(ByVal sector As Integer) Handles Knob_Zoom1.ValueChanged
        Static Skip As Object = 1
        Dim TempSample As Double

        Skip += 1

        ' CShort raises an overflow error for a sector outside the Short range.
        SavedVariable.KnobValue2 = CShort(sector)
        Globals.Form1.HScroll1.Value = sector 'move the scroll bar too

        ' The centre sample must be taken before SetHorizontalScale, while TScale still holds the
        ' old zoom. For example, with TStartingSample 1000, TScale 2 and a 400-wide grid, the
        ' centre is 1000 + 2 * 200 = 1400. Sample 1400 then stays centred at the new scale. Taken
        ' after the rescale, the view would jump.
        TempSample = SavedVariable.TStartingSample + SavedVariable.TScale * Globals.Form1.PaintGrid.ActualWidth / 2
        ' The scale is read back from the scroll bar, not from sector, so it uses the value after
        ' the bar has coerced it into its Minimum to Maximum range.
        Draw.SetHorizontalScale(CShort(Globals.Form1.HScroll1.Value))
        Draw.CenterScreenAroundSample(TempSample)
        Draw.DrawWaves()

    End Sub

    ''' <summary>
    ''' A step or drag of the zoom scroll bar turns the zoom knob to the bar's value, and the
    ''' knob's ValueChanged handler above rescales and redraws.
    ''' </summary>
    Private Sub HScroll1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.ScrollEventArgs) Handles HScroll1.Scroll
        ' CInt rounds the bar's Double value to the nearest sector, with halves going to the even
        ' number: 3.5 gives 4 and 2.5 gives 2.
        Globals.Form1.Knob_Zoom1.SetSector(CInt(Globals.Form1.HScroll1.Value))
    End Sub

    ''' <summary>
    ''' Pan knob handler. Value is a signed step count, and each step moves the view by three times
    ''' TScale samples. For example, with TScale 4 and Value -2 the shift is -24. TriggerOffset then
    ''' grows by 24 and the centre moves 24 samples earlier, so the two always move in opposite
    ''' directions.
    ''' </summary>
    Private Sub Knob_Pan1_ValueChanged(ByVal Value As Integer) Handles Knob_Pan1.ValueChanged

        Static Skip As Object = 1
        Skip += 1

        SavedVariable.TriggerOffset -= SavedVariable.TScale * Value * 3
        ' CLng rounds the new centre when TScale is fractional, so panning at fine zoom can land
        ' on a sample next to the exact target.
        Draw.CenterScreenAroundSample(CLng((SavedVariable.TCenterSample) + SavedVariable.TScale * Value * 3))
        Draw.DrawWaves()
    End Sub

    Private Sub Knob_Pan1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Knob_Pan1.Loaded

    End Sub

#End Region


    Private Sub Timestamp_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Timestamp.MouseMove

        Dim Position As Point
        Dim X As Double
        Dim Y As Double

        Position = e.GetPosition(XWindow)
        Y = Position.Y
        X = Position.X

    End Sub

    Private Sub TriggerColorMenu_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles TriggerColorMenu.MouseMove
    End Sub

    ''' <summary>
    ''' Per-frame redraw check. It has no Handles clause, so it runs only while code has attached it
    ''' with AddHandler to a rendering event. Its Static locals persist between frames and hold the
    ''' starting sample and scale last drawn. The -1 seeds make the first frame differ for any
    ''' non-negative sample or scale. VB Or evaluates all three tests on every frame.
    ''' </summary>
    Protected Sub CompositionTarget_Rendering(ByVal sender As Object, ByVal e As System.EventArgs)

        Static lasts As Long = -1
        Static lastScale As Double = -1
        Static laste As Integer = -1

        If SavedVariable.TStartingSample <> lasts Or SavedVariable.TScale <> lastScale Or DrawItStart Then
            ' DrawItStart is cleared before drawing, so a request raised during DrawWavesCore
            ' survives until the next frame. DrawIt stays True only for the length of the core
            ' draw.
            DrawItStart = False
            DrawIt = True
            Draw.DrawWavesCore()
            ' The last-seen values are recorded after the draw. Any change DrawWavesCore itself
            ' makes to the start sample or scale therefore does not cause another redraw on the
            ' next frame.
            lasts = SavedVariable.TStartingSample
            lastScale = SavedVariable.TScale
            DrawIt = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the capture settings window modally at screen centre. ShowDialog blocks this handler
    ''' until that window closes. TriggerSettingsMenu_Click does the same thing.
    ''' </summary>
    Private Sub Button2_Click_2(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TriggerButton.Click

        Dim Frm10 As New CaptureSettingsWindow
        Frm10.WindowStartupLocation = WindowStartupLocation.CenterScreen
        Frm10.ShowDialog()

    End Sub

    ''' <summary>
    ''' Turns compression on and re-lays out the screen so the display reflects it. The
    ''' ControlsInitialized guard keeps menu events raised during window setup from touching
    ''' settings or layout.
    ''' </summary>
    Private Sub CompressMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CompressMenu.Click
        If ControlsInitialized Then
            SavedVariable.CompressionOn = True
            Draw.ArrangeScreen()
        End If
    End Sub

    ''' <summary>
    ''' Switching to external clocking also forces SpeedScroll to 9 before ArrangeScreen runs, so
    ''' the new layout sees that speed setting.
    ''' </summary>
    Private Sub ExternalClockingMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExternalClockingMenu.Click
        If ControlsInitialized Then
            SavedVariable.ExternalClockingOn = True
            SpeedScroll.Value = 9
            Draw.ArrangeScreen()
        End If
    End Sub

    ''' <summary>
    ''' Turns compression back off, with the same initialization guard and re-layout as
    ''' CompressMenu_Click.
    ''' </summary>
    Private Sub CompressionOffMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CompressionOffMenu.Click
        If ControlsInitialized Then
            SavedVariable.CompressionOn = False
            Draw.ArrangeScreen()
        End If
    End Sub

    ''' <summary>
    ''' Returning to internal clocking clears only the flag and leaves SpeedScroll at whatever value
    ''' it holds.
    ''' </summary>
    Private Sub InternalClockingMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles InternalClockingMenu.Click
        If ControlsInitialized Then
            SavedVariable.ExternalClockingOn = False
            Draw.ArrangeScreen()
        End If
    End Sub


    ''' <summary>
    ''' Each High, Low, SigGen, Trigger_Out and PWM handler does the same two steps. First it copies
    ''' the whole digital generator panel into the globals, then it reconfigures the generator from
    ''' them. The copy must come first so the setup sees the state just clicked. None of these
    ''' handlers check ControlsInitialized.
    ''' </summary>
    Private Sub High0_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High0.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High1.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High2.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High3.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High4.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High5.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High6.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub High7_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles High7.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    ''' <summary>
    ''' Low-level buttons use the same copy-then-setup pair as the High buttons, reading the full
    ''' panel, not just the clicked channel.
    ''' </summary>
    Private Sub Low0_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low0.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low1.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low2.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low3.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low4.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low5.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low6.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub Low7_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Low7.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    ''' <summary>
    ''' SigGen toggles for each channel likewise re-read the entire digital panel before
    ''' reconfiguring.
    ''' </summary>
    Private Sub SigGen0_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen0.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen1.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen2.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen3.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen4.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen5.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen6.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub SigGen7_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGen7.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    ''' <summary>
    ''' Trigger output toggles go through the same whole-panel copy and generator setup.
    ''' </summary>
    Private Sub Trigger_Out0_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out0.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out1.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out2.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out3.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out4.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out5.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out6.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub
    Private Sub Trigger_Out7_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Trigger_Out7.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    ''' <summary>
    ''' Only PWM0, PWM6 and PWM7 have click handlers here, and each follows the same copy-then-setup
    ''' pair.
    ''' </summary>
    Private Sub PWM0_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM0.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub PWM6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM6.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    Private Sub PWM7_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM7.Click
        RxControlPanel.CopyDigitalSigGenGUIToGlobals()
        RxControlPanel.SetupSigGenDigital()
    End Sub

    ''' <summary>
    ''' Every move of the threshold slider is passed to the acquisition layer as a Single. This
    ''' slider has no initialization check, unlike the analog generator sliders.
    ''' </summary>
    Private Sub DACSlider2_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DACSlider2.ValueChanged
        Acquire.SetLogicThreshold(CSng(DACSlider2.Value))
    End Sub

    ''' <summary>
    ''' Collapsing only records the state and sets JustExpanded. Re-layout waits for LayoutUpdated,
    ''' because the expander's new size is known only after WPF has finished a layout pass.
    ''' </summary>
    Private Sub USBeeRXExpander_Collapsed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles USBeeRXExpander.Collapsed
        JustExpanded = True
        SavedVariable.USBeeRXControlPanelExpanded = False

    End Sub

    ''' <summary>
    ''' Expanding mirrors the collapse handler: it saves the state and raises JustExpanded for the
    ''' LayoutUpdated handler.
    ''' </summary>
    Private Sub USBeeRXExpander_Expanded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles USBeeRXExpander.Expanded
        JustExpanded = True
        SavedVariable.USBeeRXControlPanelExpanded = True
    End Sub

    ''' <summary>
    ''' LayoutUpdated fires on many layout passes. The JustExpanded gate limits the arrange and
    ''' redraw to one pass after each expand or collapse. If controls are not yet initialized,
    ''' JustExpanded stays True, so the first layout pass after initialization still performs the
    ''' arrange.
    ''' </summary>
    Private Sub USBeeRXExpander_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles USBeeRXExpander.LayoutUpdated

        If JustExpanded = False Then Exit Sub
        If ControlsInitialized = False Then Exit Sub

        Draw.ArrangeScreen()
        Draw.DrawWaves()
        ' Clearing the flag last means a LayoutUpdated raised by ArrangeScreen itself is skipped
        ' rather than repeated.
        JustExpanded = False

    End Sub

#Region " Build Analog Generator Menu "

    ''' <summary>
    ''' The frequency slider is logarithmic, with frequency equal to 10 raised to the slider value.
    ''' A value of 3 gives 1000 and 2.5 gives about 316.2. The value is read late-bound from sender
    ''' into an Object.
    ''' </summary>
    Private Sub AFreqSlider_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles AFreqSlider.ValueChanged

        Dim dummy As Object

        If ControlsInitialized = False Then Exit Sub 'Check first 

        dummy = sender.value
        SavedVariable.AGenFrequency = CSng(10 ^ CDbl(dummy))
        RxControlPanel.SetupSigGenAnalog()

    End Sub

    ''' <summary>
    ''' Each click flips the generator between on and off, then pushes the whole analog setup again.
    ''' </summary>
    Private Sub AnalogGenerateButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnalogGenerateButton.Click
        If ControlsInitialized = False Then Exit Sub 'Check first 
        SavedVariable.AnalogGeneratorOn = Not SavedVariable.AnalogGeneratorOn
        RxControlPanel.SetupSigGenAnalog()
    End Sub

    ''' <summary>
    ''' Stores the upper voltage from the slider and re-applies the analog generator settings.
    ''' </summary>
    Private Sub AMaxSlider_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles AMaxSlider.ValueChanged

        If ControlsInitialized = False Then Exit Sub 'Check first 

        SavedVariable.AGenMaxVolts = CSng(Globals.Form1.AMaxSlider.Value)
        RxControlPanel.SetupSigGenAnalog()
    End Sub

    ''' <summary>
    ''' Stores the lower voltage in the same way. This code does not compare it against the upper
    ''' voltage.
    ''' </summary>
    Private Sub AMinSlider_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles AMinSlider.ValueChanged

        If ControlsInitialized = False Then Exit Sub 'Check first 
        SavedVariable.AGenMinVolts = CSng(Globals.Form1.AMinSlider.Value)
        RxControlPanel.SetupSigGenAnalog()
    End Sub

#End Region

    Private Sub TriggerSettingsMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TriggerSettingsMenu.Click

        Dim Frm10 As New CaptureSettingsWindow
        Frm10.WindowStartupLocation = WindowStartupLocation.CenterScreen
        Frm10.ShowDialog()

    End Sub

#Region " QuickSetups "

    ''' <summary>
    ''' Each quick-setup grid cell runs one preset routine on mouse down; the mapping from cell to
    ''' routine is fixed here.
    ''' </summary>
    Private Sub Digital16Row0Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital16Row0Grid.MouseDown
        Quick16D()
    End Sub

    Private Sub Digital8Row0Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital8Row0Grid.MouseDown
        Quick8D()
    End Sub

    Private Sub Digital0Row1Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital0Row1Grid.MouseDown
        Quick1A()
    End Sub

    Private Sub Digital16Row1Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital16Row1Grid.MouseDown
        Quick16D1A()
    End Sub

    Private Sub Digital8Row1Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital8Row1Grid.MouseDown
        Quick8D1A()
    End Sub

    Private Sub Digital0Row2Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital0Row2Grid.MouseDown
        Quick2A()
    End Sub

    Private Sub Digital16Row2Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital16Row2Grid.MouseDown
        Quick16D2A()
    End Sub

    Private Sub Digital8Row2Grid_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Digital8Row2Grid.MouseDown
        Quick8D2A()
    End Sub

#End Region

    ''' <summary>
    ''' Rescales the view to the full capture, then redraws at once instead of waiting for the
    ''' rendering check.
    ''' </summary>
    Private Sub ViewAllButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ViewAllButton.Click
        Draw.ViewAll()
        Draw.DrawWaves()

    End Sub

#Region " Digital Generator "

    ''' <summary>
    ''' Each duty slider writes its own index (0 to 7) in DGenPWMDuty, echoes the value in its text
    ''' box and reconfigures the generator. Str puts a leading space before non-negative numbers and
    ''' always uses a period as the decimal point, so 50 shows as " 50".
    ''' </summary>
    Private Sub DutySlider0_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider0.ValueChanged

        SavedVariable.DGenPWMDuty(0) = CSng(sender.value)
        Duty0.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    ''' <summary>
    ''' Same pattern as slider 0, but for channel index 1.
    ''' </summary>
    Private Sub DutySlider1_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider1.ValueChanged

        SavedVariable.DGenPWMDuty(1) = CSng(sender.value)
        Duty1.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub DutySlider2_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider2.ValueChanged

        SavedVariable.DGenPWMDuty(2) = CSng(sender.value)
        Duty2.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub DutySlider3_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider3.ValueChanged

        SavedVariable.DGenPWMDuty(3) = CSng(sender.value)
        Duty3.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub DutySlider4_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider4.ValueChanged

        SavedVariable.DGenPWMDuty(4) = CSng(sender.value)
        Duty4.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub DutySlider5_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider5.ValueChanged

        SavedVariable.DGenPWMDuty(5) = CSng(sender.value)
        Duty5.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub DutySlider6_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider6.ValueChanged

        SavedVariable.DGenPWMDuty(6) = CSng(sender.value)
        Duty6.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub DutySlider7_QueryContinueDrag(ByVal sender As System.Object, ByVal e As System.Windows.QueryContinueDragEventArgs) Handles DutySlider7.QueryContinueDrag

    End Sub

    ''' <summary>
    ''' Channel 7 duty follows the same store, echo and setup steps as the other duty sliders.
    ''' </summary>
    Private Sub DutySlider7_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DutySlider7.ValueChanged

        SavedVariable.DGenPWMDuty(7) = CSng(sender.value)
        Duty7.Text = Str((sender.value))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    ''' <summary>
    ''' Val reads only the leading number in the text: "1000Hz" gives 1000, and empty or non-numeric
    ''' text gives 0. The handler runs on every keystroke, so typing 250 pushes 2, then 25, then 250
    ''' to the generator.
    ''' </summary>
    Private Sub Freq0_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq0.TextChanged

        SavedVariable.DGenPWMFreq(0) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    ''' <summary>
    ''' Same parsing and per-keystroke reconfiguration as Freq0, for channel index 1.
    ''' </summary>
    Private Sub Freq1_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq1.TextChanged

        SavedVariable.DGenPWMFreq(1) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub Freq2_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq2.TextChanged

        SavedVariable.DGenPWMFreq(2) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub Freq3_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq3.TextChanged

        SavedVariable.DGenPWMFreq(3) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub Freq4_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq4.TextChanged

        SavedVariable.DGenPWMFreq(4) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub Freq5_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq5.TextChanged

        SavedVariable.DGenPWMFreq(5) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub Freq6_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq6.TextChanged

        SavedVariable.DGenPWMFreq(6) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub

    Private Sub Freq7_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Freq7.TextChanged

        SavedVariable.DGenPWMFreq(7) = CSng(Val(sender.text))
        RxControlPanel.SetupSigGenDigital()

    End Sub


#End Region

#Region " Vertical Controls "

    ''' <summary>
    ''' The vertical scale fields are guarded by InitializedFlag, not ControlsInitialized. Text is
    ''' parsed with Val as in the frequency boxes, so an unparsable offset becomes 0 before
    ''' SetScales re-applies the scales.
    ''' </summary>
    Private Sub CH1Offset_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CH1Offset.TextChanged

        If InitializedFlag = False Then Exit Sub

        SavedVariable.CH1ScaleOffset = CSng(Val(Globals.Form1.CH1Offset.Text))
        RxControlPanel.SetScales()

    End Sub

    ''' <summary>
    ''' A scale slope parsed as 0 from empty or non-numeric text is stored as 0.
    ''' </summary>
    Private Sub CH1Scale_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CH1Scale.TextChanged

        If InitializedFlag = False Then Exit Sub

        SavedVariable.CH1ScaleSlope = CSng(Val(Globals.Form1.CH1Scale.Text))
        RxControlPanel.SetScales()
    End Sub

    ''' <summary>
    ''' Units text is stored exactly as typed, with no parsing.
    ''' </summary>
    Private Sub CH1Units_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CH1Units.TextChanged

        If InitializedFlag = False Then Exit Sub

        SavedVariable.CH1Units = Globals.Form1.CH1Units.Text
        RxControlPanel.SetScales()
    End Sub

    Private Sub CH2Offset_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CH2Offset.TextChanged

        If InitializedFlag = False Then Exit Sub

        SavedVariable.CH2ScaleOffset = CSng(Val(Globals.Form1.CH2Offset.Text))
        RxControlPanel.SetScales()

    End Sub

    Private Sub CH2Scale_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CH2Scale.TextChanged

        If InitializedFlag = False Then Exit Sub

        SavedVariable.CH2ScaleSlope = CSng(Val(Globals.Form1.CH2Scale.Text))
        RxControlPanel.SetScales()
    End Sub

    Private Sub CH2Units_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CH2Units.TextChanged

        If InitializedFlag = False Then Exit Sub

        SavedVariable.CH2Units = Globals.Form1.CH2Units.Text
        RxControlPanel.SetScales()
    End Sub

    ''' <summary>
    ''' The probe buttons set a fixed multiplier of 1 or 10 and re-apply the scales. They have no
    ''' initialization guard.
    ''' </summary>
    Private Sub CH2X1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CH2X1.Click
        SavedVariable.CH2ProbeX = 1
        RxControlPanel.SetScales()
    End Sub

    Private Sub CH2X10_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CH2X10.Click
        SavedVariable.CH2ProbeX = 10
        RxControlPanel.SetScales()
    End Sub

    Private Sub CH1X1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CH1X1.Click
        SavedVariable.CH1ProbeX = 1
        RxControlPanel.SetScales()
    End Sub

    Private Sub CH1X10_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CH1X10.Click
        SavedVariable.CH1ProbeX = 10
        RxControlPanel.SetScales()
    End Sub

#End Region

#Region " Analog Gen "

    ''' <summary>
    ''' Each wave-shape button stores a fixed type code: DC 4, sine 0, square 1, ramp 2 and triangle
    ''' 3. The handlers use Click, not Checked, so clicking the button already selected sends the
    ''' same setup again.
    ''' </summary>
    Private Sub DCRadioButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DCRadioButton.Click
        SavedVariable.AnalogWaveType = 4
        RxControlPanel.SetupSigGenAnalog()
    End Sub

    Private Sub SineRadioButton1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SineRadioButton1.Click
        SavedVariable.AnalogWaveType = 0
        RxControlPanel.SetupSigGenAnalog()
    End Sub

    Private Sub TriangleRadioButton1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TriangleRadioButton1.Click
        SavedVariable.AnalogWaveType = 3
        RxControlPanel.SetupSigGenAnalog()
    End Sub

    Private Sub SquareRadioButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SquareRadioButton.Click
        SavedVariable.AnalogWaveType = 1
        RxControlPanel.SetupSigGenAnalog()
    End Sub

    Private Sub RampRadioButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RampRadioButton.Click
        SavedVariable.AnalogWaveType = 2
        RxControlPanel.SetupSigGenAnalog()
    End Sub


#End Region

End Class
