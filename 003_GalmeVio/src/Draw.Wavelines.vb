' Handles oscilloscope and spectrum knob and slider events, waveline editing, marker clicks and a
' zoom-to-fit routine, all by reading and writing fields of SavedVariable and then redrawing.
' Handlers that receive a control as sender find its waveline by scanning the 32 per-slot control
' arrays. Knob handlers instead pick the first slot whose BusType is 100, which they redraw with
' DrawOScope, or 300, which they redraw with DrawSpectrum. Volts-per-division changes go through
' fixed 13-step tables from 5 down to 0.1, and ScopeVoltsPerDivToSector maps a value back to its
' knob sector. Each slot keeps a display position in WaveOrder, so inserting or deleting shifts
' every in-use order above the change by one, and the Arranging flag makes several handlers return
' early while the screen is rebuilt.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Security
Imports FenvaVikRXControlAssembly

Partial Module Draw


    ' called when the CH2V VoltsPerDiv knob is turned on the oscilloscope
    Public Sub Knob_CH2VoltsPerDivScroll_ValueChanged(ByVal sector As Integer)

        ' Sets channel 2 volts per division from a knob sector of -6 to 6 and compensates
        ' CH2LeftPosition for the move. y1 and y2 are the pixel Utils.PixelGivenVolts gives for 0
        ' with channel argument 2, taken before and after the change. The pixel difference, times
        ' VoltsPerPixel and 100, is subtracted from the position. A sector outside -6 to 6 leaves
        ' the scale as it was, so y2 equals y1 and the position does not move.
        Dim y1 As Integer
        Dim y2 As Integer
        Dim delta As Integer
        Dim i1 As Integer
        Dim WaveIndex As Integer

        ' The first waveline whose BusType is 100 is the one redrawn. If
        ' none matches, WaveIndex stays 0.
        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 100 Then
                WaveIndex = i1
                Exit For
            End If
        Next

        ' get old pixel number
        y1 = Utils.PixelGivenVolts(0, 2, WaveGraphControl(WaveIndex).ActualHeight, SavedVariable.NumberOfDiv)

        ' y1 is read above, before this check, and the scale change below must also come after it,
        ' or delta would always be zero.
        If Arranging Then Exit Sub

        ' ************ vertical scale ********

        If sector = 6 Then
            ' Sector 6 is the coarsest step and each lower sector takes the next smaller value,
            ' down to 0.1 at sector -6; for example, sector 2 gives 1.5.
            SavedVariable.ScopeVoltsPerDiv2 = 5.0F
        End If
        If sector = 5 Then
            SavedVariable.ScopeVoltsPerDiv2 = 4.0F
        End If

        If sector = 4 Then
            SavedVariable.ScopeVoltsPerDiv2 = 3.0F
        End If

        If sector = 3 Then
            SavedVariable.ScopeVoltsPerDiv2 = 2.0F
        End If

        If sector = 2 Then
            SavedVariable.ScopeVoltsPerDiv2 = 1.5F
        End If

        If sector = 1 Then
            SavedVariable.ScopeVoltsPerDiv2 = 1.0F
        End If

        If sector = 0 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.75F
        End If

        If sector = -1 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.5F
        End If

        If sector = -2 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.4F
        End If

        If sector = -3 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.3F
        End If

        If sector = -4 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.2F
        End If

        If sector = -5 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.15F
        End If

        If sector = -6 Then
            SavedVariable.ScopeVoltsPerDiv2 = 0.1F
        End If

        y2 = Utils.PixelGivenVolts(0, 2, WaveGraphControl(WaveIndex).ActualHeight, SavedVariable.NumberOfDiv)

        ' Example: if the pixel moves from 200 to 260, delta is 60 and CH2LeftPosition drops by 60
        ' * VoltsPerPixel * 100.
        delta = y2 - y1
        SavedVariable.CH2LeftPosition -= delta * SavedVariable.VoltsPerPixel * 100

        ' Only the scope waveline is cleared and redrawn here, not the whole screen.
        DrawJustOScope(WaveIndex)
    End Sub
  
    ' called when the CH1V offset knob is turned on the oscilloscope
    Public Sub Knob_CH1OffsetScroll_ValueChanged(ByVal Delta As Integer)

        ' Moves channel 1 by subtracting the knob delta directly from CH1LeftPosition, so a
        ' positive delta lowers the position value; nothing happens while Arranging is set.
        Dim WaveIndex As Integer
        Dim i1 As Integer
        If Arranging Then Exit Sub
        SavedVariable.CH1LeftPosition -= Delta
        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 100 Then
                WaveIndex = i1
                Exit For
            End If
        Next
        DrawJustOScope(WaveIndex)
    End Sub

    ' called when the CH2V offset knob is turned on the oscilloscope
    Public Sub Knob_CH2OffsetScroll_ValueChanged(ByVal Delta As Integer)
        ' Same as the channel 1 offset handler, but on CH2LeftPosition; this handler does not test
        ' Arranging.
        Dim WaveIndex As Integer
        Dim i1 As Integer

        SavedVariable.CH2LeftPosition -= Delta

        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 100 Then
                WaveIndex = i1
                Exit For
            End If
        Next

        DrawJustOScope(WaveIndex)


    End Sub
    ''' <summary>
    ''' Shifts the spectrum waveline's vertical offset by Delta divided by its current vertical
    ''' scale. Example: Delta 10 with SpectrumAnalyzerVScale 0.5 lowers the offset by 20, and at
    ''' scale 2 it lowers it by 5.
    ''' </summary>
    Public Sub WaveOffsetSpectrumKnob_ValueChanged(ByVal Delta As Integer)
        ' find the FFT waveform
        Dim WaveIndex As Integer
        Dim i1 As Integer

        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 300 Then
                WaveIndex = i1
                Exit For
            End If
        Next

        SavedVariable.SpectrumAnalyzerVOffset(WaveIndex) -= Delta / SavedVariable.SpectrumAnalyzerVScale(WaveIndex)

        ' Channel 1 is drawn as (True, False) and any other channel value as (False, True); the
        ' same choice recurs in the other spectrum handlers.
        If SavedVariable.SpectrumAnalyzerChannel(WaveIndex) = 1 Then
            DrawSpectrum(WaveIndex, True, False)
        Else
            DrawSpectrum(WaveIndex, False, True)
        End If


    End Sub

    ''' <summary>
    ''' Fits the spectrum waveline vertically to its data. It draws once before reading the buffer,
    ''' finds the minimum and maximum of the first GraphLength samples, sets the scale and offset
    ''' from them, then draws again with the new values.
    ''' </summary>
    Public Sub DoAutoSpectrum(ByVal Index As Integer)
        Dim sample As Single
        Dim smax As Double
        Dim smin As Double
        Dim i As Integer

        ' first make sure that the data is visible
        If SavedVariable.SpectrumAnalyzerChannel(Index) = 1 Then
            DrawSpectrum(Index, True, False)
        Else
            DrawSpectrum(Index, False, True)
        End If
      
        ' max and min
        smin = 1000000000
        ' The start values are far outside the range, so the first sample replaces both.
        smax = -1000000000

        For i = 0 To GraphLength - 1
            sample = SavedVariable.SpectrumOutputBuffer(Index, i)
            If sample < smin Then smin = sample
            If sample > smax Then smax = sample
        Next i

        ' The scale maps the data range onto 90 percent of the graph height, and the offset is the
        ' midpoint. Example: height 400, smax 60 and smin -20 give a scale of 400 / 80 * 0.9 = 4.5
        ' and an offset of 20.
        SavedVariable.SpectrumAnalyzerVScale(Index) = (WaveGraphControl(Index).ActualHeight / (smax - smin)) * 0.9
        SavedVariable.SpectrumAnalyzerVOffset(Index) = (smax + smin) / 2


        If SavedVariable.SpectrumAnalyzerChannel(Index) = 1 Then
            DrawSpectrum(Index, True, False)
        Else
            DrawSpectrum(Index, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Finds which slot's Auto button was clicked. The loop has no Exit For, so the last match
    ''' wins, and a sender that matches no button leaves slot 0; the other button handlers below
    ''' work the same way.
    ''' </summary>
    Public Sub SpectrumAuto_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim WaveIndex As Integer
        Dim i1 As Integer

        For i1 = 0 To 31
            If sender Is WaveSpectrumAuto(i1) Then
                WaveIndex = i1
            End If
        Next i1

        DoAutoSpectrum(WaveIndex)

    End Sub
    Public Sub SpectrumNormal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim WaveIndex As Integer
        Dim i1 As Integer
        For i1 = 0 To 31
            If sender Is WaveSpectrumNormal(i1) Then
                WaveIndex = i1
            End If
        Next i1

        ' Normal mode turns both peak hold and averaging off. ResetSpectrumAveraging runs on every
        ' mode change, before the full redraw.
        SavedVariable.SpectrumMaxOn(WaveIndex) = False
        SavedVariable.SpectrumAverageOn(WaveIndex) = False
        ResetSpectrumAveraging()
        DrawWaves()
    End Sub
    Public Sub SpectrumPeak_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim WaveIndex As Integer
        Dim i1 As Integer
        For i1 = 0 To 31
            If sender Is WaveSpectrumPeak(i1) Then
                WaveIndex = i1
            End If
        Next i1


        ' Peak mode sets SpectrumMaxOn and clears averaging, so none of these three mode handlers
        ' ever leaves both flags set.
        SavedVariable.SpectrumMaxOn(WaveIndex) = True
        SavedVariable.SpectrumAverageOn(WaveIndex) = False
        ResetSpectrumAveraging()

        DrawWaves()


    End Sub

    Public Sub SpectrumAverage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim WaveIndex As Integer
        Dim i1 As Integer
        For i1 = 0 To 31
            If sender Is WaveSpectrumAverage(i1) Then
                WaveIndex = i1
            End If
        Next i1


        ' Average mode is the reverse of peak mode: averaging on and peak hold off.
        SavedVariable.SpectrumMaxOn(WaveIndex) = False
        SavedVariable.SpectrumAverageOn(WaveIndex) = True
        ResetSpectrumAveraging()

        DrawWaves()
    End Sub
    Public Sub SpectrumdB_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim WaveIndex As Integer
        Dim i1 As Integer
        For i1 = 0 To 31
            If sender Is WaveSpectrumdB(i1) Then
                WaveIndex = i1
            End If
        Next i1


        ' After the dB flag changes, DoAutoSpectrum redraws and recomputes scale and offset from
        ' the new buffer values instead of keeping the previous ones.
        SavedVariable.SpectrumAnalyzerdBOn(WaveIndex) = True
        ResetSpectrumAveraging()
        DoAutoSpectrum(WaveIndex)
    End Sub
    Public Sub SpectrumVolts_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim WaveIndex As Integer
        Dim i1 As Integer
        For i1 = 0 To 31
            If sender Is WaveSpectrumVolts(i1) Then
                WaveIndex = i1
            End If
        Next i1


        ' Same as the dB handler, with the flag cleared.
        SavedVariable.SpectrumAnalyzerdBOn(WaveIndex) = False
        ResetSpectrumAveraging()
        DoAutoSpectrum(WaveIndex)
    End Sub

    ' called when the spectrum analyzer vertical scale knob is turned
    Public Sub WaveScaleSpectrumKnob_ValueChanged(ByVal Delta As Integer)
        ' find the spectrum analzyer waveform
        Dim WaveIndex As Integer
        ' Sets the spectrum vertical scale to 2 to the power -Delta. This is an absolute setting,
        ' not a step, and it replaces any scale DoAutoSpectrum computed: Delta 3 gives 0.125,
        ' Delta 0 gives 1 and Delta -2 gives 4.
        Dim i1 As Integer
        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 300 Then
                WaveIndex = i1
                Exit For
            End If
        Next

        ' vertical scale
        SavedVariable.SpectrumAnalyzerVScale(WaveIndex) = (2) ^ -Delta
        If SavedVariable.SpectrumAnalyzerChannel(WaveIndex) = 1 Then
            DrawSpectrum(WaveIndex, True, False)
        Else
            DrawSpectrum(WaveIndex, False, True)
        End If

    End Sub

    ' called when the CH1V VoltsPerDiv knob is turned on the oscilloscope
    Public Sub Knob_CH1VoltsPerDivScroll_ValueChanged(ByVal sector As Integer)

        ' Channel 1 twin of the channel 2 knob handler. It uses the same sector table and the same
        ' compensation, applied to ScopeVoltsPerDiv1 and CH1LeftPosition with channel argument 1.
        Dim y1 As Integer
        Dim y2 As Integer
        Dim delta As Integer
        Dim i1 As Integer
        Dim WaveIndex As Integer

        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 100 Then
                WaveIndex = i1
                Exit For
            End If
        Next
        y1 = Utils.PixelGivenVolts(0, 1, WaveGraphControl(WaveIndex).ActualHeight, SavedVariable.NumberOfDiv)

        ' As in the channel 2 handler, y1 has to be read before the scale changes below.
        If Arranging Then Exit Sub

        If sector = 6 Then
            SavedVariable.ScopeVoltsPerDiv1 = 5.0F
        End If
        If sector = 5 Then
            SavedVariable.ScopeVoltsPerDiv1 = 4.0F
        End If

        If sector = 4 Then
            SavedVariable.ScopeVoltsPerDiv1 = 3.0F
        End If

        If sector = 3 Then
            SavedVariable.ScopeVoltsPerDiv1 = 2.0F
        End If

        If sector = 2 Then
            SavedVariable.ScopeVoltsPerDiv1 = 1.5F
        End If

        If sector = 1 Then
            SavedVariable.ScopeVoltsPerDiv1 = 1.0F
        End If

        If sector = 0 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.75F
        End If

        If sector = -1 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.5F
        End If

        If sector = -2 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.4F
        End If

        If sector = -3 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.3F
        End If

        If sector = -4 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.2F
        End If

        If sector = -5 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.15F
        End If

        If sector = -6 Then
            SavedVariable.ScopeVoltsPerDiv1 = 0.1F
        End If

        y2 = Utils.PixelGivenVolts(0, 1, WaveGraphControl(WaveIndex).ActualHeight, SavedVariable.NumberOfDiv)

        delta = y2 - y1
        SavedVariable.CH1LeftPosition -= delta * SavedVariable.VoltsPerPixel * 100

        DrawJustOScope(WaveIndex)


    End Sub

    ''' <summary>
    ''' Clears the waveline's canvas so repeated redraws do not pile up elements, then draws only
    ''' the channels set in WaveSignals. Bit value 1 draws channel 1, bit value 2 draws channel 2,
    ''' and a value of 3 draws both. Option Strict Off turns the And result into a Boolean, where
    ''' nonzero is True. DrawTheCoolStuffonOScope runs after the traces.
    ''' </summary>
    Public Sub DrawJustOScope(ByVal tWave As Integer)
        WaveGraphControl(tWave).Children.Clear()
        If SavedVariable.WaveSignals(tWave) And 1 Then
            DrawOScope(tWave, 1, Nothing)
        End If
        If SavedVariable.WaveSignals(tWave) And 2 Then
            DrawOScope(tWave, 2, Nothing)
        End If

        DrawTheCoolStuffonOScope()
    End Sub


    ''' <summary>
    ''' Slider form of the volts-per-division tables. Slider value 0 is 5 and 12 is 0.1, the reverse
    ''' direction of the knob sectors, so value = 6 - sector; for example, value 4 and sector 2 both
    ''' give 1.5.
    ''' </summary>
    Public Sub VoltsPerDivScroll_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' called when the sliders are dragged on the oscilloscope or on the FFT


        Dim i1 As Integer
        Dim Signal As Integer
        Dim tWave As Object

        If Arranging Then Exit Sub
        For i1 = 0 To 31
            If sender Is WaveVoltsPerDivControl(i1) Then
                ' found it
                Signal = SavedVariable.WaveSignals(i1)
                tWave = i1
            End If
        Next

        ' Bit 1 of ActiveAnalogChannel is tested first, so when both bits are set only channel 1
        ' changes. NewValue is a Double compared for equality, so a value that is not exactly one
        ' of 0 to 12 changes nothing.
        If ActiveAnalogChannel And 1 Then
            ' changing scope channel 1
            ' volts per div
            If e.NewValue = 0 Then
                SavedVariable.ScopeVoltsPerDiv1 = 5.0F
            End If

            If e.NewValue = 1 Then
                SavedVariable.ScopeVoltsPerDiv1 = 4.0F
            End If

            If e.NewValue = 2 Then
                SavedVariable.ScopeVoltsPerDiv1 = 3.0F
            End If

            If e.NewValue = 3 Then
                SavedVariable.ScopeVoltsPerDiv1 = 2.0F
            End If

            If e.NewValue = 4 Then
                SavedVariable.ScopeVoltsPerDiv1 = 1.5F
            End If

            If e.NewValue = 5 Then
                SavedVariable.ScopeVoltsPerDiv1 = 1.0F
            End If

            If e.NewValue = 6 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.75F
            End If

            If e.NewValue = 7 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.5F
            End If

            If e.NewValue = 8 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.4F
            End If

            If e.NewValue = 9 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.3F
            End If

            If e.NewValue = 10 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.2F
            End If

            If e.NewValue = 11 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.15F
            End If

            If e.NewValue = 12 Then
                SavedVariable.ScopeVoltsPerDiv1 = 0.1F
            End If

        ElseIf ActiveAnalogChannel And 2 Then
            ' changing scope channel 2
            ' volts per div
            If e.NewValue = 0 Then
                SavedVariable.ScopeVoltsPerDiv2 = 5.0F
            End If

            If e.NewValue = 1 Then
                SavedVariable.ScopeVoltsPerDiv2 = 4.0F
            End If

            If e.NewValue = 2 Then
                SavedVariable.ScopeVoltsPerDiv2 = 3.0F
            End If

            If e.NewValue = 3 Then
                SavedVariable.ScopeVoltsPerDiv2 = 2.0F
            End If

            If e.NewValue = 4 Then
                SavedVariable.ScopeVoltsPerDiv2 = 1.5F
            End If

            If e.NewValue = 5 Then
                SavedVariable.ScopeVoltsPerDiv2 = 1.0F
            End If

            If e.NewValue = 6 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.75F
            End If

            If e.NewValue = 7 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.5F
            End If

            If e.NewValue = 8 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.4F
            End If

            If e.NewValue = 9 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.3F
            End If

            If e.NewValue = 10 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.2F
            End If

            If e.NewValue = 11 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.15F
            End If

            If e.NewValue = 12 Then
                SavedVariable.ScopeVoltsPerDiv2 = 0.1F
            End If

        End If


        ' Unlike the knob handlers, this slider path redraws every waveline and does not adjust
        ' the channel positions.
        DrawWaves()

    End Sub

    ''' <summary>
    ''' Inverse of the scale tables: returns the knob sector for a volts-per-division value, taking
    ''' the largest step not above it. Example: 1.2 returns 1 (the 1.0 step) and 7 returns 6. Any
    ''' value below 0.1 falls through to 0, the same sector as 0.75.
    ''' </summary>
    Public Function ScopeVoltsPerDivToSector(ByVal VoltsPer As Single) As Integer
        If VoltsPer >= 5 Then Return 6
        If VoltsPer >= 4 Then Return 5
        If VoltsPer >= 3 Then Return 4
        If VoltsPer >= 2 Then Return 3
        If VoltsPer >= 1.5 Then Return 2
        If VoltsPer >= 1 Then Return 1
        If VoltsPer >= 0.75 Then Return 0
        If VoltsPer >= 0.5 Then Return -1
        If VoltsPer >= 0.4 Then Return -2
        If VoltsPer >= 0.3 Then Return -3
        If VoltsPer >= 0.2 Then Return -4
        If VoltsPer >= 0.15 Then Return -5
        If VoltsPer >= 0.1 Then Return -6
        Return 0
    End Function

    Public Sub VoltsOffsetScroll_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' called when slider is dragged on the oscilloscope (not used for spectrum analyzer or waterfall plot)

        Dim i1 As Integer
        Dim WaveIndex As Integer
        ' sender.Value is read late-bound, which Option Strict Off allows, and the slider value
        ' becomes the global trigger level.
        GlobalTriggerLevel = sender.Value
        ' The trigger mode is checked in this order: X alone sets the X level and Y alone sets the
        ' Y level. Any of the four combined modes sets both, and no mode at all falls back to the
        ' X level.
        If SavedVariable.TrigXEnabled Then
            SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
        ElseIf SavedVariable.TrigYEnabled Then
            SavedVariable.TrigY_AnalogTriggerLevel = GlobalTriggerLevel
        ElseIf SavedVariable.TrigXorYEnabled Or SavedVariable.TrigXandYEnabled Or SavedVariable.TrigXthenYEnabled Or SavedVariable.TrigYthenXEnabled Then
            SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
            SavedVariable.TrigY_AnalogTriggerLevel = GlobalTriggerLevel

        Else

            SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
        End If

        For i1 = 0 To 31
            If SavedVariable.BusType(i1) = 100 Then
                WaveIndex = i1
                Exit For
            End If
        Next

        ' Same redraw as DrawJustOScope, on the first BusType 100 waveline, or on slot 0 if there
        ' is none.
        WaveGraphControl(WaveIndex).Children.Clear()
        If SavedVariable.WaveSignals(WaveIndex) And 1 Then
            DrawOScope(WaveIndex, 1, Nothing)
        End If
        If SavedVariable.WaveSignals(WaveIndex) And 2 Then
            DrawOScope(WaveIndex, 2, Nothing)
        End If

        DrawTheCoolStuffonOScope()

        ' In demo mode the level changes only on screen. Otherwise, after the redraw, register 16
        ' receives the level converted by Utils.CountGivenVolts with argument 1.
        If DemoMode Then Exit Sub
        ' only change RX if oscilloscope is open
        WriteRXReg(16, Utils.CountGivenVolts(GlobalTriggerLevel, 1))

    End Sub


    ' *****************************************************************************
    ' *   Routines used both by oscilloscope and logic analyzer to group waveforms*
    ' *   and other advanced stuff
    ' *****************************************************************************



    ' ***********************************************************************
    ' called when a wave name box gets the focus
    Public Sub NameBox_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim textbox As TextBox
        textbox = CType(e.Source, TextBox)
    End Sub

    ' ***********************************************************************
    ' stores the wave name when the name box loses the focus
    Public Sub NameBox_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Copies the text of whichever name box lost focus into WaveName for that slot.
        Dim i1 As Integer
        Dim textbox As TextBox
        For i1 = 0 To 31
            If sender Is WaveNameControl(i1) Then
                SavedVariable.WaveName(i1) = WaveNameControl(i1).Text
            End If
        Next
        textbox = CType(e.Source, TextBox)
    End Sub

    Public Sub NameBox_Changed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        ' Stores edited name text. For a BusType 0 waveline with more than one flagged entry among
        ' its 18 SignalsInWave entries, the text becomes the wave name. With zero or one flagged
        ' entry, it renames the signal instead, using WaveSignals as the index into
        ' SignalNameOnScreen. Every other bus type stores the text as the wave name.
        Dim Colors As Integer

        ' The Arranging check lets code that fills the name boxes during a rebuild do so without
        ' this handler writing back or redrawing.
        If Arranging Then Exit Sub

        Dim textbox As TextBox
        Dim i1 As Integer

        For i1 = 0 To 31
            If sender Is WaveNameControl(i1) Then
                If SavedVariable.BusType(i1) = 0 Then
                    Colors = 0
                    Dim i2 As Integer
                    For i2 = 0 To 17
                        If SavedVariable.SignalsInWave(i1, i2) Then Colors += 1
                    Next

                    If Colors > 1 Then
                        SavedVariable.WaveName(i1) = WaveNameControl(i1).Text
                    Else
                        ' Example: a BusType 0 waveline with one flagged entry and WaveSignals 5
                        ' writes the text to SignalNameOnScreen(5).
                        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(i1)) = WaveNameControl(i1).Text
                    End If
                ElseIf SavedVariable.BusType(i1) = 100 Then
                    SavedVariable.WaveName(i1) = WaveNameControl(i1).Text
                Else
                    SavedVariable.WaveName(i1) = WaveNameControl(i1).Text
                End If

            End If
        Next i1


        textbox = CType(e.Source, TextBox)
        ' Marking the event handled stops it routing further; the layout is then rebuilt before
        ' the waves are drawn.
        e.Handled = True
        ' draw
        ArrangeScreen()
        DrawWaves()
    End Sub


    Public Sub BorderBox_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' Mouse enter and mouse move both call BorderBox_Hightlight, so the highlight is refreshed
        ' on every movement inside the box.
        BorderBox_Hightlight(sender, e)
    End Sub

    Public Sub BorderBox_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        BorderBox_Hightlight(sender, e)
    End Sub


    ' ***********************************************************************
    ' called if the user clicks the add(+) button between traces.
    ' adds a new wave to the screen
    Public Sub AddClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Adds a waveline right after the one whose + button was clicked. It takes the first free
        ' slot, opens a one-position gap in WaveOrder and places the new slot there, empty and
        ' with BusType -1, then opens the settings dialog for it.
        Dim i As Integer
        Dim InsertOrder As Integer
        Dim WaveIndex As Integer

        ' get a free checkbox
        WaveIndex = -1
        For i = 0 To 31
            If Not SavedVariable.WaveInUse(i) Then
                WaveIndex = i
                Exit For
            End If
        Next i

        ' When all 32 slots are in use, it beeps and returns with nothing changed.
        If WaveIndex = -1 Then
            ' if there are no free waves then we fail
            Beep()
            Exit Sub
        End If


        ' we found a free wave
        ' move the waves below the plus sign down one
        For i = 0 To 31

            ' which click was it
            If sender Is WaveAddControl(i) Then
                ' found it
                InsertOrder = SavedVariable.WaveOrder(i)
            End If
        Next i

        ' The new slot is not yet marked in use, so it is not shifted. Example: orders 0, 1, 2
        ' with InsertOrder 1 become 0, 1, 3, and the new slot takes 2. A sender that matches no
        ' button leaves InsertOrder at 0.
        For i = 0 To 31
            If SavedVariable.WaveInUse(i) Then
                If SavedVariable.WaveOrder(i) > InsertOrder Then
                    SavedVariable.WaveOrder(i) = SavedVariable.WaveOrder(i) + 1
                End If
            End If
        Next

        SavedVariable.WaveOrder(WaveIndex) = InsertOrder + 1
        SavedVariable.BusType(WaveIndex) = -1
        SavedVariable.WaveInUse(WaveIndex) = True
        SavedVariable.WaveSignals(WaveIndex) = 0
        ' Arranging is set before the name box text is cleared, so NameBox_Changed, if that raises
        ' it, returns without writing back or redrawing.
        Arranging = True
        WaveNameControl(WaveIndex).Text = ""
        WaveLabelControl(WaveIndex).Content = ""

        ArrangeScreen()
        DrawWaves()

        ' now show the config
        ChangingChannel = WaveIndex
        Dim win As New ChannelSettings
        win.WindowStartupLocation = WindowStartupLocation.CenterScreen
        win.ShowDialog()


    End Sub

    ''' <summary>
    ''' Zooms one scroll-bar step at a time until the left edge of the view, TStartingSample,
    ''' reaches 0. It first centers on the middle of the acquired samples. The first loop then steps
    ''' HScroll1 up while the start is negative, and the second steps it down while the start is
    ''' positive. Each loop stops early once the scroll bar is within n1 of its limit.
    ''' </summary>
    Public Sub ViewAll()
        Dim Desired As Long
        Dim actualheight As Double
        Dim n1 As Integer
        Dim WantedSampleAtCenter As Double
        Dim HScroll1ValueInPixels As Short

        Dim DisplayMinInSamples As Long

        Dim previousval As Long
        Dim ptr3 As Long

        Dim WantedSampleAtCenter2 As Double
        Dim HScroll1ValueInPixels2 As Short

        Dim DisplayMinInSamples2 As Long
        Dim previousval21 As Long

        Dim ptr31 As Long

        ' get center of sample acquired
        Desired = GetTotalUncompressedSamples() / 2

        ' sample at center of screen
        actualheight = Form1.PaintGrid.ActualWidth / 2
        ' we're going to zoom it to fit the screen

        ' center screen on desired position
        CenterScreenAroundSample(Desired)

        ' actualheight holds half the PaintGrid width in pixels, the distance from the left edge
        ' to the center; n1 is the scroll step per pass.
        n1 = 1

        ' now keep zooming out until off screen to left
        Do While (SavedVariable.TStartingSample < 0)

            ' Each pass of this loop reloads HScroll1 from KnobValue2 before stepping it; the
            ' second loop does not.
            Form1.HScroll1.Value = SavedVariable.KnobValue2
            If Form1.HScroll1.Maximum - n1 > Form1.HScroll1.Value Then


                ' please note that the pixel number is multiplied by the zoom factor
                WantedSampleAtCenter = SavedVariable.TStartingSample + SavedVariable.TScale * actualheight

                ' WantedSampleAtCenter is the sample under the screen center before the scale
                ' changes. Example: start -100, TScale 2 and half width 400 give 700.
                Form1.HScroll1.Value = Form1.HScroll1.Value + n1

                ' set the sample at the center of the screen
                DisplayMinInSamples = SavedVariable.TCenterSample
                HScroll1ValueInPixels = Form1.HScroll1.Value
                SetHorizontalScale(HScroll1ValueInPixels)
                CenterScreenAroundSample(DisplayMinInSamples)
                HScroll1ValueInPixels = Form1.HScroll1.Value
                SetHorizontalScale(HScroll1ValueInPixels)

                Desired = actualheight

                'sample at left of screen
                previousval = SavedVariable.TStartingSample
                ' The new left edge puts that same sample back at the center under the new TScale.
                ' Desired is a Long, so it holds the half width rounded to a whole number.
                SavedVariable.TStartingSample = WantedSampleAtCenter - Desired * SavedVariable.TScale

                ptr3 = SavedVariable.TStartingSample

                ' TriggerOffset moves by the opposite of the change in the left edge: if the start
                ' goes from -100 to 300, TriggerOffset drops by 400.
                SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (previousval - ptr3)

                SavedVariable.TCenterSample = WantedSampleAtCenter
            Else
                Exit Do
            End If
        Loop


        ' Mirror of the first loop for a start above 0, stepping the scroll bar down instead of
        ' up.
        Do While (SavedVariable.TStartingSample > 0)
            If Form1.HScroll1.Minimum + n1 < Form1.HScroll1.Value Then

                WantedSampleAtCenter2 = SavedVariable.TStartingSample + SavedVariable.TScale * actualheight

                Form1.HScroll1.Value = Form1.HScroll1.Value - n1

                ' set the sample at the center of the screen
                DisplayMinInSamples2 = SavedVariable.TCenterSample
                HScroll1ValueInPixels2 = Form1.HScroll1.Value
                SetHorizontalScale(HScroll1ValueInPixels2)
                CenterScreenAroundSample(DisplayMinInSamples2)
                HScroll1ValueInPixels2 = Form1.HScroll1.Value
                SetHorizontalScale(HScroll1ValueInPixels2)

                Desired = actualheight

                'sample at left of screen
                previousval21 = SavedVariable.TStartingSample
                SavedVariable.TStartingSample = WantedSampleAtCenter2 - Desired * SavedVariable.TScale

                ptr31 = SavedVariable.TStartingSample
                SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (previousval21 - ptr31)

                SavedVariable.TCenterSample = WantedSampleAtCenter2

            Else
                Exit Do
            End If
        Loop

    End Sub


    ' ***********************************************************************
    ' deletes all the waves on the screen and frees them
    Public Sub DeleteAllWavelines()
        ' Frees all 32 slots and resets their BusType to 0. It does not touch WaveOrder, names or
        ' the screen, and does no redraw.
        Dim WaveIndex As Integer

        For WaveIndex = 0 To 31

            SavedVariable.WaveInUse(WaveIndex) = False
            SavedVariable.BusType(WaveIndex) = 0
        Next WaveIndex

    End Sub

    ' ***********************************************************************
    ' deletes a single waveline
    Public Sub DeleteWaveline(ByVal index As Integer)
        ' Frees one slot and closes its gap: every in-use waveline with a larger order moves up by
        ' one, so deleting order 1 from 0, 1, 2, 3 leaves 0, 1, 2. Unlike DeleteClick, there is no
        ' prompt and no redraw here.
        Dim Waveorder As Integer
        Dim i As Integer
        ' move the waves below up one
        Waveorder = SavedVariable.WaveOrder(index)

        For i = 0 To 31
            If SavedVariable.WaveInUse(i) Then
                If SavedVariable.WaveOrder(i) > Waveorder Then
                    SavedVariable.WaveOrder(i) = SavedVariable.WaveOrder(i) - 1
                End If
            End If
        Next

        SavedVariable.WaveInUse(index) = False



    End Sub
    ' ***********************************************************************
    ' inserts a waveline between old wavelines
    ' returns wave index of newly inserted wave
    Public Function InsertWaveline(ByVal Orderindex As Integer) As Integer
        ' Does the same as AddClick without the redraw and the dialog. The new slot goes to
        ' Orderindex + 1 and its index is returned; if all 32 slots are used, it beeps and returns
        ' -1.
        Dim i As Integer
        Dim WaveIndex As Integer

        ' get a free checkbox
        WaveIndex = -1
        For i = 0 To 31
            If Not SavedVariable.WaveInUse(i) Then
                WaveIndex = i
                Exit For
            End If
        Next i

        If WaveIndex = -1 Then
            ' if there are no free waves then we fail
            Beep()
            Return -1
        End If


        ' we found a free wave
        ' move the waves below the insert position down one
        For i = 0 To 31
            If SavedVariable.WaveInUse(i) Then
                If SavedVariable.WaveOrder(i) > Orderindex Then
                    SavedVariable.WaveOrder(i) = SavedVariable.WaveOrder(i) + 1
                End If
            End If
        Next

        SavedVariable.WaveOrder(WaveIndex) = Orderindex + 1
        SavedVariable.BusType(WaveIndex) = -1
        SavedVariable.WaveInUse(WaveIndex) = True
        SavedVariable.WaveSignals(WaveIndex) = 0
        ' As in AddClick, Arranging is set before the name box is cleared, and it is still True
        ' when this returns.
        Arranging = True
        WaveNameControl(WaveIndex).Text = ""
        WaveLabelControl(WaveIndex).Content = ""
        Return WaveIndex


    End Function

    ' ***********************************************************************
    ' ***********************************************************************
    ' called only if the user clicks the lower waveline delete label
    Public Sub DeleteClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Deletes the waveline whose delete label was clicked, after a Yes/No prompt. It applies
        ' the same order shift as DeleteWaveline, then calls ArrangeScreen and DrawWaves.
        Dim WaveIndex As Integer
        Dim i As Integer
        Dim WaveOrder As Integer
        Dim Result As MsgBoxResult

        Dim WaveCount As Integer
        WaveCount = 0
        ' count the number of displayed traces on the screen

        For i = 0 To 31
            If SavedVariable.WaveInUse(i) Then
                WaveCount += 1
            End If
        Next i


        ' The count only guards the case where no slot is in use; deleting the last in-use
        ' waveline is allowed.
        If WaveCount = 0 Then
            ' don't delete if there is nothing to delete
            Beep()
            Exit Sub
        End If


        ' get the order of the wave to be deleted.
        ' drag all below up by one
        For i = 0 To 31

            ' which click was it
            If sender Is WaveDeleteControl(i) Then
                ' found it
                WaveOrder = SavedVariable.WaveOrder(i)
                WaveIndex = i
            End If
        Next i


        Result = MsgBox("Are you sure you want to delete this waveline on the screen?", MsgBoxStyle.YesNo)
        ' Answering No returns before any order or slot changes.
        If Result = MsgBoxResult.No Then Exit Sub

        For i = 0 To 31
            If SavedVariable.WaveInUse(i) Then
                If SavedVariable.WaveOrder(i) > WaveOrder Then
                    SavedVariable.WaveOrder(i) = SavedVariable.WaveOrder(i) - 1
                End If
            End If
        Next


        ' destroy the wave
        SavedVariable.WaveInUse(WaveIndex) = False

        ArrangeScreen()
        DrawWaves()


    End Sub


    Public Sub MarkerClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim Index As Integer

        ' Tag holds the marker index and is read late-bound. Each button is tested separately, so
        ' one call can act on more than one pressed button.
        Index = sender.Tag
        ' e.LeftButton is a MouseButtonState, and Option Strict Off turns Pressed into True and
        ' Released into False.
        If e.LeftButton Then
            Dim text1 As String
            text1 = InputBox("Enter Marker Text", , "")
            ' An empty answer, which InputBox also returns on Cancel, keeps the old marker text.
            If text1 <> "" Then
                SavedVariable.MarkerText(Index) = text1
            End If
        End If
        If e.RightButton Then
            SavedVariable.MarkerOn(Index) = False
        End If
        If e.MiddleButton Then
            ' Xor 1 flips the lowest bit, switching the direction between 0 and 1.
            SavedVariable.MarkerDirection(Index) = SavedVariable.MarkerDirection(Index) Xor 1
        End If
        DrawWaves()
    End Sub

End Module
