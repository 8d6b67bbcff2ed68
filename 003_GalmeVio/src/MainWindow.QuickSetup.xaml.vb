' Rebuilds the waveform display from fixed presets and adds ready-made SPI and I2C bus decodes,
' each run from a menu item. Each preset clears all wavelines, then walks the 32 wave slots,
' writing into the shared SavedVariable arrays and the WaveNameControl text boxes. Slots 0–15
' become one-signal digital waves on pod signals 0–15, slot 16 becomes a taller analog wave, and
' only the WaveInUse flags and the analog signal number differ between presets. The bus handlers
' instead remove just the plain waves on the bus's own signals and insert fresh signal waves plus
' a bus wave through InsertWaveline. They then run EvaluateBusses before ArrangeScreen and
' DrawWaves.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Quick menu"

    ''' <summary>
    ''' Preset with digital waves 0–7 shown, 8–15 set up but hidden, and the analog slot 16 (signal
    ''' 1) hidden. Every preset in this region repeats the same slot layout, so a change to how a
    ''' slot is configured has to be made in each of them.
    ''' </summary>
    Public Sub Quick8D()
        ' Everything is cleared first, so slots 17–31 keep whatever state DeleteAllWavelines
        ' leaves them in; the loop below only resets their order.
        DeleteAllWavelines()

        ' Visits all 32 slots, but only slots 0–16 fall into one of the branches; slots 17–31 skip
        ' every branch.
        For W = 0 To 31
            ' WaveOrder is reset to the identity mapping, e.g. entry 5 holds 5, which discards any
            ' earlier reordering of the slots.
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                ' W Mod 18 keeps the index inside the 18 columns (0–17) of SignalsInWave; because
                ' W is below 16 here, the result is just W, so slot 5 reads pod signal 5.
                SavedVariable.WaveSignals(W) = (W Mod 18)
                ' The whole 18-entry membership row is cleared before the single member is set, so
                ' no signal from an earlier layout stays attached to this wave.
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                ' Leaves exactly one member per digital wave: for W = 3 only SignalsInWave(3, 3)
                ' ends up True.
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                ' Digital rows get height 1 and the analog row below gets 8.
                WavelineHeight(W) = 1
                ' BusType 0 marks a plain signal wave; the bus handlers further down test for
                ' exactly this value when choosing which waves to remove.
                SavedVariable.BusType(W) = 0
                ' The label is built from the pod's name for the wave's signal, e.g. "Digital "
                ' followed by SignalNameOnPod(5) for slot 5. It is then copied into
                ' SignalNameOnScreen, so the saved name matches the text box.
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' In this preset only slots 0–7 are marked in use.
                SavedVariable.WaveInUse(W) = True

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Slots 8–15 are configured the same way as 0–7 but marked unused in this preset.
                SavedVariable.WaveInUse(W) = False


            ElseIf W = 16 Then
                ' The analog slot reads signal 1 here; the presets ending in 2A use signal 3
                ' instead. Unlike the digital slots, its SignalsInWave row is not rewritten.
                SavedVariable.WaveSignals(W) = 1
                WavelineHeight(W) = 8
                ' BusType 100 sets the analog wave apart from plain waves (0) and from the bus
                ' types used in this file (3 and 6).
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = False

            End If
        Next W

        ' ArrangeScreen runs before DrawWaves, so the drawing happens after the new slot layout
        ' has been applied.
        ArrangeScreen()
        DrawWaves()
    End Sub
    ''' <summary>
    ''' Raises the Arranging flag and then applies the preset; this handler does not clear the flag
    ''' again.
    ''' </summary>
    Private Sub Quick8DMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick8DMenu.Click

        Arranging = True
        Quick8D()

    End Sub
    ''' <summary>
    ''' Same as Quick8D except that slots 8–15 are also shown, giving sixteen digital waves with the
    ''' analog slot (signal 1) hidden.
    ''' </summary>
    Public Sub Quick16D()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Here it differs from Quick8D: slots 8–15 are marked in use.
                SavedVariable.WaveInUse(W) = True

            ElseIf W = 16 Then
                SavedVariable.WaveSignals(W) = 1
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = False

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    ''' <summary>
    ''' Same pattern as the other preset handlers: flag first, then the preset.
    ''' </summary>
    Private Sub Quick16DMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick16DMenu.Click

        Arranging = True
        Quick16D()

    End Sub
    ''' <summary>
    ''' Digital waves 0–7 shown together with the analog slot on signal 1.
    ''' </summary>
    Public Sub Quick8D1A()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Upper digital slots stay hidden, as in Quick8D.
                SavedVariable.WaveInUse(W) = False

            ElseIf W = 16 Then
                SavedVariable.WaveSignals(W) = 1
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Unlike Quick8D, the analog slot is marked in use.
                SavedVariable.WaveInUse(W) = True

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub Quick8D1AMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick8D1AMenu.Click

        Arranging = True
        Quick8D1A()

    End Sub
    ''' <summary>
    ''' Like Quick8D1A, but the analog slot reads signal 3 instead of signal 1.
    ''' </summary>
    Public Sub Quick8D2A()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = False

            ElseIf W = 16 Then
                ' With signal 3, the label below is built from SignalNameOnPod(3).
                SavedVariable.WaveSignals(W) = 3
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub Quick8D2AMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick8D2AMenu.Click

        Arranging = True
        Quick8D2A()

    End Sub

    ''' <summary>
    ''' Analog-only preset: all sixteen digital slots are hidden and only slot 16 on signal 3 is
    ''' shown.
    ''' </summary>
    Public Sub Quick2A()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Even the low digital slots are marked unused in this preset.
                SavedVariable.WaveInUse(W) = False

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = False

            ElseIf W = 16 Then
                SavedVariable.WaveSignals(W) = 3
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub Quick2AMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick2AMenu.Click

        Arranging = True
        Quick2A()

    End Sub
    ''' <summary>
    ''' Analog-only like Quick2A, but the analog slot uses signal 1.
    ''' </summary>
    Public Sub Quick1A()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = False

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = False

            ElseIf W = 16 Then
                ' Signal 1 here versus signal 3 in Quick2A is the only difference between the two
                ' presets.
                SavedVariable.WaveSignals(W) = 1
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub Quick1AMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick1AMenu.Click

        Arranging = True
        Quick1A()

    End Sub
    ''' <summary>
    ''' All sixteen digital waves plus the analog slot on signal 3.
    ''' </summary>
    Public Sub Quick16D2A()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Upper digital slots are shown, as in Quick16D.
                SavedVariable.WaveInUse(W) = True

            ElseIf W = 16 Then
                SavedVariable.WaveSignals(W) = 3
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub Quick16D2AMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick16D2AMenu.Click

        Arranging = True
        Quick16D2A()

    End Sub
    ''' <summary>
    ''' All sixteen digital waves plus the analog slot on signal 1, the largest preset that uses
    ''' signal 1.
    ''' </summary>
    Public Sub Quick16D1A()
        DeleteAllWavelines()

        For W = 0 To 31
            SavedVariable.WaveOrder(W) = W

            If W < 8 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            ElseIf W < 16 Then
                SavedVariable.WaveSignals(W) = (W Mod 18)
                For S = 0 To 17
                    SavedVariable.SignalsInWave(W, S) = False
                Next
                SavedVariable.SignalsInWave(W, SavedVariable.WaveSignals(W)) = True

                WavelineHeight(W) = 1
                SavedVariable.BusType(W) = 0
                WaveNameControl(W).Text = "Digital " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Bus"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                SavedVariable.WaveInUse(W) = True

            ElseIf W = 16 Then
                SavedVariable.WaveSignals(W) = 1
                WavelineHeight(W) = 8
                SavedVariable.BusType(W) = 100
                WaveNameControl(W).Text = "Analog " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(W))
                SavedVariable.WaveName(W) = "Analog"
                SavedVariable.SignalNameOnScreen(W) = WaveNameControl(W).Text
                ' Analog slot shown; together with the loop above, slots 0–16 are all in use.
                SavedVariable.WaveInUse(W) = True

            End If
        Next W

        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub Quick16D1AMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Quick16D1AMenu.Click

        Arranging = True
        Quick16D1A()

    End Sub

