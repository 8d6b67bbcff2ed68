' Copies the choices in a channel settings window into the per-channel arrays of SavedVariable and
' Draw, all indexed by ChangingChannel, and then redraws. The method clears the channel's signal
' flags and trigger and stores its protocol options. It then runs one block for each bus kind
' whose selector reports IsSelected, storing a bus type code, a line height, the signal index from
' each radio group, decoding options and a display radix. One SavedBits variable carries each
' picked index from its radio group to the arrays, so each group is stored before the next one is
' read. It ends with EvaluateBusses, a trigger copy from a matching plain channel, ArrangeScreen
' and DrawWaves.
Imports System.Net.Mail
Imports System.IO.Ports
Imports System.Windows

Partial Public Class ChannelSettings
    Inherits Window

    ''' <summary>
    ''' Takes no arguments and returns nothing. The target channel comes from ChangingChannel, and
    ''' every input is read directly from controls on this window or on ChannelView. Each bus block
    ''' is its own If, not an ElseIf, so every selector's IsSelected is tested in turn. If more than
    ''' one reported selected, the bus type, height and name written last would stand. All results
    ''' go into the shared arrays, followed by a screen rebuild at the end.
    ''' </summary>
    Public Sub SaveChannelSettings()
        ' Holds the signal index picked in the radio group being read, from 0 to 17. Indices 0 to
        ' 15 belong to the lettered and numbered lines, and 16 and 17 to the CH1 and CH2 buttons.
        ' The variable is never reset between groups. A group with no checked button therefore
        ' leaves the index from the group read before it, or 0 in the first group, because an
        ' Integer starts at 0.
        Dim SavedBits As Integer

        ' Arranging is set to True before any array is written. This method never sets it back, so
        ' it is still True when ArrangeScreen and DrawWaves run at the end.
        Arranging = True

        Dim I As Integer


        'clear all bits first and then set as needed
        For I = 0 To 17
            ' Resets all 18 membership flags, indices 0 to 17, which is the same range every
            ' picker offers. This stops signals used by the channel's previous bus setting from
            ' staying attached. Each block below then marks only the lines it uses.
            SavedVariable.SignalsInWave(ChangingChannel, I) = False
        Next

        SavedVariable.TriggerSetting(ChangingChannel) = -1 ' default to no trigger, this will get overridden on pattern searches
        ' ProtocolOn and ProtocolFile are written before any bus block and for every bus kind. A
        ' channel therefore keeps its protocol switch and file text even when its bus kind
        ' changes.
        SavedVariable.ProtocolOn(ChangingChannel) = PPOn.IsChecked
        SavedVariable.ProtocolFile(ChangingChannel) = PPDefFile.Text

        ' Plain-signal mode, BusType 0. Any number of the 16 line toggles may be checked. Each
        ' checked toggle sets its SignalsInWave flag and adds one to Count, and Count decides
        ' below whether the label is replaced.
        If NoBus.IsSelected = True Then
            Draw.WavelineHeight(ChangingChannel) = 1
            Dim Count As Integer = 0

            SavedVariable.BusType(ChangingChannel) = 0
            ' The toggles are tested from index 0 upward, so after the last test SavedBits holds
            ' the highest checked index. The mixed names SignalToggle0–6, SlotCheck7–9, SSSA,
            ' SlotCheckB–D, SSSE and SlotCheckF still map, in order, to indices 0 through 15.
            If SignalToggle0.IsChecked Then
                SavedBits = 0
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SignalToggle1.IsChecked Then
                SavedBits = 1
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

                Count = Count + 1
            End If

            If SignalToggle2.IsChecked Then
                SavedBits = 2
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SignalToggle3.IsChecked Then
                SavedBits = 3
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SignalToggle4.IsChecked Then
                SavedBits = 4
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SignalToggle5.IsChecked Then
                SavedBits = 5
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SignalToggle6.IsChecked Then
                SavedBits = 6
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheck7.IsChecked Then
                SavedBits = 7
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheck8.IsChecked Then
                SavedBits = 8
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheck9.IsChecked Then
                SavedBits = 9
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SSSA.IsChecked Then
                SavedBits = 10
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheckB.IsChecked Then
                SavedBits = 11
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheckC.IsChecked Then
                SavedBits = 12
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheckD.IsChecked Then
                SavedBits = 13
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SSSE.IsChecked Then
                SavedBits = 14
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheckF.IsChecked Then
                SavedBits = 15
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            ' WaveSignals receives a single index, not a mask. Example: toggles 2 and 5 checked
            ' give flags 2 and 5, Count 2 and WaveSignals 5. With nothing checked, SavedBits keeps
            ' its starting 0, so WaveSignals becomes 0 while no flag is set.
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            ' Only a single checked signal renames the label, using SignalNameOnScreen for that
            ' index. With two or more signals, or none, the label text stays as it was.
            If Count = 1 Then
                'set to non-bus rendering
                Draw.WaveNameControl(ChangingChannel).Text = SavedVariable.SignalNameOnScreen(SavedBits)
            End If

            ' These buttons set the radix code for shown values: 10, 2 and 16 go with the decimal,
            ' binary and hex buttons, and 1 goes with the ASCII button. The four tests are
            ' independent. If none is checked, the channel keeps its earlier ASCII value; if
            ' several were checked, the last test would win. Every later block that stores ASCII
            ' uses these same codes.
            If ChannelView.ParallelDecimal1.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.ParallelBinary1.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.ParallelHex1.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.ParallelASCII1.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If

            ' ShowVal is written on both branches, so an earlier True is cleared when the box is
            ' unchecked.
            If ChannelView.ShowValOn.IsChecked = True Then
                SavedVariable.ShowVal(ChangingChannel) = True
            Else
                SavedVariable.ShowVal(ChangingChannel) = False
            End If
        End If

        ' Analog mode, BusType 100. The two channel boxes mark signals 16 and 17. Here WaveSignals
        ' is a selector, not a signal index: 1 means CH1 only, 2 means CH2 only and 3 means both.
        If AnalogBus.IsSelected = True Then
            ' This height of 1 is replaced by 8 near the end of the block, so the channel ends
            ' with height 8.
            Draw.WavelineHeight(ChangingChannel) = 1
            Dim Count As Integer = 0

            SavedVariable.BusType(ChangingChannel) = 100
            If SlotCheckCh1.IsChecked Then
                SavedBits = 16
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If
            If SlotCheckCh2.IsChecked Then
                SavedBits = 17
                SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
                Count = Count + 1
            End If

            ' Both boxes checked store 3 with the label "Analog ". Exactly one box checked stores
            ' 1 or 2 and names the label from SavedBits. That index is 16 or 17, because that same
            ' box set it just above. Neither box checked also stores 3 with "Analog ", while no
            ' SignalsInWave flag is set.
            If SlotCheckCh1.IsChecked And SlotCheckCh2.IsChecked Then
                SavedVariable.WaveSignals(ChangingChannel) = 3 'too both
                Draw.WaveNameControl(ChangingChannel).Text = "Analog "
            ElseIf SlotCheckCh1.IsChecked Then
                SavedVariable.WaveSignals(ChangingChannel) = 1
                Draw.WaveNameControl(ChangingChannel).Text = SavedVariable.SignalNameOnScreen(SavedBits)
            ElseIf SlotCheckCh2.IsChecked Then
                SavedVariable.WaveSignals(ChangingChannel) = 2
                Draw.WaveNameControl(ChangingChannel).Text = SavedVariable.SignalNameOnScreen(SavedBits)
            Else
                SavedVariable.WaveSignals(ChangingChannel) = 3 'too both
                Draw.WaveNameControl(ChangingChannel).Text = "Analog "
            End If

            ' These final writes replace the height of 1 set at the block's start and repeat
            ' BusType 100. WaveName is fixed to "Analog" whatever label text was chosen above, and
            ' WaveInUse marks the channel as in use.
            Draw.WavelineHeight(ChangingChannel) = 8
            SavedVariable.BusType(ChangingChannel) = 100
            SavedVariable.WaveName(ChangingChannel) = "Analog"
            SavedVariable.WaveInUse(ChangingChannel) = True
        End If

        ' Spectrum mode, BusType 300. It stores which input to analyse, a dB flag, a view mode and
        ' a window code. It reads no line pickers, sets no SignalsInWave flag and leaves SavedBits
        ' unused.
        If (SpectrumBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 3
            Dim Count As Integer = 0

            SavedVariable.BusType(ChangingChannel) = 300

            ' Any state other than CH1 checked selects input 2, including unchecked or
            ' indeterminate. Both branches set the same label text.
            If SpectrumCH1.IsChecked = True Then
                SavedVariable.SpectrumAnalyzerChannel(ChangingChannel) = 1
                Draw.WaveNameControl(ChangingChannel).Text = "Spectrum "
            Else
                SavedVariable.SpectrumAnalyzerChannel(ChangingChannel) = 2
                Draw.WaveNameControl(ChangingChannel).Text = "Spectrum "
            End If

            ' SpectrumAnalyzerdBOn is written on both branches, so it always follows the box.
            If ShowdB.IsChecked = True Then
                SavedVariable.SpectrumAnalyzerdBOn(ChangingChannel) = True
            Else
                SavedVariable.SpectrumAnalyzerdBOn(ChangingChannel) = False
            End If

            ' The three view buttons map onto two flags. Normal clears both flags, average sets
            ' only SpectrumAverageOn, and peak sets only SpectrumMaxOn, so these lines never set
            ' both True. If no view button is checked, both flags keep their earlier values.
            If ViewNormal.IsChecked = True Then
                SavedVariable.SpectrumAverageOn(ChangingChannel) = False
                SavedVariable.SpectrumMaxOn(ChangingChannel) = False
            End If
            If ViewAverage.IsChecked = True Then
                SavedVariable.SpectrumAverageOn(ChangingChannel) = True
                SavedVariable.SpectrumMaxOn(ChangingChannel) = False
            End If
            If ViewPeak.IsChecked = True Then
                SavedVariable.SpectrumAverageOn(ChangingChannel) = False
                SavedVariable.SpectrumMaxOn(ChangingChannel) = True
            End If
            ' The window codes run from 1 to 5 in the order WindowRect, WindowHann, WindowHamm,
            ' WindowFlattop and WindowBlackman. If none of these is checked, the earlier
            ' SpectrumWindow code stays.
            If WindowRect.IsChecked Then
                SavedVariable.SpectrumWindow(ChangingChannel) = 1
            End If
            If WindowHann.IsChecked Then
                SavedVariable.SpectrumWindow(ChangingChannel) = 2
            End If
            If WindowHamm.IsChecked Then
                SavedVariable.SpectrumWindow(ChangingChannel) = 3
            End If
            If WindowFlattop.IsChecked Then
                SavedVariable.SpectrumWindow(ChangingChannel) = 4
            End If
            If WindowBlackman.IsChecked Then
                SavedVariable.SpectrumWindow(ChangingChannel) = 5
            End If

            ' As in the analog block, the height of 3 set at the start is replaced by 8 here, and
            ' WaveName is fixed to "Spectrum" whatever the label shows.
            Draw.WavelineHeight(ChangingChannel) = 8
            SavedVariable.BusType(ChangingChannel) = 300
            SavedVariable.WaveName(ChangingChannel) = "Spectrum"
            SavedVariable.WaveInUse(ChangingChannel) = True
        End If

        ' Custom mode, BusType 200. It stores the parameter text exactly as typed, without parsing
        ' or checking it. It sets no signal flag and leaves both WaveName and the label control as
        ' they were.
        If (CustomBus.IsSelected = True) Then
            SavedVariable.BusType(ChangingChannel) = 200
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.CustomParameters(ChangingChannel) = CustomParameters.Text

            SavedVariable.WaveInUse(ChangingChannel) = True
        End If

        ' Graph mode, BusType 202. It stores the protocol and field names and builds WaveName from
        ' them with a line break in between. Example: protocol "P" and field "F" give "P:" on one
        ' line and "F" on the next. The label control text is not changed here.
        If (GraphBus.IsSelected = True) Then
            SavedVariable.BusType(ChangingChannel) = 202
            Draw.WavelineHeight(ChangingChannel) = 3
            SavedVariable.GraphProtocolName(ChangingChannel) = GraphProtocolName.Text
            SavedVariable.GraphFieldName(ChangingChannel) = GraphFieldName.Text
            SavedVariable.WaveName(ChangingChannel) = GraphProtocolName.Text & ":" & vbCrLf & GraphFieldName.Text
            SavedVariable.WaveInUse(ChangingChannel) = True
            ' Only decimal (10) and hex (16) are read for graphs. If neither button is checked,
            ' the earlier radix stays.
            If ChannelView.GraphDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If

            If ChannelView.GraphHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If

        End If

        ' 1-Wire mode, BusType 5, with one radio group. OWS0 to OWSF give 0 to 15, and OWSCH1 and
        ' OWSCH2 give 16 and 17. The checked index is stored as the membership flag, as
        ' WaveSignals and as OneWireSignal. With nothing checked, the group uses whatever
        ' SavedBits already held in this call.
        If (OneWireBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 5
            If (OWS0.IsChecked) Then
                SavedBits = 0
            End If
            If (OWS1.IsChecked) Then
                SavedBits = 1
            End If
            If (OWS2.IsChecked) Then
                SavedBits = 2
            End If
            If (OWS3.IsChecked) Then
                SavedBits = 3
            End If
            If (OWS4.IsChecked) Then
                SavedBits = 4
            End If
            If (OWS5.IsChecked) Then
                SavedBits = 5
            End If
            If (OWS6.IsChecked) Then
                SavedBits = 6
            End If
            If (OWS7.IsChecked) Then
                SavedBits = 7
            End If
            If (OWS8.IsChecked) Then
                SavedBits = 8
            End If
            If (OWS9.IsChecked) Then
                SavedBits = 9
            End If
            If (OWSA.IsChecked) Then
                SavedBits = 10
            End If
            If (OWSB.IsChecked) Then
                SavedBits = 11
            End If
            If (OWSC.IsChecked) Then
                SavedBits = 12
            End If
            If (OWSD.IsChecked) Then
                SavedBits = 13
            End If
            If (OWSE.IsChecked) Then
                SavedBits = 14
            End If
            If (OWSF.IsChecked) Then
                SavedBits = 15
            End If
            If (OWSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (OWSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            SavedVariable.OneWireSignal(ChangingChannel) = SavedBits

            ' The label is rebuilt only while WaveName still holds "Bus"; any other name is kept.
            ' WaveName is then copied back from the label, so the two agree after this step.
            ' Example: OWS3 checked with WaveName "Bus" gives the label "1Wire " followed by
            ' SignalNameOnPod(3). Bus blocks use SignalNameOnPod, while the plain-signal block
            ' uses SignalNameOnScreen.
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "1Wire " & SavedVariable.SignalNameOnPod(SavedBits)
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text


            If ChannelView.OneWireDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.OneWireBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.OneWireHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.OneWireASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If
        End If

        ' SDIO mode, BusType 12, reads six radio groups of 18 buttons in a fixed order.
        ' ChannelRadio0–17 set the clock, 18–35 CMD, 36–53 DAT0, 54–71 DAT1, 72–89 DAT2 and 90–107
        ' DAT3. Within a group, the index is the button number minus the group's first number.
        ' Example: ChannelRadio40 gives 40 − 36 = 4 for DAT0.
        If (SDIOBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 2
            SavedVariable.BusType(ChangingChannel) = 12
            If (ChannelRadio0.IsChecked) Then
                SavedBits = 0
            End If
            If (ChannelRadio1.IsChecked) Then
                SavedBits = 1
            End If
            If (ChannelRadio2.IsChecked) Then
                SavedBits = 2
            End If
            If (ChannelRadio3.IsChecked) Then
                SavedBits = 3
            End If
            If (ChannelRadio4.IsChecked) Then
                SavedBits = 4
            End If
            If (ChannelRadio5.IsChecked) Then
                SavedBits = 5
            End If
            If (ChannelRadio6.IsChecked) Then
                SavedBits = 6
            End If
            If (ChannelRadio7.IsChecked) Then
                SavedBits = 7
            End If
            If (ChannelRadio8.IsChecked) Then
                SavedBits = 8
            End If
            If (ChannelRadio9.IsChecked) Then
                SavedBits = 9
            End If
            If (ChannelRadio10.IsChecked) Then
                SavedBits = 10
            End If
            If (ChannelRadio11.IsChecked) Then
                SavedBits = 11
            End If
            If (ChannelRadio12.IsChecked) Then
                SavedBits = 12
            End If
            If (ChannelRadio13.IsChecked) Then
                SavedBits = 13
            End If
            If (ChannelRadio14.IsChecked) Then
                SavedBits = 14
            End If
            If (ChannelRadio15.IsChecked) Then
                SavedBits = 15
            End If
            If (ChannelRadio16.IsChecked) Then
                SavedBits = 16
            End If
            If (ChannelRadio17.IsChecked) Then
                SavedBits = 17
            End If
            ' The clock index is the one that becomes WaveSignals and SDIO_Clksignal. Each later
            ' group sets only its own flag and its own array.
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            SavedVariable.SDIO_Clksignal(ChangingChannel) = SavedBits


            ' The label step sits between the clock and CMD groups, so SavedBits still holds the
            ' clock index when SignalNameOnPod is called. If this step were moved after a later
            ' group, the channel would be named after that group's line.
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "SDIO " & SavedVariable.SignalNameOnPod(SavedBits)
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (ChannelRadio18.IsChecked) Then
                SavedBits = 0
            End If
            If (ChannelRadio19.IsChecked) Then
                SavedBits = 1
            End If
            If (ChannelRadio20.IsChecked) Then
                SavedBits = 2
            End If
            If (ChannelRadio21.IsChecked) Then
                SavedBits = 3
            End If
            If (ChannelRadio22.IsChecked) Then
                SavedBits = 4
            End If
            If (ChannelRadio23.IsChecked) Then
                SavedBits = 5
            End If
            If (ChannelRadio24.IsChecked) Then
                SavedBits = 6
            End If
            If (ChannelRadio25.IsChecked) Then
                SavedBits = 7
            End If
            If (ChannelRadio26.IsChecked) Then
                SavedBits = 8
            End If
            If (ChannelRadio27.IsChecked) Then
                SavedBits = 9
            End If
            If (ChannelRadio28.IsChecked) Then
                SavedBits = 10
            End If
            If (ChannelRadio29.IsChecked) Then
                SavedBits = 11
            End If
            If (ChannelRadio30.IsChecked) Then
                SavedBits = 12
            End If
            If (ChannelRadio31.IsChecked) Then
                SavedBits = 13
            End If
            If (ChannelRadio32.IsChecked) Then
                SavedBits = 14
            End If
            If (ChannelRadio33.IsChecked) Then
                SavedBits = 15
            End If
            If (ChannelRadio34.IsChecked) Then
                SavedBits = 16
            End If
            If (ChannelRadio35.IsChecked) Then
                SavedBits = 17
            End If
            ' The CMD index goes into SDIO_CMDsignal. If no CMD button is checked, SavedBits still
            ' holds the clock index read above.
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.SDIO_CMDsignal(ChangingChannel) = SavedBits

            If (ChannelRadio36.IsChecked) Then
                SavedBits = 0
            End If
            If (ChannelRadio37.IsChecked) Then
                SavedBits = 1
            End If
            If (ChannelRadio38.IsChecked) Then
                SavedBits = 2
            End If
            If (ChannelRadio39.IsChecked) Then
                SavedBits = 3
            End If
            If (ChannelRadio40.IsChecked) Then
                SavedBits = 4
            End If
            If (ChannelRadio41.IsChecked) Then
                SavedBits = 5
            End If
            If (ChannelRadio42.IsChecked) Then
                SavedBits = 6
            End If
            If (ChannelRadio43.IsChecked) Then
                SavedBits = 7
            End If
            If (ChannelRadio44.IsChecked) Then
                SavedBits = 8
            End If
            If (ChannelRadio45.IsChecked) Then
                SavedBits = 9
            End If
            If (ChannelRadio46.IsChecked) Then
                SavedBits = 10
            End If
            If (ChannelRadio47.IsChecked) Then
                SavedBits = 11
            End If
            If (ChannelRadio48.IsChecked) Then
                SavedBits = 12
            End If
            If (ChannelRadio49.IsChecked) Then
                SavedBits = 13
            End If
            If (ChannelRadio50.IsChecked) Then
                SavedBits = 14
            End If
            If (ChannelRadio51.IsChecked) Then
                SavedBits = 15
            End If
            If (ChannelRadio52.IsChecked) Then
                SavedBits = 16
            End If
            If (ChannelRadio53.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            ' DAT0 is stored the same way as CMD. Each of the four DAT groups repeats this pattern
            ' and changes only the array written.
            SavedVariable.SDIO_DAT0signal(ChangingChannel) = SavedBits

            If (ChannelRadio54.IsChecked) Then
                SavedBits = 0
            End If
            If (ChannelRadio55.IsChecked) Then
                SavedBits = 1
            End If
            If (ChannelRadio56.IsChecked) Then
                SavedBits = 2
            End If
            If (ChannelRadio57.IsChecked) Then
                SavedBits = 3
            End If
            If (ChannelRadio58.IsChecked) Then
                SavedBits = 4
            End If
            If (ChannelRadio59.IsChecked) Then
                SavedBits = 5
            End If
            If (ChannelRadio60.IsChecked) Then
                SavedBits = 6
            End If
            If (ChannelRadio61.IsChecked) Then
                SavedBits = 7
            End If
            If (ChannelRadio62.IsChecked) Then
                SavedBits = 8
            End If
            If (ChannelRadio63.IsChecked) Then
                SavedBits = 9
            End If
            If (ChannelRadio64.IsChecked) Then
                SavedBits = 10
            End If
            If (ChannelRadio65.IsChecked) Then
                SavedBits = 11
            End If
            If (ChannelRadio66.IsChecked) Then
                SavedBits = 12
            End If
            If (ChannelRadio67.IsChecked) Then
                SavedBits = 13
            End If
            If (ChannelRadio68.IsChecked) Then
                SavedBits = 14
            End If
            If (ChannelRadio69.IsChecked) Then
                SavedBits = 15
            End If
            If (ChannelRadio70.IsChecked) Then
                SavedBits = 16
            End If
            If (ChannelRadio71.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            ' For DAT1 the button offset is 54, so ChannelRadio71 gives 17 and ChannelRadio60
            ' gives 6.
            SavedVariable.SDIO_DAT1signal(ChangingChannel) = SavedBits

            If (ChannelRadio72.IsChecked) Then
                SavedBits = 0
            End If
            If (ChannelRadio73.IsChecked) Then
                SavedBits = 1
            End If
            If (ChannelRadio74.IsChecked) Then
                SavedBits = 2
            End If
            If (ChannelRadio75.IsChecked) Then
                SavedBits = 3
            End If
            If (ChannelRadio76.IsChecked) Then
                SavedBits = 4
            End If
            If (ChannelRadio77.IsChecked) Then
                SavedBits = 5
            End If
            If (ChannelRadio78.IsChecked) Then
                SavedBits = 6
            End If
            If (ChannelRadio79.IsChecked) Then
                SavedBits = 7
            End If
            If (ChannelRadio80.IsChecked) Then
                SavedBits = 8
            End If
            If (ChannelRadio81.IsChecked) Then
                SavedBits = 9
            End If
            If (ChannelRadio82.IsChecked) Then
                SavedBits = 10
            End If
            If (ChannelRadio83.IsChecked) Then
                SavedBits = 11
            End If
            If (ChannelRadio84.IsChecked) Then
                SavedBits = 12
            End If
            If (ChannelRadio85.IsChecked) Then
                SavedBits = 13
            End If
            If (ChannelRadio86.IsChecked) Then
                SavedBits = 14
            End If
            If (ChannelRadio87.IsChecked) Then
                SavedBits = 15
            End If
            If (ChannelRadio88.IsChecked) Then
                SavedBits = 16
            End If
            If (ChannelRadio89.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            ' For DAT2 the offset is 72, so ChannelRadio80 gives 8 and ChannelRadio89 gives 17.
            SavedVariable.SDIO_DAT2signal(ChangingChannel) = SavedBits

            If (ChannelRadio90.IsChecked) Then
                SavedBits = 0
            End If
            If (ChannelRadio91.IsChecked) Then
                SavedBits = 1
            End If
            If (ChannelRadio92.IsChecked) Then
                SavedBits = 2
            End If
            If (ChannelRadio93.IsChecked) Then
                SavedBits = 3
            End If
            If (ChannelRadio94.IsChecked) Then
                SavedBits = 4
            End If
            If (ChannelRadio95.IsChecked) Then
                SavedBits = 5
            End If
            If (ChannelRadio96.IsChecked) Then
                SavedBits = 6
            End If
            If (ChannelRadio97.IsChecked) Then
                SavedBits = 7
            End If
            If (ChannelRadio98.IsChecked) Then
                SavedBits = 8
            End If
            If (ChannelRadio99.IsChecked) Then
                SavedBits = 9
            End If
            If (ChannelRadio100.IsChecked) Then
                SavedBits = 10
            End If
            If (ChannelRadio101.IsChecked) Then
                SavedBits = 11
            End If
            If (ChannelRadio102.IsChecked) Then
                SavedBits = 12
            End If
            If (ChannelRadio103.IsChecked) Then
                SavedBits = 13
            End If
            If (ChannelRadio104.IsChecked) Then
                SavedBits = 14
            End If
            If (ChannelRadio105.IsChecked) Then
                SavedBits = 15
            End If
            If (ChannelRadio106.IsChecked) Then
                SavedBits = 16
            End If
            If (ChannelRadio107.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            ' For DAT3 the offset is 90, so ChannelRadio100 gives 10. This is the last of the six
            ' SDIO groups.
            SavedVariable.SDIO_DAT3signal(ChangingChannel) = SavedBits

            ' SDIO_Mode stores 1 when SDIO1DAT is checked and 4 in every other state. All four DAT
            ' indices above are stored in both cases.
            If SDIO1DAT.IsChecked = True Then
                SavedVariable.SDIO_Mode(ChangingChannel) = 1
            Else
                SavedVariable.SDIO_Mode(ChangingChannel) = 4
            End If
            ' ClockEdge stores 1 for rising and 0 otherwise. The I2S, Serial and Parallel blocks
            ' use the same 1/0 edge code.
            If SDIORising.IsChecked = True Then
                SavedVariable.ClockEdge(ChangingChannel) = 1
            Else
                SavedVariable.ClockEdge(ChangingChannel) = 0
            End If

            ' Val reads the leading number in the text and returns 0 when there is none, so "16"
            ' stores 16 and an empty box stores 0. CShort then rounds a fraction half to even and
            ' throws OverflowException outside −32768 to 32767.
            SavedVariable.BytesPerLine(ChangingChannel) = CShort(Val(SDIOBytes.Text))

            If ChannelView.SDIODecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.SDIOBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.SDIOHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.SDIOASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If
        End If

        ' SPI mode, BusType 6, reads four groups in order: MOSI (SPIDATAS*), MISO (SPIDATA2S*), SS
        ' (SPIS*) and clock (SPISCKS*). MOSI comes first because its index supplies WaveSignals
        ' and the label.
        If (SPIBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 2
            SavedVariable.BusType(ChangingChannel) = 6

            If (SPIDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SPIDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SPIDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SPIDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SPIDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SPIDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SPIDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SPIDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SPIDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SPIDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SPIDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (SPIDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (SPIDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (SPIDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (SPIDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (SPIDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (SPIDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SPIDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.WaveSignals(ChangingChannel) = SavedBits

            SavedVariable.MOSISignal(ChangingChannel) = SavedBits
            ' The label is built while SavedBits still holds the MOSI index. Example: SPIDATAS5
            ' checked with WaveName "Bus" gives "SPI " followed by SignalNameOnPod(5).
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "SPI " & SavedVariable.SignalNameOnPod(SavedBits)
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (SPIDATA2S0.IsChecked) Then
                SavedBits = 0
            End If
            If (SPIDATA2S1.IsChecked) Then
                SavedBits = 1
            End If
            If (SPIDATA2S2.IsChecked) Then
                SavedBits = 2
            End If
            If (SPIDATA2S3.IsChecked) Then
                SavedBits = 3
            End If
            If (SPIDATA2S4.IsChecked) Then
                SavedBits = 4
            End If
            If (SPIDATA2S5.IsChecked) Then
                SavedBits = 5
            End If
            If (SPIDATA2S6.IsChecked) Then
                SavedBits = 6
            End If
            If (SPIDATA2S7.IsChecked) Then
                SavedBits = 7
            End If
            If (SPIDATA2S8.IsChecked) Then
                SavedBits = 8
            End If
            If (SPIDATA2S9.IsChecked) Then
                SavedBits = 9
            End If
            If (SPIDATA2SA.IsChecked) Then
                SavedBits = 10
            End If
            If (SPIDATA2SB.IsChecked) Then
                SavedBits = 11
            End If
            If (SPIDATA2SC.IsChecked) Then
                SavedBits = 12
            End If
            If (SPIDATA2SD.IsChecked) Then
                SavedBits = 13
            End If
            If (SPIDATA2SE.IsChecked) Then
                SavedBits = 14
            End If
            If (SPIDATA2SF.IsChecked) Then
                SavedBits = 15
            End If
            If (SPIDATA2SCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SPIDATA2SCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.MISOSignal(ChangingChannel) = SavedBits

            If (SPIS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SPIS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SPIS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SPIS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SPIS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SPIS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SPIS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SPIS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SPIS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SPIS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SPISA.IsChecked) Then
                SavedBits = 10
            End If
            If (SPISB.IsChecked) Then
                SavedBits = 11
            End If
            If (SPISC.IsChecked) Then
                SavedBits = 12
            End If
            If (SPISD.IsChecked) Then
                SavedBits = 13
            End If
            If (SPISE.IsChecked) Then
                SavedBits = 14
            End If
            If (SPISF.IsChecked) Then
                SavedBits = 15
            End If
            If (SPISCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SPISCH2.IsChecked) Then
                SavedBits = 17
            End If
            ' If no SS button is checked, SSsignal gets the MISO index that is still in SavedBits.
            ' The clock group below behaves the same way with the SS index.
            SavedVariable.SSsignal(ChangingChannel) = SavedBits

            If (SPISCKS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SPISCKS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SPISCKS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SPISCKS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SPISCKS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SPISCKS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SPISCKS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SPISCKS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SPISCKS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SPISCKS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SPISCKSA.IsChecked) Then
                SavedBits = 10
            End If
            If (SPISCKSB.IsChecked) Then
                SavedBits = 11
            End If
            If (SPISCKSC.IsChecked) Then
                SavedBits = 12
            End If
            If (SPISCKSD.IsChecked) Then
                SavedBits = 13
            End If
            If (SPISCKSE.IsChecked) Then
                SavedBits = 14
            End If
            If (SPISCKSF.IsChecked) Then
                SavedBits = 15
            End If
            If (SPISCKSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SPISCKSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SCKsignal(ChangingChannel) = SavedBits

            If SPISSOn.IsChecked Then
                ' SSOn stores −1 for checked and 0 otherwise. These are the integer values VB
                ' gives True and False.
                SavedVariable.SSOn(ChangingChannel) = -1
            Else
                SavedVariable.SSOn(ChangingChannel) = 0
            End If
            ' SelectedValue is typed as Object, so its Content is resolved late-bound at run time.
            ' Val then pulls the leading number from it, so content "8" stores 8. An item must be
            ' selected, because Content is read from SelectedValue directly.
            SavedVariable.SPIBitsPerByte(ChangingChannel) = CShort(Val(SPIBits.SelectedValue.Content))

            ' MOSIEdge and MISOEdge store 1 for rising and 0 otherwise, and SSLevel stores 1 for
            ' high and 0 otherwise. Each is written on both branches, so each always follows its
            ' button.
            If SPIRising.IsChecked = True Then
                SavedVariable.MOSIEdge(ChangingChannel) = 1
            Else
                SavedVariable.MOSIEdge(ChangingChannel) = 0
            End If
            If SPI2Rising.IsChecked = True Then
                SavedVariable.MISOEdge(ChangingChannel) = 1
            Else
                SavedVariable.MISOEdge(ChangingChannel) = 0
            End If
            If SPISSHigh.IsChecked = True Then
                SavedVariable.SSLevel(ChangingChannel) = 1
            Else
                SavedVariable.SSLevel(ChangingChannel) = 0
            End If

            If ChannelView.SPIDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.SPIBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.SPIHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.SPIASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If


        End If

        ' I2C mode, BusType 3. It reads the data group first, which becomes WaveSignals, SDASignal
        ' and the label source. It then reads the clock group for SCLSignal, then the radix.
        If (I2CBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 3

            If (I2CDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (I2CDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (I2CDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (I2CDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (I2CDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (I2CDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (I2CDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (I2CDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (I2CDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (I2CDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (I2CDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (I2CDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (I2CDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (I2CDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (I2CDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (I2CDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (I2CDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (I2CDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            SavedVariable.SDASignal(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                ' SignalNameOnPod is indexed through WaveSignals, which was just set to SavedBits,
                ' so it names the same line as the direct SavedBits lookups in other blocks.
                Draw.WaveNameControl(ChangingChannel).Text = "I2C " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (I2CSCKS0.IsChecked) Then
                SavedBits = 0
            End If
            If (I2CSCKS1.IsChecked) Then
                SavedBits = 1
            End If
            If (I2CSCKS2.IsChecked) Then
                SavedBits = 2
            End If
            If (I2CSCKS3.IsChecked) Then
                SavedBits = 3
            End If
            If (I2CSCKS4.IsChecked) Then
                SavedBits = 4
            End If
            If (I2CSCKS5.IsChecked) Then
                SavedBits = 5
            End If
            If (I2CSCKS6.IsChecked) Then
                SavedBits = 6
            End If
            If (I2CSCKS7.IsChecked) Then
                SavedBits = 7
            End If
            If (I2CSCKS8.IsChecked) Then
                SavedBits = 8
            End If
            If (I2CSCKS9.IsChecked) Then
                SavedBits = 9
            End If
            If (I2CSCKSA.IsChecked) Then
                SavedBits = 10
            End If
            If (I2CSCKSB.IsChecked) Then
                SavedBits = 11
            End If
            If (I2CSCKSC.IsChecked) Then
                SavedBits = 12
            End If
            If (I2CSCKSD.IsChecked) Then
                SavedBits = 13
            End If
            If (I2CSCKSE.IsChecked) Then
                SavedBits = 14
            End If
            If (I2CSCKSF.IsChecked) Then
                SavedBits = 15
            End If
            If (I2CSCKSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (I2CSCKSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            ' If no clock button is checked, the SDA index stays in SavedBits, and SCLSignal
            ' receives that same value.
            SavedVariable.SCLSignal(ChangingChannel) = SavedBits

            If ChannelView.I2CDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.I2CBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.I2CHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.I2CASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If



        End If

        ' SMBus mode, BusType 7, has the same shape as the I2C block. The data group goes to
        ' WaveSignals and DataSignal and gives an "SM " label; the clock group goes to ClkSignal;
        ' the radix comes last.
        If (SMBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 7

            If (SMDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SMDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SMDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SMDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SMDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SMDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SMDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SMDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SMDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SMDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SMDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (SMDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (SMDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (SMDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (SMDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (SMDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (SMDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SMDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            SavedVariable.DataSignal(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "SM " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (SMSCKS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SMSCKS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SMSCKS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SMSCKS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SMSCKS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SMSCKS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SMSCKS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SMSCKS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SMSCKS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SMSCKS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SMSCKSA.IsChecked) Then
                SavedBits = 10
            End If
            If (SMSCKSB.IsChecked) Then
                SavedBits = 11
            End If
            If (SMSCKSC.IsChecked) Then
                SavedBits = 12
            End If
            If (SMSCKSD.IsChecked) Then
                SavedBits = 13
            End If
            If (SMSCKSE.IsChecked) Then
                SavedBits = 14
            End If
            If (SMSCKSF.IsChecked) Then
                SavedBits = 15
            End If
            If (SMSCKSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SMSCKSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.ClkSignal(ChangingChannel) = SavedBits


            If ChannelView.SMBusDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.SMBusBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.SMBusHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.SMBusASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If

        End If

        ' Async mode, BusType 4. It reads the transmit group (ASYNCDATAS*) into TxAsyncSignal and
        ' the receive group (ASYNCDATA2S*) into RxAsyncSignal, and sets a membership flag for
        ' each. WaveSignals is not written here, and the label is built from TxAsyncSignal.
        If (AsyncBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 2
            SavedVariable.BusType(ChangingChannel) = 4
            If (ASYNCDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (ASYNCDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (ASYNCDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (ASYNCDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (ASYNCDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (ASYNCDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (ASYNCDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (ASYNCDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (ASYNCDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (ASYNCDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (ASYNCDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (ASYNCDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (ASYNCDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (ASYNCDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (ASYNCDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (ASYNCDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (ASYNCDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (ASYNCDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.TxAsyncSignal(ChangingChannel) = SavedBits

            If (ASYNCDATA2S0.IsChecked) Then
                SavedBits = 0
            End If
            If (ASYNCDATA2S1.IsChecked) Then
                SavedBits = 1
            End If
            If (ASYNCDATA2S2.IsChecked) Then
                SavedBits = 2
            End If
            If (ASYNCDATA2S3.IsChecked) Then
                SavedBits = 3
            End If
            If (ASYNCDATA2S4.IsChecked) Then
                SavedBits = 4
            End If
            If (ASYNCDATA2S5.IsChecked) Then
                SavedBits = 5
            End If
            If (ASYNCDATA2S6.IsChecked) Then
                SavedBits = 6
            End If
            If (ASYNCDATA2S7.IsChecked) Then
                SavedBits = 7
            End If
            If (ASYNCDATA2S8.IsChecked) Then
                SavedBits = 8
            End If
            If (ASYNCDATA2S9.IsChecked) Then
                SavedBits = 9
            End If
            If (ASYNCDATA2SA.IsChecked) Then
                SavedBits = 10
            End If
            If (ASYNCDATA2SB.IsChecked) Then
                SavedBits = 11
            End If
            If (ASYNCDATA2SC.IsChecked) Then
                SavedBits = 12
            End If
            If (ASYNCDATA2SD.IsChecked) Then
                SavedBits = 13
            End If
            If (ASYNCDATA2SE.IsChecked) Then
                SavedBits = 14
            End If
            If (ASYNCDATA2SF.IsChecked) Then
                SavedBits = 15
            End If
            If (ASYNCDATA2SCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (ASYNCDATA2SCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.RxAsyncSignal(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                ' The label waits until both groups are read, then names the transmit line through
                ' TxAsyncSignal, not the receive index now in SavedBits. Example: TX 2, RX 7 and
                ' WaveName "Bus" give "Async " followed by SignalNameOnPod(2).
                Draw.WaveNameControl(ChangingChannel).Text = "Async " & SavedVariable.SignalNameOnPod(SavedVariable.TxAsyncSignal(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            ' DataBits takes the number in the button name: 6, 7, 8, 9, 10 or 20. If no button is
            ' checked, the earlier value stays.
            If (ChannelView.ASYNC6.IsChecked = True) Then
                SavedVariable.DataBits(ChangingChannel) = 6
            End If
            If (ChannelView.ASYNC7.IsChecked = True) Then
                SavedVariable.DataBits(ChangingChannel) = 7
            End If
            If (ChannelView.ASYNC8.IsChecked = True) Then
                SavedVariable.DataBits(ChangingChannel) = 8
            End If
            If (ChannelView.ASYNC9.IsChecked = True) Then
                SavedVariable.DataBits(ChangingChannel) = 9
            End If
            If (ChannelView.ASYNC10.IsChecked = True) Then
                SavedVariable.DataBits(ChangingChannel) = 10
            End If
            If (ChannelView.ASYNC20.IsChecked = True) Then
                SavedVariable.DataBits(ChangingChannel) = 20
            End If
            ' The parity codes are none 0, mark 1, space 2, even 3 and odd 4. The buttons are
            ' tested in a different order from their codes, which makes no difference when exactly
            ' one is checked.
            If (ChannelView.ASYNCParityNone.IsChecked = True) Then
                SavedVariable.Parity(ChangingChannel) = 0
            End If
            If (ChannelView.ASYNCParityOdd.IsChecked = True) Then
                SavedVariable.Parity(ChangingChannel) = 4
            End If
            If (ChannelView.ASYNCParityEven.IsChecked = True) Then
                SavedVariable.Parity(ChangingChannel) = 3

            End If
            If (ChannelView.ASYNCParityMark.IsChecked = True) Then
                SavedVariable.Parity(ChangingChannel) = 1
            End If
            If (ChannelView.ASYNCParitySpace.IsChecked = True) Then
                SavedVariable.Parity(ChangingChannel) = 2
            End If
            ' HexVal is set to False every time an async channel is saved, whatever it held
            ' before. No button on this window changes it.
            SavedVariable.HexVal(ChangingChannel) = False

            If (ChannelView.ASYNCDecimal.IsChecked = True) Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If (ChannelView.ASYNCBinary.IsChecked = True) Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If (ChannelView.ASYNCHex.IsChecked = True) Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If (ChannelView.ASYNCASCII.IsChecked = True) Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If

            ' Invert stores 1 or 0, and msbfirst stores True for MSB first. These read the buttons
            ' ending in 1 (SerialMSBFirst1, SerialLSBfirst1), not the SerialMSBFirst and
            ' SerialLSBfirst buttons used by the Serial block.
            If ChannelView.ASYNCInvertOn.IsChecked = True Then
                SavedVariable.Invert(ChangingChannel) = 1
            End If
            If ChannelView.ASYNCInvertOff.IsChecked = True Then
                SavedVariable.Invert(ChangingChannel) = 0
            End If
            If ChannelView.SerialMSBFirst1.IsChecked = True Then
                SavedVariable.msbfirst(ChangingChannel) = True
            End If
            If ChannelView.SerialLSBfirst1.IsChecked = True Then
                SavedVariable.msbfirst(ChangingChannel) = False
            End If
            ' BaudRate goes through Val, so "9600" stores 9600 and text with no leading number
            ' stores 0. CInt then rounds half to even and throws OverflowException outside the
            ' Integer range.
            SavedVariable.BaudRate(ChangingChannel) = CInt(Val(ChannelView.Baud.Text))

        End If

        ' PS2 mode, BusType 11. It reads the clock group first, so the clock line becomes
        ' WaveSignals, PS2ClockSignals and the label source. The data group is read next for
        ' PS2DataSignal.
        If (PS2Bus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 2
            SavedVariable.BusType(ChangingChannel) = 11
            If (PS2CLOCKS0.IsChecked) Then
                SavedBits = 0
            End If
            If (PS2CLOCKS1.IsChecked) Then
                SavedBits = 1
            End If
            If (PS2CLOCKS2.IsChecked) Then
                SavedBits = 2
            End If
            If (PS2CLOCKS3.IsChecked) Then
                SavedBits = 3
            End If
            If (PS2CLOCKS4.IsChecked) Then
                SavedBits = 4
            End If
            If (PS2CLOCKS5.IsChecked) Then
                SavedBits = 5
            End If
            If (PS2CLOCKS6.IsChecked) Then
                SavedBits = 6
            End If
            If (PS2CLOCKS7.IsChecked) Then
                SavedBits = 7
            End If
            If (PS2CLOCKS8.IsChecked) Then
                SavedBits = 8
            End If
            If (PS2CLOCKS9.IsChecked) Then
                SavedBits = 9
            End If
            If (PS2CLOCKSA.IsChecked) Then
                SavedBits = 10
            End If
            If (PS2CLOCKSB.IsChecked) Then
                SavedBits = 11
            End If
            If (PS2CLOCKSC.IsChecked) Then
                SavedBits = 12
            End If
            If (PS2CLOCKSD.IsChecked) Then
                SavedBits = 13
            End If
            If (PS2CLOCKSE.IsChecked) Then
                SavedBits = 14
            End If
            If (PS2CLOCKSF.IsChecked) Then
                SavedBits = 15
            End If
            If (PS2CLOCKSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (PS2CLOCKSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            SavedVariable.PS2ClockSignals(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                ' Because the clock group is read first, the label names the clock line. Example:
                ' PS2CLOCKS1 checked with WaveName "Bus" gives "PS2 " followed by
                ' SignalNameOnPod(1).
                Draw.WaveNameControl(ChangingChannel).Text = "PS2 " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (PS2DATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (PS2DATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (PS2DATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (PS2DATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (PS2DATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (PS2DATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (PS2DATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (PS2DATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (PS2DATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (PS2DATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (PS2DATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (PS2DATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (PS2DATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (PS2DATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (PS2DATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (PS2DATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (PS2DATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (PS2DATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.PS2DataSignal(ChangingChannel) = SavedBits

            If ChannelView.PS2Decimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.PS2Binary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.PS2Hex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.PS2ASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If
        End If

        ' USB mode, BusType 1. The first group is stored as DPlusSignal and WaveSignals and names
        ' the label; the second group is stored as DMinusSignal. In the first group, buttons 11
        ' and 15 are named UsbDataOptionB and UsbDataOptionF, but they still map to indices 11 and
        ' 15.
        If (USBBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 1
            If (USBDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (USBDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (USBDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (USBDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (USBDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (USBDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (USBDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (USBDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (USBDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (USBDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (USBDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (UsbDataOptionB.IsChecked) Then
                SavedBits = 11
            End If
            If (USBDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (USBDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (USBDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (UsbDataOptionF.IsChecked) Then
                SavedBits = 15
            End If
            If (USBDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (USBDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits

            SavedVariable.DPlusSignal(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "USB " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (USBDATA2S0.IsChecked) Then
                SavedBits = 0
            End If
            If (USBDATA2S1.IsChecked) Then
                SavedBits = 1
            End If
            If (USBDATA2S2.IsChecked) Then
                SavedBits = 2
            End If
            If (USBDATA2S3.IsChecked) Then
                SavedBits = 3
            End If
            If (USBDATA2S4.IsChecked) Then
                SavedBits = 4
            End If
            If (USBDATA2S5.IsChecked) Then
                SavedBits = 5
            End If
            If (USBDATA2S6.IsChecked) Then
                SavedBits = 6
            End If
            If (USBDATA2S7.IsChecked) Then
                SavedBits = 7
            End If
            If (USBDATA2S8.IsChecked) Then
                SavedBits = 8
            End If
            If (USBDATA2S9.IsChecked) Then
                SavedBits = 9
            End If
            If (USBDATA2SA.IsChecked) Then
                SavedBits = 10
            End If
            If (USBDATA2SB.IsChecked) Then
                SavedBits = 11
            End If
            If (USBDATA2SC.IsChecked) Then
                SavedBits = 12
            End If
            If (USBDATA2SD.IsChecked) Then
                SavedBits = 13
            End If
            If (USBDATA2SE.IsChecked) Then
                SavedBits = 14
            End If
            If (USBDATA2SF.IsChecked) Then
                SavedBits = 15
            End If
            If (USBDATA2SCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (USBDATA2SCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.DMinusSignal(ChangingChannel) = SavedBits

            ' USBSpeed stores 0 for low and 1 for full. If neither button is checked, it stays
            ' unchanged.
            If (ChannelView.USBLowSpeed.IsChecked = True) Then
                SavedVariable.USBSpeed(ChangingChannel) = 0 'low speed
            End If
            If (ChannelView.USBFullSpeed.IsChecked = True) Then
                SavedVariable.USBSpeed(ChangingChannel) = 1 'full speed
            End If
            ' An empty box stores 999, because Val would turn "" into 0. This keeps an address
            ' that was not given apart from a typed 0. Text that is not empty goes through Val and
            ' CShort, so "5" stores 5 and "5x" also stores 5.
            If ChannelView.USBAddress.Text = "" Then
                SavedVariable.USBAddr(ChangingChannel) = 999
            Else
                SavedVariable.USBAddr(ChangingChannel) = CShort(Val(ChannelView.USBAddress.Text))
            End If
            ' The endpoint follows the same rule: empty text stores 999, and any other text stores
            ' its leading number.
            If ChannelView.USBEndpoint.Text = "" Then
                SavedVariable.USBEndpoint(ChangingChannel) = 999
            Else
                SavedVariable.USBEndpoint(ChangingChannel) = CShort(Val(ChannelView.USBEndpoint.Text))
            End If


            If ChannelView.USBDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.USBBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.USBHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.USBASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If

        End If

        ' CAN mode, BusType 2. It reads one signal group into CanSignal and WaveSignals and builds
        ' the label from it. It then stores the bit rate, the ID range and the radix.
        If (CANBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 2
            If (CANDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (CANDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (CANDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (CANDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (CANDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (CANDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (CANDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (CANDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (CANDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (CANDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (CANDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (CANDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (CANDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (CANDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (CANDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (CANDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (CANDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (CANDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits

            SavedVariable.CanSignal(ChangingChannel) = SavedBits

            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "CAN " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            ' BitRate is read as a decimal through Val, like BaudRate. The two ID bounds are read
            ' as hex by adding the "&h" prefix before Val, so "7FF" stores 2047 and "10" stores
            ' 16.
            SavedVariable.BitRate(ChangingChannel) = CInt(Val(ChannelView.CANBitRate.Text))
            SavedVariable.MinID(ChangingChannel) = CInt(Val("&h" & ChannelView.CANMinID.Text))
            SavedVariable.MaxID(ChangingChannel) = CInt(Val("&h" & ChannelView.CANMaxID.Text))

            If ChannelView.CANDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.CANBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.CANHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.CANASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If
        End If

        ' I2S mode, BusType 8, reads three groups in order. Data (I2SDATAS*) goes to WaveSignals,
        ' I2SDataSignal and the label; clock (I2SSCKS*) goes to I2SClkSignal; word select (I2SS*)
        ' goes to I2SWordSelectSignal.
        If (I2SBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 8
            If (I2SDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (I2SDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (I2SDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (I2SDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (I2SDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (I2SDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (I2SDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (I2SDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (I2SDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (I2SDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (I2SDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (I2SDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (I2SDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (I2SDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (I2SDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (I2SDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (I2SDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (I2SDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits

            SavedVariable.I2SDataSignal(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "I2S " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (I2SSCKS0.IsChecked) Then
                SavedBits = 0
            End If
            If (I2SSCKS1.IsChecked) Then
                SavedBits = 1
            End If
            If (I2SSCKS2.IsChecked) Then
                SavedBits = 2
            End If
            If (I2SSCKS3.IsChecked) Then
                SavedBits = 3
            End If
            If (I2SSCKS4.IsChecked) Then
                SavedBits = 4
            End If
            If (I2SSCKS5.IsChecked) Then
                SavedBits = 5
            End If
            If (I2SSCKS6.IsChecked) Then
                SavedBits = 6
            End If
            If (I2SSCKS7.IsChecked) Then
                SavedBits = 7
            End If
            If (I2SSCKS8.IsChecked) Then
                SavedBits = 8
            End If
            If (I2SSCKS9.IsChecked) Then
                SavedBits = 9
            End If
            If (I2SSCKSA.IsChecked) Then
                SavedBits = 10
            End If
            If (I2SSCKSB.IsChecked) Then
                SavedBits = 11
            End If
            If (I2SSCKSC.IsChecked) Then
                SavedBits = 12
            End If
            If (I2SSCKSD.IsChecked) Then
                SavedBits = 13
            End If
            If (I2SSCKSE.IsChecked) Then
                SavedBits = 14
            End If
            If (I2SSCKSF.IsChecked) Then
                SavedBits = 15
            End If
            If (I2SSCKSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (I2SSCKSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.I2SClkSignal(ChangingChannel) = SavedBits

            If (I2SS0.IsChecked) Then
                SavedBits = 0
            End If
            If (I2SS1.IsChecked) Then
                SavedBits = 1
            End If
            If (I2SS2.IsChecked) Then
                SavedBits = 2
            End If
            If (I2SS3.IsChecked) Then
                SavedBits = 3
            End If
            If (I2SS4.IsChecked) Then
                SavedBits = 4
            End If
            If (I2SS5.IsChecked) Then
                SavedBits = 5
            End If
            If (I2SS6.IsChecked) Then
                SavedBits = 6
            End If
            If (I2SS7.IsChecked) Then
                SavedBits = 7
            End If
            If (I2SS8.IsChecked) Then
                SavedBits = 8
            End If
            If (I2SS9.IsChecked) Then
                SavedBits = 9
            End If
            If (I2SSA.IsChecked) Then
                SavedBits = 10
            End If
            If (I2SSB.IsChecked) Then
                SavedBits = 11
            End If
            If (I2SSC.IsChecked) Then
                SavedBits = 12
            End If
            If (I2SSD.IsChecked) Then
                SavedBits = 13
            End If
            If (I2SSE.IsChecked) Then
                SavedBits = 14
            End If
            If (I2SSF.IsChecked) Then
                SavedBits = 15
            End If
            If (I2SSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (I2SSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.I2SWordSelectSignal(ChangingChannel) = SavedBits
            ' ClockEdge and AlignEdge store 1 for rising and 0 for falling. Each pair is two
            ' separate tests, so if neither button of a pair is checked, the old value stays.
            If ChannelView.I2SRising.IsChecked = True Then
                SavedVariable.ClockEdge(ChangingChannel) = 1
            End If
            If ChannelView.I2SFalling.IsChecked = True Then
                SavedVariable.ClockEdge(ChangingChannel) = 0
            End If
            If ChannelView.I2S2Rising.IsChecked = True Then
                SavedVariable.AlignEdge(ChangingChannel) = 1
            End If
            If ChannelView.I2S2Falling.IsChecked = True Then
                SavedVariable.AlignEdge(ChangingChannel) = 0
            End If
            If (ChannelView.I2SMSBFirst.IsChecked = True) Then
                SavedVariable.msbfirst(ChangingChannel) = True
            End If
            If (ChannelView.I2SLSBfirst.IsChecked = True) Then
                SavedVariable.msbfirst(ChangingChannel) = False
            End If
            ' BitsPerValue and SerialBitOffset store the SelectedIndex of their lists, which is
            ' the position of the chosen entry, not its text. Example: the third entry stores 2.
            ' With nothing selected, WPF reports −1.
            SavedVariable.BitsPerValue(ChangingChannel) = ChannelView.I2SBits.SelectedIndex
            SavedVariable.SerialBitOffset(ChangingChannel) = ChannelView.I2SOffest.SelectedIndex
            If ChannelView.I2SDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.I2SBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.I2SHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.I2SASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If
        End If

        ' Serial mode, BusType 9. Data (SerialDATAS*) goes to SerialChannel and WaveSignals and
        ' names the label; clock (SerialSCKS*) goes to ClockChannel; the align group (SerialS*)
        ' goes to AlignChannel.
        If (SerialBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 9
            If (SerialDATAS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SerialDATAS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SerialDATAS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SerialDATAS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SerialDATAS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SerialDATAS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SerialDATAS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SerialDATAS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SerialDATAS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SerialDATAS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SerialDATASA.IsChecked) Then
                SavedBits = 10
            End If
            If (SerialDATASB.IsChecked) Then
                SavedBits = 11
            End If
            If (SerialDATASC.IsChecked) Then
                SavedBits = 12
            End If
            If (SerialDATASD.IsChecked) Then
                SavedBits = 13
            End If
            If (SerialDATASE.IsChecked) Then
                SavedBits = 14
            End If
            If (SerialDATASF.IsChecked) Then
                SavedBits = 15
            End If
            If (SerialDATASCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SerialDATASCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits

            SavedVariable.SerialChannel(ChangingChannel) = SavedBits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "Serial " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If (SerialSCKS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SerialSCKS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SerialSCKS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SerialSCKS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SerialSCKS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SerialSCKS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SerialSCKS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SerialSCKS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SerialSCKS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SerialSCKS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SerialSCKSA.IsChecked) Then
                SavedBits = 10
            End If
            If (SerialSCKSB.IsChecked) Then
                SavedBits = 11
            End If
            If (SerialSCKSC.IsChecked) Then
                SavedBits = 12
            End If
            If (SerialSCKSD.IsChecked) Then
                SavedBits = 13
            End If
            If (SerialSCKSE.IsChecked) Then
                SavedBits = 14
            End If
            If (SerialSCKSF.IsChecked) Then
                SavedBits = 15
            End If
            If (SerialSCKSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SerialSCKSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.ClockChannel(ChangingChannel) = SavedBits

            If (SerialS0.IsChecked) Then
                SavedBits = 0
            End If
            If (SerialS1.IsChecked) Then
                SavedBits = 1
            End If
            If (SerialS2.IsChecked) Then
                SavedBits = 2
            End If
            If (SerialS3.IsChecked) Then
                SavedBits = 3
            End If
            If (SerialS4.IsChecked) Then
                SavedBits = 4
            End If
            If (SerialS5.IsChecked) Then
                SavedBits = 5
            End If
            If (SerialS6.IsChecked) Then
                SavedBits = 6
            End If
            If (SerialS7.IsChecked) Then
                SavedBits = 7
            End If
            If (SerialS8.IsChecked) Then
                SavedBits = 8
            End If
            If (SerialS9.IsChecked) Then
                SavedBits = 9
            End If
            If (SerialSA.IsChecked) Then
                SavedBits = 10
            End If
            If (SerialSB.IsChecked) Then
                SavedBits = 11
            End If
            If (SerialSC.IsChecked) Then
                SavedBits = 12
            End If
            If (SerialSD.IsChecked) Then
                SavedBits = 13
            End If
            If (SerialSE.IsChecked) Then
                SavedBits = 14
            End If
            If (SerialSF.IsChecked) Then
                SavedBits = 15
            End If
            If (SerialSCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (SerialSCH2.IsChecked) Then
                SavedBits = 17
            End If
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.AlignChannel(ChangingChannel) = SavedBits

            If (ChannelView.SerialRising.IsChecked = True) Then
                SavedVariable.ClockEdge(ChangingChannel) = 1
            End If
            If (ChannelView.SerialFalling.IsChecked = True) Then
                SavedVariable.ClockEdge(ChangingChannel) = 0
            End If
            If (ChannelView.SerialAlignRising.IsChecked = True) Then
                SavedVariable.AlignEdge(ChangingChannel) = 1
            End If
            If (ChannelView.SerialAlignFalling.IsChecked = True) Then
                SavedVariable.AlignEdge(ChangingChannel) = 0
            End If
            If (ChannelView.SerialSignal.IsChecked = True) Then
                ' UseAlignChannel stores 1 for the SerialSignal button and 0 for the SerialValue
                ' button. Both the align line and AlignValue are stored, whichever button is
                ' chosen.
                SavedVariable.UseAlignChannel(ChangingChannel) = 1
            End If
            If (ChannelView.SerialValue.IsChecked = True) Then
                SavedVariable.UseAlignChannel(ChangingChannel) = 0
            End If

            If (ChannelView.SerialMSBFirst.IsChecked = True) Then
                SavedVariable.msbfirst(ChangingChannel) = True
            End If
            If (ChannelView.SerialLSBfirst.IsChecked = True) Then
                SavedVariable.msbfirst(ChangingChannel) = False
            End If
            SavedVariable.BitsPerValue(ChangingChannel) = ChannelView.SerialBits.SelectedIndex
            ' BitsPerValue follows the same SelectedIndex rule as in the I2S block. AlignValue is
            ' read as hex through the "&h" prefix, so "A5" stores 165.
            SavedVariable.AlignValue(ChangingChannel) = CInt(Val("&h" & ChannelView.SerialAlignValue.Text))
            If ChannelView.SerialDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.SerialBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.SerialHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.SerialASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If
        End If

        If (ParallelBus.IsSelected = True) Then
            ' Parallel mode, BusType 10. It takes one clock line from the ParallelCLOCK* group and
            ' any number of data lines from ChannelView's ParallelDATAS* boxes.
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 10

            'save the valid bits...now bits for clock are both cleared and saved, but clocks will be set first

            If (ParallelCLOCK0.IsChecked) Then
                SavedBits = 0
            End If
            If (ParallelCLOCK1.IsChecked) Then
                SavedBits = 1
            End If
            If (ParallelCLOCK2.IsChecked) Then
                SavedBits = 2
            End If
            If (ParallelCLOCK3.IsChecked) Then
                SavedBits = 3
            End If
            If (ParallelCLOCK4.IsChecked) Then
                SavedBits = 4
            End If
            If (ParallelCLOCK5.IsChecked) Then
                SavedBits = 5
            End If
            If (ParallelCLOCK6.IsChecked) Then
                SavedBits = 6
            End If
            If (ParallelCLOCK7.IsChecked) Then
                SavedBits = 7
            End If
            If (ParallelCLOCK8.IsChecked) Then
                SavedBits = 8
            End If
            If (ParallelCLOCK9.IsChecked) Then
                SavedBits = 9
            End If
            If (ParallelCLOCKA.IsChecked) Then
                SavedBits = 10
            End If
            If (ParallelCLOCKB.IsChecked) Then
                SavedBits = 11
            End If
            If (ParallelCLOCKC.IsChecked) Then
                SavedBits = 12
            End If
            If (ParallelCLOCKD.IsChecked) Then
                SavedBits = 13
            End If
            If (ParallelCLOCKE.IsChecked) Then
                SavedBits = 14
            End If
            If (ParallelCLOCKF.IsChecked) Then
                SavedBits = 15
            End If
            If (ParallelCLOCKCH1.IsChecked) Then
                SavedBits = 16
            End If
            If (ParallelCLOCKCH2.IsChecked) Then
                SavedBits = 17
            End If
            ' The clock index becomes WaveSignals, gets the membership flag and is stored in
            ' ClockSignals. It also names the label below.
            SavedVariable.WaveSignals(ChangingChannel) = SavedBits
            SavedVariable.SignalsInWave(ChangingChannel, SavedBits) = True

            SavedVariable.ClockSignals(ChangingChannel) = SavedBits

            Dim channelbits As Integer = 0
            Dim bit As Integer
            If (ChannelView.ParallelDATAS0.IsChecked) Then
                bit = 1
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS1.IsChecked) Then
                bit = 2
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS2.IsChecked) Then
                bit = 4
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS3.IsChecked) Then
                bit = 8
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS4.IsChecked) Then
                bit = 16
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS5.IsChecked) Then
                bit = 32
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS6.IsChecked) Then
                bit = 64
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS7.IsChecked) Then
                bit = 128
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS8.IsChecked) Then
                bit = 256
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATAS9.IsChecked) Then
                bit = 512
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASA.IsChecked) Then
                bit = 1024
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASB.IsChecked) Then
                bit = 2048
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASC.IsChecked) Then
                bit = 4096
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASD.IsChecked) Then
                bit = 8192
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASE.IsChecked) Then
                bit = 16384
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASF.IsChecked) Then
                bit = 32768
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASCH1.IsChecked) Then
                bit = 65536
                channelbits = channelbits Or (bit << 0)
            End If
            If (ChannelView.ParallelDATASCH2.IsChecked) Then
                bit = 131072
                channelbits = channelbits Or (bit << 0)
            End If
            SavedVariable.Channels(ChangingChannel) = channelbits
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                Draw.WaveNameControl(ChangingChannel).Text = "Parallel " & SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(ChangingChannel))
            End If
            SavedVariable.WaveName(ChangingChannel) = Draw.WaveNameControl(ChangingChannel).Text

            If ChannelView.ParallelRising.IsChecked = True Then
                SavedVariable.ClockEdge(ChangingChannel) = 1
            End If
            If ChannelView.ParallelFalling.IsChecked = True Then
                SavedVariable.ClockEdge(ChangingChannel) = 0
            End If


            If ChannelView.ParallelDecimal.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 10
            End If
            If ChannelView.ParallelBinary.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 2
            End If
            If ChannelView.ParallelHex.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 16
            End If
            If ChannelView.ParallelASCII.IsChecked = True Then
                SavedVariable.ASCII(ChangingChannel) = 1
            End If

        End If

        ' Search mode, BusType 201. Search_String is read only after SaveGUIToVariablesSearch
        ' returns, then joined into a tooltip for the channel.
        If (SearchBus.IsSelected = True) Then
            Draw.WavelineHeight(ChangingChannel) = 1
            SavedVariable.BusType(ChangingChannel) = 201
            SaveGUIToVariablesSearch()
            ' Here the name "Bus" is replaced with "Search" directly in WaveName, and the label
            ' control is not touched.
            If SavedVariable.WaveName(ChangingChannel) = "Bus" Then
                SavedVariable.WaveName(ChangingChannel) = "Search"
            End If
            Dim str As String = ""
            Dim count As Integer
            ' The 32 slots are scanned from 0 to 31, and empty strings are skipped. The first
            ' non-empty slot starts the text, and each later one is added after a "followed by"
            ' line. Example: slot 0 "A" and slot 2 "B" give A, followed by, B on three lines. If
            ' every slot is empty, the tooltip is an empty string.
            For count = 0 To 31
                If SavedVariable.Search_String(ChangingChannel, count) <> "" Then
                    If str = "" Then
                        str = SavedVariable.Search_String(ChangingChannel, count)
                    Else
                        str = str & vbCrLf & "followed by " & vbCrLf & SavedVariable.Search_String(ChangingChannel, count)
                    End If
                End If
            Next
            ' The tooltip text is stored on Draw, not on SavedVariable.
            Draw.WaveSearchToolTip(ChangingChannel) = str
        End If


        ' EvaluateBusses runs only after every bus block has written its arrays. The trigger loop
        ' below and the final redraw come after it.
        Call EvaluateBusses()

        'here we need to check if there is a trigger enabled on any same channel #, if so, change to same trigger, otherwise reset to no trigger
        For h As Integer = 0 To 31
            ' Only channels with BusType 0 (plain signals) are looked at. When one shows the same
            ' WaveSignals value as this channel, this channel takes its TriggerSetting, unless this
            ' channel is analog (BusType 100), whose WaveSignals is a channel selector. If several
            ' channels match, the last one in index order wins. If ChangingChannel is itself
            ' BusType 0 it also matches itself, which leaves its value unchanged. If nothing
            ' matches, the -1 set at the top stays.
            If SavedVariable.BusType(h) = 0 AndAlso SavedVariable.BusType(ChangingChannel) <> 100 Then 'is there a trigger set on this
                ' Example: channel 4 has BusType 0, WaveSignals 6 and TriggerSetting 2, and this
                ' channel is an SPI channel whose MOSI index is 6. This channel then receives
                ' TriggerSetting 2.
                If SavedVariable.WaveSignals(h) = SavedVariable.WaveSignals(ChangingChannel) Then
                    SavedVariable.TriggerSetting(ChangingChannel) = SavedVariable.TriggerSetting(h) 're-assign this one to same trigger
                End If
            End If
        Next
        ' ArrangeScreen and DrawWaves come last, so layout and drawing use the heights, names and
        ' triggers just stored. Arranging is still True during both calls.
        ArrangeScreen()
        DrawWaves()
    End Sub

End Class