#End Region

#Region "Quick Busses"
    ''' <summary>
    ''' Adds an SPI decode. First it removes plain waves on pod signals 0–3. It then inserts one
    ''' wave per SPI line in the order MISO (2), MOSI (3), SCK (1), SS (0), and finally a type-6 bus
    ''' wave wired to those same four signals.
    ''' </summary>
    Private Sub QuickSPIMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles QuickSPIMenu.Click

        Arranging = True
        Dim Signal As Integer

        ' Only waves that are in use and plain (BusType 0) on signals 0–3 are deleted; a bus wave
        ' whose WaveSignals happens to be 2, for example, is kept because its BusType is not 0.
        For k = 0 To 31
            ' After a deletion, k is set to 0 and the remaining tests of this pass examine slot 0.
            ' Next then moves k on to 1, so the scan starts over from the low slots instead of
            ' continuing past the deleted one.
            If SavedVariable.WaveInUse(k) And SavedVariable.BusType(k) = 0 And SavedVariable.WaveSignals(k) = 0 Then DeleteWaveline(k) : k = 0
            If SavedVariable.WaveInUse(k) And SavedVariable.BusType(k) = 0 And SavedVariable.WaveSignals(k) = 1 Then DeleteWaveline(k) : k = 0
            If SavedVariable.WaveInUse(k) And SavedVariable.BusType(k) = 0 And SavedVariable.WaveSignals(k) = 2 Then DeleteWaveline(k) : k = 0
            If SavedVariable.WaveInUse(k) And SavedVariable.BusType(k) = 0 And SavedVariable.WaveSignals(k) = 3 Then DeleteWaveline(k) : k = 0
        Next k

        ' InsertWaveline(-1) gives the slot index of the new wave, and -1 is treated as failure.
        ' The early Return then skips EvaluateBusses and the redraw, leaving any waves already
        ' inserted by this handler configured but not laid out again.
        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return
        ' Configured as a plain one-signal wave with a single membership entry, the same pattern
        ' the presets use.
        SavedVariable.WaveInUse(Signal) = True
        SavedVariable.BusType(Signal) = 0
        SavedVariable.WaveSignals(Signal) = 2
        For S = 0 To 17
            SavedVariable.SignalsInWave(Signal, S) = False
        Next
        SavedVariable.SignalsInWave(Signal, 2) = True
        ' The display name is stored under the pod signal number (2), not under the new wave's
        ' slot index Signal.
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(Signal)) = "MISO"

        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return
        SavedVariable.WaveInUse(Signal) = True
        SavedVariable.BusType(Signal) = 0
        ' MOSI is assigned pod signal 3, the same value MOSISignal receives on the bus below.
        SavedVariable.WaveSignals(Signal) = 3
        For S = 0 To 17
            SavedVariable.SignalsInWave(Signal, S) = False
        Next
        SavedVariable.SignalsInWave(Signal, 3) = True
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(Signal)) = "MOSI"

        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return
        SavedVariable.WaveInUse(Signal) = True
        SavedVariable.BusType(Signal) = 0
        ' SCK is signal 1, matching SCKsignal on the bus.
        SavedVariable.WaveSignals(Signal) = 1
        For S = 0 To 17
            SavedVariable.SignalsInWave(Signal, S) = False
        Next
        SavedVariable.SignalsInWave(Signal, 1) = True
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(Signal)) = "SCK"

        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return
        SavedVariable.WaveInUse(Signal) = True
        SavedVariable.BusType(Signal) = 0
        ' SS is signal 0, matching SSsignal on the bus.
        SavedVariable.WaveSignals(Signal) = 0
        For S = 0 To 17
            SavedVariable.SignalsInWave(Signal, S) = False
        Next
        SavedVariable.SignalsInWave(Signal, 0) = True
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(Signal)) = "SS"

        ' The bus wave is inserted last, after its four source waves.
        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return
        ' BusType 6 is the type given to the SPI bus. WaveSignals holds the bus's own slot index
        ' rather than a pod signal.
        SavedVariable.BusType(Signal) = 6
        SavedVariable.WaveSignals(Signal) = Signal
        ' The bus is named after SignalNameOnPod(3), the signal also assigned to MOSI.
        WaveNameControl(Signal).Text = "SPI " & SavedVariable.SignalNameOnPod(3)
        SavedVariable.WaveName(Signal) = WaveNameControl(Signal).Text
        ' These signal numbers match the four waves inserted above, so the bus refers to the same
        ' lines that are displayed.
        SavedVariable.MOSISignal(Signal) = 3
        SavedVariable.MISOSignal(Signal) = 2
        SavedVariable.SSsignal(Signal) = 0
        SavedVariable.SCKsignal(Signal) = 1
        ' Fixed starting values for the decode: SS enabled with level 0, 8 bits per byte, both
        ' data edges 1, and ASCII 16.
        SavedVariable.SSOn(Signal) = True
        SavedVariable.SPIBitsPerByte(Signal) = 8
        SavedVariable.MOSIEdge(Signal) = 1
        SavedVariable.MISOEdge(Signal) = 1
        SavedVariable.SSLevel(Signal) = 0
        SavedVariable.ASCII(Signal) = 16

        ' EvaluateBusses runs before ArrangeScreen and DrawWaves, so the bus is evaluated before
        ' it is laid out and drawn.
        EvaluateBusses()
        ArrangeScreen()
        DrawWaves()

    End Sub
    ''' <summary>
    ''' Adds an I2C decode the same way. It removes plain waves on signals 4 and 5, inserts SCL (4)
    ''' and SDA (5) waves, and then adds a type-3 bus wave wired to them.
    ''' </summary>
    Private Sub QuickI2CMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles QuickI2CMenu.Click

        Arranging = True
        Dim Signal As Integer


        ' Same restart-on-delete scan as the SPI handler, limited to plain in-use waves on signals
        ' 4 and 5.
        For k = 0 To 31
            If SavedVariable.WaveInUse(k) And SavedVariable.BusType(k) = 0 And SavedVariable.WaveSignals(k) = 4 Then DeleteWaveline(k) : k = 0
            If SavedVariable.WaveInUse(k) And SavedVariable.BusType(k) = 0 And SavedVariable.WaveSignals(k) = 5 Then DeleteWaveline(k) : k = 0
        Next k

        ' As in the SPI handler, -1 ends the handler before EvaluateBusses and the redraw.
        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return

        SavedVariable.WaveInUse(Signal) = True
        SavedVariable.BusType(Signal) = 0
        SavedVariable.WaveSignals(Signal) = 4
        For S = 0 To 17
            SavedVariable.SignalsInWave(Signal, S) = False
        Next
        SavedVariable.SignalsInWave(Signal, 4) = True
        ' The name is stored under pod signal 4, not under the slot index, as in the SPI handler.
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(Signal)) = "SCL"


        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return

        SavedVariable.WaveInUse(Signal) = True
        SavedVariable.BusType(Signal) = 0
        SavedVariable.WaveSignals(Signal) = 5
        For S = 0 To 17
            SavedVariable.SignalsInWave(Signal, S) = False
        Next
        SavedVariable.SignalsInWave(Signal, 5) = True
        ' SDA is stored under pod signal 5.
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(Signal)) = "SDA"


        Signal = InsertWaveline(-1)
        If Signal = -1 Then Return

        ' BusType 3 is the type given to the I2C bus; as with the SPI bus, WaveSignals holds its
        ' own slot index.
        SavedVariable.BusType(Signal) = 3
        SavedVariable.WaveSignals(Signal) = Signal
        ' The bus is named from SDA's pod name (signal 5).
        WaveNameControl(Signal).Text = "I2C " & SavedVariable.SignalNameOnPod(5)
        SavedVariable.WaveName(Signal) = WaveNameControl(Signal).Text

        ' These match the SCL and SDA waves just inserted.
        SavedVariable.SCLSignal(Signal) = 4
        SavedVariable.SDASignal(Signal) = 5
        ' Same ASCII value of 16 as the SPI bus.
        SavedVariable.ASCII(Signal) = 16

        ' Same order as for SPI: evaluate the bus, then arrange, then draw.
        EvaluateBusses()
        ArrangeScreen()
        DrawWaves()

    End Sub


#End Region

End Class
