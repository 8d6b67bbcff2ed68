Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' Loads every stored setting for channel ChangingChannel into this window and into
    ''' ChannelView, then builds the 32 search event controls and starts the update timer.
    ''' ChangingChannel must already hold the channel being edited, because every lookup here is
    ''' indexed by it. This handler adds new search controls to SearchStack each time it runs, so it
    ''' is meant to run once per window.
    ''' </summary>
    Private Sub ChannelSettings_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Any exception from ExtendGlass is caught and replaced by a solid gray background, so the
        ' window still gets a visible background.
        Try
            VistaGlassHelper.ExtendGlass(Me, -1, -1, -1, -1)
        Catch
            Me.Background = Brushes.Gray
        End Try

        ' Hidden keeps the reserved layout space of these controls, so the rest of the window does
        ' not shift when pro features are off. Collapsed would remove the space.
        If SavedVariable.ProFeaturesEnabled = True Then
            PPWindow.Visibility = Windows.Visibility.Visible
            ' PPWindow and SearchBus always get the same visibility, both shown or both hidden.
            ' Only ProFeaturesEnabled decides it, and the stored bus type of the channel being
            ' edited plays no part.
            SearchBus.Visibility = Windows.Visibility.Visible
        Else
            PPWindow.Visibility = Windows.Visibility.Hidden
            ' Visibility is decided here apart from the enabled state, which the bus type check
            ' below sets. A hidden protocol control can still end up enabled, and a shown one
            ' disabled, because the two choices do not depend on each other.
            SearchBus.Visibility = Windows.Visibility.Hidden
        End If

        ' The stored protocol state and file are loaded before the enable check. A disabled
        ' control therefore still shows the saved choice rather than a blank.
        PPOn.IsChecked = SavedVariable.ProtocolOn(ChangingChannel)
        PPDefFile.Text = SavedVariable.ProtocolFile(ChangingChannel)
        ' These six codes are the ones the bus selection below maps to NoBus, AnalogBus,
        ' SpectrumBus, CustomBus, GraphBus and SearchBus. The protocol file controls are turned
        ' off for them. A new bus type that should also lack protocol support has to be added to
        ' this list as well as to the selection.
        If SavedVariable.BusType(ChangingChannel) = 0 Or SavedVariable.BusType(ChangingChannel) = 100 Or SavedVariable.BusType(ChangingChannel) = 300 Or SavedVariable.BusType(ChangingChannel) = 200 Or SavedVariable.BusType(ChangingChannel) = 202 Or SavedVariable.BusType(ChangingChannel) = 201 Then
            ' All four protocol controls are switched off together, so this method never leaves
            ' the file box, browse button, edit button and on switch partly enabled.
            PPOn.IsEnabled = False
            PPDefFile.IsEnabled = False
            PPBrowse.IsEnabled = False
            PPEdit.IsEnabled = False
        Else
            ' Every code outside the six listed above, including a code the selection below does
            ' not recognize, enables all four protocol controls.
            PPOn.IsEnabled = True
            PPDefFile.IsEnabled = True
            PPBrowse.IsEnabled = True
            PPEdit.IsEnabled = True
        End If

        SavedVariable.FenvaVikType = 9
        If SavedVariable.FenvaVikType = 6 Then
            EnableControls(&HFFFF, &H10, &H0)
        ElseIf SavedVariable.FenvaVikType = 9 Then
            EnableControls(&HFFFF, &H10, 2)
        ElseIf SavedVariable.FenvaVikType = 3 Then
            EnableControls(&HFFFF, &H8, &H0)
        ElseIf SavedVariable.FenvaVikType = 4 Then
            EnableControls(&HFFFF, &H8, &H0)
        ElseIf SavedVariable.FenvaVikType = 5 Then
            EnableControls(&HFFFF, &H8, &H0)
        ElseIf SavedVariable.FenvaVikType = 2 Then
            EnableControls(&HFFFF, &H8, &H0)
        ElseIf SavedVariable.FenvaVikType = 1 Then
            EnableControls(&HFFFF, &H8, &H0)
        ElseIf SavedVariable.FenvaVikType = 7 Then
            EnableControls(&HFFFF, &H8, &H0)
        End If

        ' Each bus type code selects one list entry. A code that is not in this list changes no
        ' selection.
        If SavedVariable.BusType(ChangingChannel) = 0 Then
            ' Codes 0, 100, 200, 201, 202 and 300 are the six handled as non-protocol types above.
            ' The low codes 1 to 12 each select one decoder entry, and those are the codes that
            ' leave the protocol file controls enabled.
            NoBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 100 Then
            AnalogBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 300 Then
            SpectrumBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 6 Then
            ' Each test compares BusType with one exact value, so the order of tests does not
            ' change the result. Any stored code selects at most one entry, even though 6 sits
            ' between 300 and 200 in the chain.
            SPIBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 200 Then
            CustomBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 202 Then
            GraphBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 3 Then
            I2CBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 4 Then
            AsyncBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 5 Then
            OneWireBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 1 Then
            USBBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 2 Then
            CANBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 11 Then
            PS2Bus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 7 Then
            SMBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 9 Then
            SerialBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 8 Then
            I2SBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 10 Then
            ParallelBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 12 Then
            SDIOBus.IsSelected = True
        ElseIf SavedVariable.BusType(ChangingChannel) = 201 Then
            ' Code 201 selects SearchBus even when the pro features check above has hidden it. A
            ' hidden item can still be the selected one, so the list then holds a selection the
            ' user cannot see.
            SearchBus.IsSelected = True
        End If

        ' Hex is checked for every decoder before the stored format is applied. A format code
        ' other than 10, 2, 1 or 16 therefore leaves Hex as the choice.
        ChannelView.ASYNCHex.IsChecked = True
        ChannelView.CANHex.IsChecked = True
        ' The default runs through every decoder's Hex option before any stored format is read.
        ' Each decoder therefore starts from the same known choice, whatever the controls held
        ' when the window was built.
        ChannelView.I2CHex.IsChecked = True
        ChannelView.I2SHex.IsChecked = True
        ChannelView.USBHex.IsChecked = True
        ChannelView.SPIHex.IsChecked = True
        ChannelView.OneWireHex.IsChecked = True
        ChannelView.SerialHex.IsChecked = True
        ChannelView.ParallelHex.IsChecked = True
        ChannelView.PS2Hex.IsChecked = True
        ChannelView.SMBusHex.IsChecked = True
        ' ParallelHex1 gets the same stored format as ParallelHex. The same holds for
        ' ParallelDecimal1, ParallelBinary1 and ParallelASCII1 in the blocks below, so both
        ' parallel sets always load the same choice.
        ChannelView.ParallelHex1.IsChecked = True
        ChannelView.SDIOHex.IsChecked = True
        ' GraphHex is the only Graph format control in the default. The Graph decoder gets Decimal
        ' for code 10 and keeps Hex for every other code, because the binary and ASCII blocks have
        ' no Graph entry.
        ChannelView.GraphHex.IsChecked = True

        ' The four blocks that follow compare the same stored value with different constants, so
        ' at most one of them runs after the Hex default. For example, a stored 10 runs only the
        ' Decimal block, and a stored 7 runs none.
        If SavedVariable.ASCII(ChangingChannel) = 10 Then
            ' For code 10, all 14 decoders that received Hex in the default get Decimal, Graph
            ' included, so no decoder is left showing Hex.
            ChannelView.ASYNCDecimal.IsChecked = True
            ChannelView.CANDecimal.IsChecked = True
            ChannelView.I2CDecimal.IsChecked = True
            ChannelView.I2SDecimal.IsChecked = True
            ChannelView.USBDecimal.IsChecked = True
            ChannelView.SPIDecimal.IsChecked = True
            ChannelView.OneWireDecimal.IsChecked = True
            ChannelView.SerialDecimal.IsChecked = True
            ChannelView.ParallelDecimal.IsChecked = True
            ChannelView.PS2Decimal.IsChecked = True
            ChannelView.SMBusDecimal.IsChecked = True
            ChannelView.SDIODecimal.IsChecked = True
            ChannelView.ParallelDecimal1.IsChecked = True
            ChannelView.GraphDecimal.IsChecked = True
        End If
        ' The binary and ASCII blocks have no Graph control. For codes 2 and 1, GraphHex keeps the
        ' value set above.
        If SavedVariable.ASCII(ChangingChannel) = 2 Then
            ' The binary block sets 13 controls, one for each decoder except Graph. SDIO comes
            ' earlier in this block than in the Decimal block, but the order of these assignments
            ' does not change the result.
            ChannelView.ASYNCBinary.IsChecked = True
            ChannelView.CANBinary.IsChecked = True
            ChannelView.I2CBinary.IsChecked = True
            ChannelView.I2SBinary.IsChecked = True
            ChannelView.USBBinary.IsChecked = True
            ChannelView.SPIBinary.IsChecked = True
            ChannelView.SDIOBinary.IsChecked = True
            ChannelView.OneWireBinary.IsChecked = True
            ChannelView.SerialBinary.IsChecked = True
            ChannelView.ParallelBinary.IsChecked = True
            ChannelView.PS2Binary.IsChecked = True
            ChannelView.SMBusBinary.IsChecked = True
            ChannelView.ParallelBinary1.IsChecked = True
        End If
        If SavedVariable.ASCII(ChangingChannel) = 1 Then
            ' Code 1 selects text display for the same 13 decoders as the binary block. Graph is
            ' left out here as well.
            ChannelView.ASYNCASCII.IsChecked = True
            ChannelView.CANASCII.IsChecked = True
            ChannelView.I2CASCII.IsChecked = True
            ChannelView.I2SASCII.IsChecked = True
            ChannelView.USBASCII.IsChecked = True
            ChannelView.SPIASCII.IsChecked = True
            ChannelView.SDIOASCII.IsChecked = True
            ChannelView.OneWireASCII.IsChecked = True
            ChannelView.SerialASCII.IsChecked = True
            ChannelView.ParallelASCII.IsChecked = True
            ChannelView.PS2ASCII.IsChecked = True
            ChannelView.SMBusASCII.IsChecked = True
            ChannelView.ParallelASCII1.IsChecked = True
        End If
        ' Code 16 re-checks the same Hex controls as the default above. It changes nothing beyond
        ' the default, but it keeps the four codes in matching form.
        If SavedVariable.ASCII(ChangingChannel) = 16 Then
            ChannelView.ASYNCHex.IsChecked = True
            ChannelView.CANHex.IsChecked = True
            ChannelView.I2CHex.IsChecked = True
            ChannelView.I2SHex.IsChecked = True
            ChannelView.USBHex.IsChecked = True
            ChannelView.SPIHex.IsChecked = True
            ChannelView.SDIOHex.IsChecked = True
            ChannelView.OneWireHex.IsChecked = True
            ChannelView.SerialHex.IsChecked = True
            ChannelView.ParallelHex.IsChecked = True
            ChannelView.PS2Hex.IsChecked = True
            ChannelView.SMBusHex.IsChecked = True
            ChannelView.ParallelHex1.IsChecked = True
            ChannelView.GraphHex.IsChecked = True
        End If


        ' WaveSignals is a bit mask here: bit 0 is CH1 and bit 1 is CH2. For example, 3 checks
        ' both and 2 checks only CH2.
        If (SavedVariable.WaveSignals(ChangingChannel) And 1) <> 0 Then ChannelView.SlotCheckCh1.IsChecked = True Else ChannelView.SlotCheckCh1.IsChecked = False
        ' These two boxes are set from the WaveSignals mask, but the SignalsInWave lines further
        ' down write SlotCheckCh1 and SlotCheckCh2 again. The values from those later lines are
        ' the ones the boxes keep.
        If (SavedVariable.WaveSignals(ChangingChannel) And 2) <> 0 Then ChannelView.SlotCheckCh2.IsChecked = True Else ChannelView.SlotCheckCh2.IsChecked = False

        ' The spectrum channel is a bit mask in the same form: bit 0 is CH1 and bit 1 is CH2.
        If (SavedVariable.SpectrumAnalyzerChannel(ChangingChannel) And 1) <> 0 Then ChannelView.SpectrumCH1.IsChecked = True Else ChannelView.SpectrumCH1.IsChecked = False
        ' SpectrumCH1 and SpectrumCH2 are independent. A stored 0 clears both, and a stored 3
        ' checks both, so the spectrum can be set to use either channel, both or neither.
        If (SavedVariable.SpectrumAnalyzerChannel(ChangingChannel) And 2) <> 0 Then ChannelView.SpectrumCH2.IsChecked = True Else ChannelView.SpectrumCH2.IsChecked = False

        ' Average wins over peak. If both flags are stored as True, the view loads as average, and
        ' normal is used only when neither is set.
        If SavedVariable.SpectrumAverageOn(ChangingChannel) = True Then
            ' Each branch writes all three view options, True or False. The result therefore does
            ' not depend on what the controls held before this handler ran.
            ChannelView.ViewNormal.IsChecked = False
            ChannelView.ViewPeak.IsChecked = False
            ChannelView.ViewAverage.IsChecked = True

        ElseIf SavedVariable.SpectrumMaxOn(ChangingChannel) = True Then
            ChannelView.ViewNormal.IsChecked = False
            ChannelView.ViewPeak.IsChecked = True
            ChannelView.ViewAverage.IsChecked = False

        Else
            ' Normal is the fallback and is reached only when both SpectrumAverageOn and
            ' SpectrumMaxOn are False for this channel.
            ChannelView.ViewNormal.IsChecked = True
            ChannelView.ViewPeak.IsChecked = False
            ChannelView.ViewAverage.IsChecked = False
        End If


        ' SpectrumWindow codes are 1 rectangular, 2 Hann, 3 Hamming, 4 flat top and 5 Blackman.
        ' Each line sets its control explicitly, so any other value leaves all five unchecked.
        If SavedVariable.SpectrumWindow(ChangingChannel) = 1 Then WindowRect.IsChecked = True Else WindowRect.IsChecked = False
        ' A stored 0 or a value above 5 reaches none of these five tests as True. All five window
        ' options then stay unchecked, and nothing falls back to a default.
        If SavedVariable.SpectrumWindow(ChangingChannel) = 2 Then WindowHann.IsChecked = True Else WindowHann.IsChecked = False
        If SavedVariable.SpectrumWindow(ChangingChannel) = 3 Then WindowHamm.IsChecked = True Else WindowHamm.IsChecked = False
        If SavedVariable.SpectrumWindow(ChangingChannel) = 4 Then WindowFlattop.IsChecked = True Else WindowFlattop.IsChecked = False
        If SavedVariable.SpectrumWindow(ChangingChannel) = 5 Then WindowBlackman.IsChecked = True Else WindowBlackman.IsChecked = False

        ' SignalToggle0 is checked here, and the next step writes it again from SignalsInWave
        ' index 0. Its final state therefore comes from the stored value alone.
        ChannelView.SignalToggle0.IsChecked = True
        ' SignalsInWave is indexed 0 to 17 in the same order as the signal selectors. Index 10 is
        ' SSSA and index 14 is SSSE, while their neighbors use SlotCheck names. Indexes 16 and 17
        ' drive CH1 and CH2.
        If SavedVariable.SignalsInWave(ChangingChannel, 0) Then ChannelView.SignalToggle0.IsChecked = True Else ChannelView.SignalToggle0.IsChecked = False
        ' Each line here sets its box to True or False outright. Unlike the single-choice
        ' selectors further down, any mix of the 18 signals can be checked at once.
        If SavedVariable.SignalsInWave(ChangingChannel, 1) Then ChannelView.SignalToggle1.IsChecked = True Else ChannelView.SignalToggle1.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 2) Then ChannelView.SignalToggle2.IsChecked = True Else ChannelView.SignalToggle2.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 3) Then ChannelView.SignalToggle3.IsChecked = True Else ChannelView.SignalToggle3.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 4) Then ChannelView.SignalToggle4.IsChecked = True Else ChannelView.SignalToggle4.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 5) Then ChannelView.SignalToggle5.IsChecked = True Else ChannelView.SignalToggle5.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 6) Then ChannelView.SignalToggle6.IsChecked = True Else ChannelView.SignalToggle6.IsChecked = False
        ' From index 7 the controls switch from SignalToggle names to SlotCheck names. The index,
        ' not the control name, decides which stored entry each control reflects, so reordering
        ' these lines would show the wrong signals.
        If SavedVariable.SignalsInWave(ChangingChannel, 7) Then ChannelView.SlotCheck7.IsChecked = True Else ChannelView.SlotCheck7.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 8) Then ChannelView.SlotCheck8.IsChecked = True Else ChannelView.SlotCheck8.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 9) Then ChannelView.SlotCheck9.IsChecked = True Else ChannelView.SlotCheck9.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 10) Then ChannelView.SSSA.IsChecked = True Else ChannelView.SSSA.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 11) Then ChannelView.SlotCheckB.IsChecked = True Else ChannelView.SlotCheckB.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 12) Then ChannelView.SlotCheckC.IsChecked = True Else ChannelView.SlotCheckC.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 13) Then ChannelView.SlotCheckD.IsChecked = True Else ChannelView.SlotCheckD.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 14) Then ChannelView.SSSE.IsChecked = True Else ChannelView.SSSE.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 15) Then ChannelView.SlotCheckF.IsChecked = True Else ChannelView.SlotCheckF.IsChecked = False
        ' These last two lines run after the WaveSignals mask lines near the top of the method.
        ' SignalsInWave indexes 16 and 17 therefore decide the final state of SlotCheckCh1 and
        ' SlotCheckCh2, and the bits of the earlier mask are overwritten.
        If SavedVariable.SignalsInWave(ChangingChannel, 16) Then ChannelView.SlotCheckCh1.IsChecked = True Else ChannelView.SlotCheckCh1.IsChecked = False
        If SavedVariable.SignalsInWave(ChangingChannel, 17) Then ChannelView.SlotCheckCh2.IsChecked = True Else ChannelView.SlotCheckCh2.IsChecked = False

        ' ShowVal picks one of two options. False or anything other than True checks ShowValOff.
        If SavedVariable.ShowVal(ChangingChannel) = True Then
            ' ShowVal is compared with True, so only a stored True checks ShowValOn. Every other
            ' stored value goes to ShowValOff.
            ChannelView.ShowValOn.IsChecked = True
        Else
            ChannelView.ShowValOff.IsChecked = True
        End If
        ' OWS0 is checked first so that a stored value outside 0 to 17 still leaves a choice
        ' shown. The test for 0 on the next line then repeats the same assignment.
        ChannelView.OWS0.IsChecked = True
        ' Values 0 to 15 go to the options whose last character is that value as a hex digit, and
        ' 16 and 17 go to CH1 and CH2. For example, 12 checks OWSC and 16 checks OWSCH1. Every
        ' selector below uses this 0 to 17 scheme.
        If SavedVariable.OneWireSignal(ChangingChannel) = 0 Then ChannelView.OWS0.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 1 Then ChannelView.OWS1.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 2 Then ChannelView.OWS2.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 3 Then ChannelView.OWS3.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 4 Then ChannelView.OWS4.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 5 Then ChannelView.OWS5.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 6 Then ChannelView.OWS6.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 7 Then ChannelView.OWS7.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 8 Then ChannelView.OWS8.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 9 Then ChannelView.OWS9.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 10 Then ChannelView.OWSA.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 11 Then ChannelView.OWSB.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 12 Then ChannelView.OWSC.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 13 Then ChannelView.OWSD.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 14 Then ChannelView.OWSE.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 15 Then ChannelView.OWSF.IsChecked = True

        ' Values 16 and 17 leave the hex digit naming and go to the CH1 and CH2 options. These are
        ' the same two extra signals that SignalsInWave indexes 16 and 17 refer to.
        If SavedVariable.OneWireSignal(ChangingChannel) = 16 Then ChannelView.OWSCH1.IsChecked = True
        If SavedVariable.OneWireSignal(ChangingChannel) = 17 Then ChannelView.OWSCH2.IsChecked = True

        ' The I2C data selector follows the same pattern: I2CDATAS0 is the default, then the
        ' options follow 0 to F by value, then CH1 and CH2 for 16 and 17. For example, SDASignal =
        ' 14 checks I2CDATASE.
        ChannelView.I2CDATAS0.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 0 Then ChannelView.I2CDATAS0.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 1 Then ChannelView.I2CDATAS1.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 2 Then ChannelView.I2CDATAS2.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 3 Then ChannelView.I2CDATAS3.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 4 Then ChannelView.I2CDATAS4.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 5 Then ChannelView.I2CDATAS5.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 6 Then ChannelView.I2CDATAS6.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 7 Then ChannelView.I2CDATAS7.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 8 Then ChannelView.I2CDATAS8.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 9 Then ChannelView.I2CDATAS9.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 10 Then ChannelView.I2CDATASA.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 11 Then ChannelView.I2CDATASB.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 12 Then ChannelView.I2CDATASC.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 13 Then ChannelView.I2CDATASD.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 14 Then ChannelView.I2CDATASE.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 15 Then ChannelView.I2CDATASF.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 16 Then ChannelView.I2CDATASCH1.IsChecked = True
        If SavedVariable.SDASignal(ChangingChannel) = 17 Then ChannelView.I2CDATASCH2.IsChecked = True

        ' The I2C clock selector reads SCLSignal, a stored value separate from SDASignal. Data and
        ' clock can therefore point at different signals, and nothing in this method stops both
        ' from naming the same one.
        ChannelView.I2CSCKS0.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 0 Then ChannelView.I2CSCKS0.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 1 Then ChannelView.I2CSCKS1.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 2 Then ChannelView.I2CSCKS2.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 3 Then ChannelView.I2CSCKS3.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 4 Then ChannelView.I2CSCKS4.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 5 Then ChannelView.I2CSCKS5.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 6 Then ChannelView.I2CSCKS6.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 7 Then ChannelView.I2CSCKS7.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 8 Then ChannelView.I2CSCKS8.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 9 Then ChannelView.I2CSCKS9.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 10 Then ChannelView.I2CSCKSA.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 11 Then ChannelView.I2CSCKSB.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 12 Then ChannelView.I2CSCKSC.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 13 Then ChannelView.I2CSCKSD.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 14 Then ChannelView.I2CSCKSE.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 15 Then ChannelView.I2CSCKSF.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 16 Then ChannelView.I2CSCKSCH1.IsChecked = True
        If SavedVariable.SCLSignal(ChangingChannel) = 17 Then ChannelView.I2CSCKSCH2.IsChecked = True

        'Start SDIO decoder properties window
        ChannelView.ChannelRadio0.IsChecked = True
        ' SDIO options are numbered ChannelRadio0 to ChannelRadio107 in six runs of 18, one run
        ' for each stored SDIO signal. Run k starts at ChannelRadio(18 * k), and the clock run
        ' comes first, so a clock value v checks ChannelRadio(v).
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 0 Then ChannelView.ChannelRadio0.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 1 Then ChannelView.ChannelRadio1.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 2 Then ChannelView.ChannelRadio2.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 3 Then ChannelView.ChannelRadio3.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 4 Then ChannelView.ChannelRadio4.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 5 Then ChannelView.ChannelRadio5.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 6 Then ChannelView.ChannelRadio6.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 7 Then ChannelView.ChannelRadio7.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 8 Then ChannelView.ChannelRadio8.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 9 Then ChannelView.ChannelRadio9.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 10 Then ChannelView.ChannelRadio10.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 11 Then ChannelView.ChannelRadio11.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 12 Then ChannelView.ChannelRadio12.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 13 Then ChannelView.ChannelRadio13.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 14 Then ChannelView.ChannelRadio14.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 15 Then ChannelView.ChannelRadio15.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 16 Then ChannelView.ChannelRadio16.IsChecked = True
        If SavedVariable.SDIO_Clksignal(ChangingChannel) = 17 Then ChannelView.ChannelRadio17.IsChecked = True

        ' The command run starts at ChannelRadio18, and it is checked first as this run's default.
        ' A stored value v checks ChannelRadio(18 + v), so SDIO_CMDsignal = 5 checks
        ' ChannelRadio23.
        ChannelView.ChannelRadio18.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 0 Then ChannelView.ChannelRadio18.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 1 Then ChannelView.ChannelRadio19.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 2 Then ChannelView.ChannelRadio20.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 3 Then ChannelView.ChannelRadio21.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 4 Then ChannelView.ChannelRadio22.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 5 Then ChannelView.ChannelRadio23.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 6 Then ChannelView.ChannelRadio24.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 7 Then ChannelView.ChannelRadio25.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 8 Then ChannelView.ChannelRadio26.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 9 Then ChannelView.ChannelRadio27.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 10 Then ChannelView.ChannelRadio28.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 11 Then ChannelView.ChannelRadio29.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 12 Then ChannelView.ChannelRadio30.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 13 Then ChannelView.ChannelRadio31.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 14 Then ChannelView.ChannelRadio32.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 15 Then ChannelView.ChannelRadio33.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 16 Then ChannelView.ChannelRadio34.IsChecked = True
        If SavedVariable.SDIO_CMDsignal(ChangingChannel) = 17 Then ChannelView.ChannelRadio35.IsChecked = True

        ' The DAT0 run starts at ChannelRadio36. A value v checks ChannelRadio(36 + v), so 0
        ' checks ChannelRadio36 and 17 checks ChannelRadio53.
        ChannelView.ChannelRadio36.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 0 Then ChannelView.ChannelRadio36.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 1 Then ChannelView.ChannelRadio37.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 2 Then ChannelView.ChannelRadio38.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 3 Then ChannelView.ChannelRadio39.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 4 Then ChannelView.ChannelRadio40.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 5 Then ChannelView.ChannelRadio41.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 6 Then ChannelView.ChannelRadio42.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 7 Then ChannelView.ChannelRadio43.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 8 Then ChannelView.ChannelRadio44.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 9 Then ChannelView.ChannelRadio45.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 10 Then ChannelView.ChannelRadio46.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 11 Then ChannelView.ChannelRadio47.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 12 Then ChannelView.ChannelRadio48.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 13 Then ChannelView.ChannelRadio49.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 14 Then ChannelView.ChannelRadio50.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 15 Then ChannelView.ChannelRadio51.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 16 Then ChannelView.ChannelRadio52.IsChecked = True
        If SavedVariable.SDIO_DAT0signal(ChangingChannel) = 17 Then ChannelView.ChannelRadio53.IsChecked = True

        ' DAT1 uses ChannelRadio54 to ChannelRadio71, and value v gives ChannelRadio(54 + v). For
        ' example, 10 checks ChannelRadio64.
        ChannelView.ChannelRadio54.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 0 Then ChannelView.ChannelRadio54.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 1 Then ChannelView.ChannelRadio55.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 2 Then ChannelView.ChannelRadio56.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 3 Then ChannelView.ChannelRadio57.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 4 Then ChannelView.ChannelRadio58.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 5 Then ChannelView.ChannelRadio59.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 6 Then ChannelView.ChannelRadio60.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 7 Then ChannelView.ChannelRadio61.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 8 Then ChannelView.ChannelRadio62.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 9 Then ChannelView.ChannelRadio63.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 10 Then ChannelView.ChannelRadio64.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 11 Then ChannelView.ChannelRadio65.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 12 Then ChannelView.ChannelRadio66.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 13 Then ChannelView.ChannelRadio67.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 14 Then ChannelView.ChannelRadio68.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 15 Then ChannelView.ChannelRadio69.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 16 Then ChannelView.ChannelRadio70.IsChecked = True
        If SavedVariable.SDIO_DAT1signal(ChangingChannel) = 17 Then ChannelView.ChannelRadio71.IsChecked = True

        ' DAT2 uses ChannelRadio72 to ChannelRadio89 in the same way. A value of 16 checks
        ' ChannelRadio88.
        ChannelView.ChannelRadio72.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 0 Then ChannelView.ChannelRadio72.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 1 Then ChannelView.ChannelRadio73.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 2 Then ChannelView.ChannelRadio74.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 3 Then ChannelView.ChannelRadio75.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 4 Then ChannelView.ChannelRadio76.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 5 Then ChannelView.ChannelRadio77.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 6 Then ChannelView.ChannelRadio78.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 7 Then ChannelView.ChannelRadio79.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 8 Then ChannelView.ChannelRadio80.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 9 Then ChannelView.ChannelRadio81.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 10 Then ChannelView.ChannelRadio82.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 11 Then ChannelView.ChannelRadio83.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 12 Then ChannelView.ChannelRadio84.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 13 Then ChannelView.ChannelRadio85.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 14 Then ChannelView.ChannelRadio86.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 15 Then ChannelView.ChannelRadio87.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 16 Then ChannelView.ChannelRadio88.IsChecked = True
        If SavedVariable.SDIO_DAT2signal(ChangingChannel) = 17 Then ChannelView.ChannelRadio89.IsChecked = True

        ' DAT3 is the last of the six runs, with options ChannelRadio90 to ChannelRadio107. 90 +
        ' 17 = 107 is the highest ChannelRadio number these runs use, so a new SDIO signal would
        ' need numbers from 108 on.
        ChannelView.ChannelRadio90.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 0 Then ChannelView.ChannelRadio90.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 1 Then ChannelView.ChannelRadio91.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 2 Then ChannelView.ChannelRadio92.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 3 Then ChannelView.ChannelRadio93.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 4 Then ChannelView.ChannelRadio94.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 5 Then ChannelView.ChannelRadio95.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 6 Then ChannelView.ChannelRadio96.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 7 Then ChannelView.ChannelRadio97.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 8 Then ChannelView.ChannelRadio98.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 9 Then ChannelView.ChannelRadio99.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 10 Then ChannelView.ChannelRadio100.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 11 Then ChannelView.ChannelRadio101.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 12 Then ChannelView.ChannelRadio102.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 13 Then ChannelView.ChannelRadio103.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 14 Then ChannelView.ChannelRadio104.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 15 Then ChannelView.ChannelRadio105.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 16 Then ChannelView.ChannelRadio106.IsChecked = True
        If SavedVariable.SDIO_DAT3signal(ChangingChannel) = 17 Then ChannelView.ChannelRadio107.IsChecked = True

        ' ClockEdge is one stored value for each channel. This method reads it for SDIO here and
        ' again for the serial, parallel and I2S edge options, so all four load the same edge. 1
        ' is rising and 0 is falling, and any other value checks neither option.
        If SavedVariable.ClockEdge(ChangingChannel) = 1 Then ChannelView.SDIORising.IsChecked = True
        If SavedVariable.ClockEdge(ChangingChannel) = 0 Then ChannelView.SDIOFalling.IsChecked = True

        ' SDIO_Mode holds the number of data lines, 1 or 4. Other values set neither option.
        If SavedVariable.SDIO_Mode(ChangingChannel) = 1 Then ChannelView.SDIO1DAT.IsChecked = True
        ' The two tests compare with exact values, so a stored 2 or 8 checks neither data line
        ' option.
        If SavedVariable.SDIO_Mode(ChangingChannel) = 4 Then ChannelView.SDIO4DAT.IsChecked = True

        ' BytesPerLine is placed straight into the text box without Str, so it has no leading
        ' space, unlike the number boxes filled with Str below.
        ChannelView.SDIOBytes.Text = SavedVariable.BytesPerLine(ChangingChannel)

        'end of sdio decoding controls

        'start of SPI decoding controls

        ChannelView.SPIS0.IsChecked = True
        ' The slave select selector maps SSsignal onto SPIS0 to SPISF and then SPISCH1 and
        ' SPISCH2, using the same 0 to 17 scheme as the other selectors. SPIS0 was checked just
        ' above as the default.
        If SavedVariable.SSsignal(ChangingChannel) = 0 Then ChannelView.SPIS0.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 1 Then ChannelView.SPIS1.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 2 Then ChannelView.SPIS2.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 3 Then ChannelView.SPIS3.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 4 Then ChannelView.SPIS4.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 5 Then ChannelView.SPIS5.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 6 Then ChannelView.SPIS6.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 7 Then ChannelView.SPIS7.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 8 Then ChannelView.SPIS8.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 9 Then ChannelView.SPIS9.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 10 Then ChannelView.SPISA.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 11 Then ChannelView.SPISB.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 12 Then ChannelView.SPISC.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 13 Then ChannelView.SPISD.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 14 Then ChannelView.SPISE.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 15 Then ChannelView.SPISF.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 16 Then ChannelView.SPISCH1.IsChecked = True
        If SavedVariable.SSsignal(ChangingChannel) = 17 Then ChannelView.SPISCH2.IsChecked = True

        ' SCKsignal drives the SPISCKS options. For example, a stored 3 checks SPISCKS3, and 17
        ' checks SPISCKSCH2.
        ChannelView.SPISCKS0.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 0 Then ChannelView.SPISCKS0.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 1 Then ChannelView.SPISCKS1.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 2 Then ChannelView.SPISCKS2.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 3 Then ChannelView.SPISCKS3.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 4 Then ChannelView.SPISCKS4.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 5 Then ChannelView.SPISCKS5.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 6 Then ChannelView.SPISCKS6.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 7 Then ChannelView.SPISCKS7.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 8 Then ChannelView.SPISCKS8.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 9 Then ChannelView.SPISCKS9.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 10 Then ChannelView.SPISCKSA.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 11 Then ChannelView.SPISCKSB.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 12 Then ChannelView.SPISCKSC.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 13 Then ChannelView.SPISCKSD.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 14 Then ChannelView.SPISCKSE.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 15 Then ChannelView.SPISCKSF.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 16 Then ChannelView.SPISCKSCH1.IsChecked = True
        If SavedVariable.SCKsignal(ChangingChannel) = 17 Then ChannelView.SPISCKSCH2.IsChecked = True

        ' MOSISignal fills the SPIDATAS row, and MISOSignal below fills SPIDATA2S. The second data
        ' line is the one with a 2 in its control names.
        ChannelView.SPIDATAS0.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 0 Then ChannelView.SPIDATAS0.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 1 Then ChannelView.SPIDATAS1.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 2 Then ChannelView.SPIDATAS2.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 3 Then ChannelView.SPIDATAS3.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 4 Then ChannelView.SPIDATAS4.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 5 Then ChannelView.SPIDATAS5.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 6 Then ChannelView.SPIDATAS6.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 7 Then ChannelView.SPIDATAS7.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 8 Then ChannelView.SPIDATAS8.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 9 Then ChannelView.SPIDATAS9.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 10 Then ChannelView.SPIDATASA.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 11 Then ChannelView.SPIDATASB.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 12 Then ChannelView.SPIDATASC.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 13 Then ChannelView.SPIDATASD.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 14 Then ChannelView.SPIDATASE.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 15 Then ChannelView.SPIDATASF.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 16 Then ChannelView.SPIDATASCH1.IsChecked = True
        If SavedVariable.MOSISignal(ChangingChannel) = 17 Then ChannelView.SPIDATASCH2.IsChecked = True

        ' The MISO row gets its own default and its own stored value. It can name the same signal
        ' as MOSI or a different one.
        ChannelView.SPIDATA2S0.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 0 Then ChannelView.SPIDATA2S0.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 1 Then ChannelView.SPIDATA2S1.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 2 Then ChannelView.SPIDATA2S2.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 3 Then ChannelView.SPIDATA2S3.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 4 Then ChannelView.SPIDATA2S4.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 5 Then ChannelView.SPIDATA2S5.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 6 Then ChannelView.SPIDATA2S6.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 7 Then ChannelView.SPIDATA2S7.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 8 Then ChannelView.SPIDATA2S8.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 9 Then ChannelView.SPIDATA2S9.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 10 Then ChannelView.SPIDATA2SA.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 11 Then ChannelView.SPIDATA2SB.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 12 Then ChannelView.SPIDATA2SC.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 13 Then ChannelView.SPIDATA2SD.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 14 Then ChannelView.SPIDATA2SE.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 15 Then ChannelView.SPIDATA2SF.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 16 Then ChannelView.SPIDATA2SCH1.IsChecked = True
        If SavedVariable.MISOSignal(ChangingChannel) = 17 Then ChannelView.SPIDATA2SCH2.IsChecked = True

        ' MOSI and MISO have separate stored edges, 1 rising and 0 falling, unlike the shared
        ' ClockEdge.
        If SavedVariable.MOSIEdge(ChangingChannel) = 1 Then ChannelView.SPIRising.IsChecked = True
        ' Only 1 and 0 are tested, so a stored edge of any other value leaves both MOSI edge
        ' options as they were.
        If SavedVariable.MOSIEdge(ChangingChannel) = 0 Then ChannelView.SPIFalling.IsChecked = True

        ' MISOEdge is read apart from MOSIEdge, so the two SPI data lines can load opposite edges.
        ' For example, MOSIEdge = 1 with MISOEdge = 0 checks SPIRising and SPI2Falling.
        If SavedVariable.MISOEdge(ChangingChannel) = 1 Then ChannelView.SPI2Rising.IsChecked = True
        If SavedVariable.MISOEdge(ChangingChannel) = 0 Then ChannelView.SPI2Falling.IsChecked = True

        ' SSOn is compared with 0 and -1, the Integer form of a VB Boolean (True is -1). A value
        ' of 1 matches neither and checks nothing.
        If SavedVariable.SSOn(ChangingChannel) = 0 Then ChannelView.SPISSOff.IsChecked = True
        ' Because -1 is the only value that checks SPISSOn, slave select is turned on by a stored
        ' True written as an Integer, not by a stored 1.
        If SavedVariable.SSOn(ChangingChannel) = -1 Then ChannelView.SPISSOn.IsChecked = True
        ' SSLevel 0 is low and 1 is high.
        If SavedVariable.SSLevel(ChangingChannel) = 0 Then ChannelView.SPISSLow.IsChecked = True
        ' Values other than 0 and 1 check neither slave select level.
        If SavedVariable.SSLevel(ChangingChannel) = 1 Then ChannelView.SPISSHigh.IsChecked = True
        ' The stored bits-per-byte value is used as a list position, not a bit count. Reordering
        ' or inserting items in SPIBits changes what the stored numbers mean.
        ChannelView.SPIBits.SelectedIndex = SavedVariable.SPIBitsPerByte(ChangingChannel)

        'end of SPI decoding controls

        'start of Asynchronous decoding controls

        ChannelView.ASYNCDATAS0.IsChecked = True
        ' The async transmit line uses the ASYNCDATAS options, read from TxAsyncSignal, and the
        ' receive line below uses ASYNCDATA2S, read from RxAsyncSignal. Each row has its own
        ' default.
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 0 Then ChannelView.ASYNCDATAS0.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 1 Then ChannelView.ASYNCDATAS1.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 2 Then ChannelView.ASYNCDATAS2.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 3 Then ChannelView.ASYNCDATAS3.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 4 Then ChannelView.ASYNCDATAS4.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 5 Then ChannelView.ASYNCDATAS5.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 6 Then ChannelView.ASYNCDATAS6.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 7 Then ChannelView.ASYNCDATAS7.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 8 Then ChannelView.ASYNCDATAS8.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 9 Then ChannelView.ASYNCDATAS9.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 10 Then ChannelView.ASYNCDATASA.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 11 Then ChannelView.ASYNCDATASB.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 12 Then ChannelView.ASYNCDATASC.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 13 Then ChannelView.ASYNCDATASD.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 14 Then ChannelView.ASYNCDATASE.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 15 Then ChannelView.ASYNCDATASF.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 16 Then ChannelView.ASYNCDATASCH1.IsChecked = True
        If SavedVariable.TxAsyncSignal(ChangingChannel) = 17 Then ChannelView.ASYNCDATASCH2.IsChecked = True

        ' RxAsyncSignal uses the same 0 to 17 mapping. For example, 16 checks ASYNCDATA2SCH1.
        ChannelView.ASYNCDATA2S0.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 0 Then ChannelView.ASYNCDATA2S0.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 1 Then ChannelView.ASYNCDATA2S1.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 2 Then ChannelView.ASYNCDATA2S2.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 3 Then ChannelView.ASYNCDATA2S3.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 4 Then ChannelView.ASYNCDATA2S4.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 5 Then ChannelView.ASYNCDATA2S5.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 6 Then ChannelView.ASYNCDATA2S6.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 7 Then ChannelView.ASYNCDATA2S7.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 8 Then ChannelView.ASYNCDATA2S8.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 9 Then ChannelView.ASYNCDATA2S9.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 10 Then ChannelView.ASYNCDATA2SA.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 11 Then ChannelView.ASYNCDATA2SB.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 12 Then ChannelView.ASYNCDATA2SC.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 13 Then ChannelView.ASYNCDATA2SD.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 14 Then ChannelView.ASYNCDATA2SE.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 15 Then ChannelView.ASYNCDATA2SF.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 16 Then ChannelView.ASYNCDATA2SCH1.IsChecked = True
        If SavedVariable.RxAsyncSignal(ChangingChannel) = 17 Then ChannelView.ASYNCDATA2SCH2.IsChecked = True

        ' DataBits is matched against exact values 6, 7, 8, 9, 10 and 20. Any other value leaves
        ' every data bits option unchecked.
        If SavedVariable.DataBits(ChangingChannel) = 6 Then ChannelView.ASYNC6.IsChecked = True
        ' The option names carry the bit count, so ASYNC20 matches a stored 20. The values are not
        ' consecutive after 10.
        If SavedVariable.DataBits(ChangingChannel) = 7 Then ChannelView.ASYNC7.IsChecked = True
        If SavedVariable.DataBits(ChangingChannel) = 8 Then ChannelView.ASYNC8.IsChecked = True
        If SavedVariable.DataBits(ChangingChannel) = 9 Then ChannelView.ASYNC9.IsChecked = True
        If SavedVariable.DataBits(ChangingChannel) = 10 Then ChannelView.ASYNC10.IsChecked = True
        If SavedVariable.DataBits(ChangingChannel) = 20 Then ChannelView.ASYNC20.IsChecked = True

        ' The parity codes are not in display order: 0 none, 1 mark, 2 space, 3 even, 4 odd.
        If SavedVariable.Parity(ChangingChannel) = 0 Then ChannelView.ASYNCParityNone.IsChecked = True
        ' Each parity test checks one option. A stored value above 4 checks none, so no parity
        ' option is chosen.
        If SavedVariable.Parity(ChangingChannel) = 4 Then ChannelView.ASYNCParityOdd.IsChecked = True
        If SavedVariable.Parity(ChangingChannel) = 3 Then ChannelView.ASYNCParityEven.IsChecked = True
        If SavedVariable.Parity(ChangingChannel) = 1 Then ChannelView.ASYNCParityMark.IsChecked = True
        If SavedVariable.Parity(ChangingChannel) = 2 Then ChannelView.ASYNCParitySpace.IsChecked = True

        'For asynchronous serial decoding
        ChannelView.ASYNCHex.IsChecked = True
        ' The async format is set a second time here from the same stored code as the block near
        ' the top, with the same Hex default, so the async controls end as they were after that
        ' block. A new format code added there has to be added here too, or this block would put
        ' the async controls back to Hex.
        If SavedVariable.ASCII(ChangingChannel) = 10 Then ChannelView.ASYNCDecimal.IsChecked = True
        If SavedVariable.ASCII(ChangingChannel) = 2 Then ChannelView.ASYNCBinary.IsChecked = True
        If SavedVariable.ASCII(ChangingChannel) = 1 Then ChannelView.ASYNCASCII.IsChecked = True
        If SavedVariable.ASCII(ChangingChannel) = 16 Then ChannelView.ASYNCHex.IsChecked = True

        ' Invert is used directly as the condition. A True or nonzero value checks InvertOn,
        ' anything else checks InvertOff, and one of the two is always checked.
        If SavedVariable.Invert(ChangingChannel) Then ChannelView.ASYNCInvertOn.IsChecked = True Else ChannelView.ASYNCInvertOff.IsChecked = True

        ' Str puts a leading space before non-negative numbers. A rate of 9600 therefore shows as
        ' " 9600", and any code reading the box back gets that space too.
        ChannelView.Baud.Text = Str(SavedVariable.BaudRate(ChangingChannel))

        'begin CAN decoding settings
        ChannelView.CANDATAS0.IsChecked = True
        ' CAN has a single signal selector, CanSignal, mapped with the same 0 to 17 scheme as the
        ' other decoders. CANDATAS0 was checked just above as the default.
        If SavedVariable.CanSignal(ChangingChannel) = 0 Then ChannelView.CANDATAS0.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 1 Then ChannelView.CANDATAS1.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 2 Then ChannelView.CANDATAS2.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 3 Then ChannelView.CANDATAS3.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 4 Then ChannelView.CANDATAS4.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 5 Then ChannelView.CANDATAS5.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 6 Then ChannelView.CANDATAS6.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 7 Then ChannelView.CANDATAS7.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 8 Then ChannelView.CANDATAS8.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 9 Then ChannelView.CANDATAS9.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 10 Then ChannelView.CANDATASA.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 11 Then ChannelView.CANDATASB.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 12 Then ChannelView.CANDATASC.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 13 Then ChannelView.CANDATASD.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 14 Then ChannelView.CANDATASE.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 15 Then ChannelView.CANDATASF.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 16 Then ChannelView.CANDATASCH1.IsChecked = True
        If SavedVariable.CanSignal(ChangingChannel) = 17 Then ChannelView.CANDATASCH2.IsChecked = True

        ' The bit rate uses Str, so it carries the same leading space as the baud rate.
        ChannelView.CANBitRate.Text = Str(SavedVariable.BitRate(ChangingChannel))
        ' The ID limits are shown in hex with no prefix. For example, 2047 shows as "7FF", so
        ' reading them back needs a hex parse, not a decimal one.
        ChannelView.CANMinID.Text = Hex(SavedVariable.MinID(ChangingChannel))
        ' MaxID is formatted in the same way as MinID. VB Hex of a negative Integer gives its
        ' two's complement digits, so a stored -1 would show as FFFFFFFF.
        ChannelView.CANMaxID.Text = Hex(SavedVariable.MaxID(ChangingChannel))

        'start of USB decoding controls

        ChannelView.USBDATAS0.IsChecked = True
        ' DPlusSignal fills the USBDATAS row, and DMinusSignal below fills the USBDATA2S row. Each
        ' row starts from its own S0 default.
        If SavedVariable.DPlusSignal(ChangingChannel) = 0 Then ChannelView.USBDATAS0.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 1 Then ChannelView.USBDATAS1.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 2 Then ChannelView.USBDATAS2.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 3 Then ChannelView.USBDATAS3.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 4 Then ChannelView.USBDATAS4.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 5 Then ChannelView.USBDATAS5.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 6 Then ChannelView.USBDATAS6.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 7 Then ChannelView.USBDATAS7.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 8 Then ChannelView.USBDATAS8.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 9 Then ChannelView.USBDATAS9.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 10 Then ChannelView.USBDATASA.IsChecked = True
        ' Values 11 and 15 go to UsbDataOptionB and UsbDataOptionF. The rest follow the USBDATAS
        ' naming, so a search for USBDATASB or USBDATASF finds nothing.
        If SavedVariable.DPlusSignal(ChangingChannel) = 11 Then ChannelView.UsbDataOptionB.IsChecked = True
        ' After the differently named entry for 11, values 12 to 14 return to the USBDATAS names.
        If SavedVariable.DPlusSignal(ChangingChannel) = 12 Then ChannelView.USBDATASC.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 13 Then ChannelView.USBDATASD.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 14 Then ChannelView.USBDATASE.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 15 Then ChannelView.UsbDataOptionF.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 16 Then ChannelView.USBDATASCH1.IsChecked = True
        If SavedVariable.DPlusSignal(ChangingChannel) = 17 Then ChannelView.USBDATASCH2.IsChecked = True

        ' The D- row has no renamed entries: 11 and 15 go to USBDATA2SB and USBDATA2SF, like the
        ' other selectors.
        ChannelView.USBDATA2S0.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 0 Then ChannelView.USBDATA2S0.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 1 Then ChannelView.USBDATA2S1.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 2 Then ChannelView.USBDATA2S2.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 3 Then ChannelView.USBDATA2S3.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 4 Then ChannelView.USBDATA2S4.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 5 Then ChannelView.USBDATA2S5.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 6 Then ChannelView.USBDATA2S6.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 7 Then ChannelView.USBDATA2S7.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 8 Then ChannelView.USBDATA2S8.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 9 Then ChannelView.USBDATA2S9.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 10 Then ChannelView.USBDATA2SA.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 11 Then ChannelView.USBDATA2SB.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 12 Then ChannelView.USBDATA2SC.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 13 Then ChannelView.USBDATA2SD.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 14 Then ChannelView.USBDATA2SE.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 15 Then ChannelView.USBDATA2SF.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 16 Then ChannelView.USBDATA2SCH1.IsChecked = True
        If SavedVariable.DMinusSignal(ChangingChannel) = 17 Then ChannelView.USBDATA2SCH2.IsChecked = True

        ' USBSpeed 0 is low speed and 1 is full speed. Other values check neither option.
        If SavedVariable.USBSpeed(ChangingChannel) = 0 Then ChannelView.USBLowSpeed.IsChecked = True
        ' Only exact 0 and 1 are tested, so no speed option is checked for a value such as 2.
        If SavedVariable.USBSpeed(ChangingChannel) = 1 Then ChannelView.USBFullSpeed.IsChecked = True

        ' A stored 999 is shown as an empty box, so an empty box and 999 stand for the same
        ' setting for both address and endpoint.
        If SavedVariable.USBAddr(ChangingChannel) = 999 Then
            ChannelView.USBAddress.Text = ""
        Else
            ' Any value other than 999 goes through Str, so address 5 shows as " 5" with a leading
            ' space, and a negative address shows with its minus sign.
            ChannelView.USBAddress.Text = Str(SavedVariable.USBAddr(ChangingChannel))
        End If

        ' Endpoint uses the same 999 rule as the address but is tested on its own. One box can be
        ' empty while the other shows a number.
        If SavedVariable.USBEndpoint(ChangingChannel) = 999 Then
            ChannelView.USBEndpoint.Text = ""
        Else
            ChannelView.USBEndpoint.Text = Str(SavedVariable.USBEndpoint(ChangingChannel))
        End If

        'start of serial decoding controls

        ChannelView.SerialDATAS0.IsChecked = True
        ' The serial decoder reads three signal selectors: SerialChannel for the SerialDATAS row,
        ' ClockChannel for SerialSCKS and AlignChannel for SerialS. Each starts from its own S0
        ' default.
        If SavedVariable.SerialChannel(ChangingChannel) = 0 Then ChannelView.SerialDATAS0.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 1 Then ChannelView.SerialDATAS1.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 2 Then ChannelView.SerialDATAS2.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 3 Then ChannelView.SerialDATAS3.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 4 Then ChannelView.SerialDATAS4.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 5 Then ChannelView.SerialDATAS5.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 6 Then ChannelView.SerialDATAS6.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 7 Then ChannelView.SerialDATAS7.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 8 Then ChannelView.SerialDATAS8.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 9 Then ChannelView.SerialDATAS9.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 10 Then ChannelView.SerialDATASA.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 11 Then ChannelView.SerialDATASB.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 12 Then ChannelView.SerialDATASC.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 13 Then ChannelView.SerialDATASD.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 14 Then ChannelView.SerialDATASE.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 15 Then ChannelView.SerialDATASF.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 16 Then ChannelView.SerialDATASCH1.IsChecked = True
        If SavedVariable.SerialChannel(ChangingChannel) = 17 Then ChannelView.SerialDATASCH2.IsChecked = True

        ' ClockChannel follows the usual mapping. For example, 16 checks SerialSCKSCH1.
        ChannelView.SerialSCKS0.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 0 Then ChannelView.SerialSCKS0.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 1 Then ChannelView.SerialSCKS1.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 2 Then ChannelView.SerialSCKS2.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 3 Then ChannelView.SerialSCKS3.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 4 Then ChannelView.SerialSCKS4.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 5 Then ChannelView.SerialSCKS5.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 6 Then ChannelView.SerialSCKS6.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 7 Then ChannelView.SerialSCKS7.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 8 Then ChannelView.SerialSCKS8.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 9 Then ChannelView.SerialSCKS9.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 10 Then ChannelView.SerialSCKSA.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 11 Then ChannelView.SerialSCKSB.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 12 Then ChannelView.SerialSCKSC.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 13 Then ChannelView.SerialSCKSD.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 14 Then ChannelView.SerialSCKSE.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 15 Then ChannelView.SerialSCKSF.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 16 Then ChannelView.SerialSCKSCH1.IsChecked = True
        If SavedVariable.ClockChannel(ChangingChannel) = 17 Then ChannelView.SerialSCKSCH2.IsChecked = True

        ' AlignChannel fills the SerialS row. It is loaded whatever UseAlignChannel holds, so the
        ' stored signal is still shown when alignment is by value.
        ChannelView.SerialS0.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 0 Then ChannelView.SerialS0.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 1 Then ChannelView.SerialS1.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 2 Then ChannelView.SerialS2.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 3 Then ChannelView.SerialS3.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 4 Then ChannelView.SerialS4.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 5 Then ChannelView.SerialS5.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 6 Then ChannelView.SerialS6.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 7 Then ChannelView.SerialS7.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 8 Then ChannelView.SerialS8.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 9 Then ChannelView.SerialS9.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 10 Then ChannelView.SerialSA.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 11 Then ChannelView.SerialSB.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 12 Then ChannelView.SerialSC.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 13 Then ChannelView.SerialSD.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 14 Then ChannelView.SerialSE.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 15 Then ChannelView.SerialSF.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 16 Then ChannelView.SerialSCH1.IsChecked = True
        If SavedVariable.AlignChannel(ChangingChannel) = 17 Then ChannelView.SerialSCH2.IsChecked = True

        ' AlignEdge is also read later for the I2S word select edge options, so the serial
        ' alignment edge and that I2S edge always load the same value. 1 checks rising, 0 checks
        ' falling.
        If SavedVariable.AlignEdge(ChangingChannel) = 1 Then ChannelView.SerialAlignRising.IsChecked = True
        If SavedVariable.AlignEdge(ChangingChannel) = 0 Then ChannelView.SerialAlignFalling.IsChecked = True

        ' ClockEdge is read again here for the serial clock edge. It is the same value that set
        ' the SDIO edge above.
        If SavedVariable.ClockEdge(ChangingChannel) = 1 Then ChannelView.SerialRising.IsChecked = True
        If SavedVariable.ClockEdge(ChangingChannel) = 0 Then ChannelView.SerialFalling.IsChecked = True

        ' UseAlignChannel 1 aligns on a signal and 0 aligns on a value.
        If SavedVariable.UseAlignChannel(ChangingChannel) = 1 Then ChannelView.SerialSignal.IsChecked = True
        ' Only exact 1 and 0 are tested, so any other value checks neither alignment mode.
        If SavedVariable.UseAlignChannel(ChangingChannel) = 0 Then ChannelView.SerialValue.IsChecked = True

        ' msbfirst is compared with -1 and 0, the Integer forms of VB True and False, as with
        ' SSOn. A stored 1 checks neither bit order.
        If SavedVariable.msbfirst(ChangingChannel) = -1 Then ChannelView.SerialMSBFirst.IsChecked = True
        If SavedVariable.msbfirst(ChangingChannel) = 0 Then ChannelView.SerialLSBfirst.IsChecked = True

        ' The same stored order fills a second pair of bit order options here and the I2S pair
        ' further down. All three pairs therefore agree once the window has loaded.
        If SavedVariable.msbfirst(ChangingChannel) = -1 Then ChannelView.SerialMSBFirst1.IsChecked = True
        If SavedVariable.msbfirst(ChangingChannel) = 0 Then ChannelView.SerialLSBfirst1.IsChecked = True

        ' BitsPerValue is a list position, as with SPIBits. The same stored value sets I2SBits
        ' further down, so both lists need the same item order for one stored value to mean the
        ' same bit count in both.
        ChannelView.SerialBits.SelectedIndex = SavedVariable.BitsPerValue(ChangingChannel)

        ' The align value is shown in hex without a prefix, like the CAN ID limits.
        ChannelView.SerialAlignValue.Text = Hex(SavedVariable.AlignValue(ChangingChannel))

        'start of parallel decoding controls
        If Utils.GetNumberOfDigitalChannels() <= 8 Then
            ' When the device reports 8 or fewer digital channels, bits 8 and above of Channels
            ' are cleared. This writes back into SavedVariable, not only the display, so opening
            ' the window changes the stored mask. For example, &H10105 becomes &H05, which also
            ' drops the CH1 bit.
            SavedVariable.Channels(ChangingChannel) = SavedVariable.Channels(ChangingChannel) And &HFF

        End If
        ' Each bit of Channels marks one parallel line. Bits 0 to 15 map to DATAS0 to DATASF, and
        ' bits 16 and 17 (&H10000, &H20000) map to CH1 and CH2. The masked Integer becomes the
        ' checkbox state, and any nonzero result counts as True. For example, Channels = &H10005
        ' checks DATAS0, DATAS2 and DATASCH1.
        ChannelView.ParallelDATAS0.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H1)
        ' Unlike the single-choice selectors, each parallel box is set outright from its own bit.
        ' Several lines can be checked at once, and a clear bit unchecks its box.
        ChannelView.ParallelDATAS1.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H2)
        ChannelView.ParallelDATAS2.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H4)
        ChannelView.ParallelDATAS3.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H8)
        ChannelView.ParallelDATAS4.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H10)
        ChannelView.ParallelDATAS5.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H20)
        ChannelView.ParallelDATAS6.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H40)
        ChannelView.ParallelDATAS7.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H80)
        ChannelView.ParallelDATAS8.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H100)
        ChannelView.ParallelDATAS9.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H200)
        ChannelView.ParallelDATASA.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H400)
        ChannelView.ParallelDATASB.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H800)
        ChannelView.ParallelDATASC.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H1000)
        ChannelView.ParallelDATASD.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H2000)
        ChannelView.ParallelDATASE.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H4000)
        ChannelView.ParallelDATASF.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H8000)
        ChannelView.ParallelDATASCH1.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H10000)
        ' &H20000 is the highest bit read here. Bits above bit 17 of Channels have no box and are
        ' left out of the display.
        ChannelView.ParallelDATASCH2.IsChecked = (SavedVariable.Channels(ChangingChannel) And &H20000)

        ' The parallel clock is a single choice, unlike the data lines above. It uses
        ' ParallelCLOCK0 as its default and the same 0 to 17 mapping.
        ChannelView.ParallelCLOCK0.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 0 Then ChannelView.ParallelCLOCK0.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 1 Then ChannelView.ParallelCLOCK1.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 2 Then ChannelView.ParallelCLOCK2.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 3 Then ChannelView.ParallelCLOCK3.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 4 Then ChannelView.ParallelCLOCK4.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 5 Then ChannelView.ParallelCLOCK5.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 6 Then ChannelView.ParallelCLOCK6.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 7 Then ChannelView.ParallelCLOCK7.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 8 Then ChannelView.ParallelCLOCK8.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 9 Then ChannelView.ParallelCLOCK9.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 10 Then ChannelView.ParallelCLOCKA.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 11 Then ChannelView.ParallelCLOCKB.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 12 Then ChannelView.ParallelCLOCKC.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 13 Then ChannelView.ParallelCLOCKD.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 14 Then ChannelView.ParallelCLOCKE.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 15 Then ChannelView.ParallelCLOCKF.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 16 Then ChannelView.ParallelCLOCKCH1.IsChecked = True
        If SavedVariable.ClockSignals(ChangingChannel) = 17 Then ChannelView.ParallelCLOCKCH2.IsChecked = True

        ' The parallel clock edge comes from the same ClockEdge value as the SDIO and serial
        ' edges, so all of them show the same edge for this channel.
        If SavedVariable.ClockEdge(ChangingChannel) = 1 Then ChannelView.ParallelRising.IsChecked = True
        If SavedVariable.ClockEdge(ChangingChannel) = 0 Then ChannelView.ParallelFalling.IsChecked = True

        'start of PS/2 decoding controls

        ChannelView.PS2CLOCKS0.IsChecked = True
        ' PS/2 uses two selectors: PS2ClockSignals for the clock row and PS2DataSignal for the
        ' data row below, each with the 0 to 17 mapping.
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 0 Then ChannelView.PS2CLOCKS0.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 1 Then ChannelView.PS2CLOCKS1.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 2 Then ChannelView.PS2CLOCKS2.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 3 Then ChannelView.PS2CLOCKS3.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 4 Then ChannelView.PS2CLOCKS4.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 5 Then ChannelView.PS2CLOCKS5.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 6 Then ChannelView.PS2CLOCKS6.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 7 Then ChannelView.PS2CLOCKS7.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 8 Then ChannelView.PS2CLOCKS8.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 9 Then ChannelView.PS2CLOCKS9.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 10 Then ChannelView.PS2CLOCKSA.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 11 Then ChannelView.PS2CLOCKSB.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 12 Then ChannelView.PS2CLOCKSC.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 13 Then ChannelView.PS2CLOCKSD.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 14 Then ChannelView.PS2CLOCKSE.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 15 Then ChannelView.PS2CLOCKSF.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 16 Then ChannelView.PS2CLOCKSCH1.IsChecked = True
        If SavedVariable.PS2ClockSignals(ChangingChannel) = 17 Then ChannelView.PS2CLOCKSCH2.IsChecked = True

        ' The PS/2 data row starts from PS2DATAS0, so a stored data signal outside 0 to 17 still
        ' shows the first option.
        ChannelView.PS2DATAS0.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 0 Then ChannelView.PS2DATAS0.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 1 Then ChannelView.PS2DATAS1.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 2 Then ChannelView.PS2DATAS2.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 3 Then ChannelView.PS2DATAS3.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 4 Then ChannelView.PS2DATAS4.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 5 Then ChannelView.PS2DATAS5.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 6 Then ChannelView.PS2DATAS6.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 7 Then ChannelView.PS2DATAS7.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 8 Then ChannelView.PS2DATAS8.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 9 Then ChannelView.PS2DATAS9.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 10 Then ChannelView.PS2DATASA.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 11 Then ChannelView.PS2DATASB.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 12 Then ChannelView.PS2DATASC.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 13 Then ChannelView.PS2DATASD.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 14 Then ChannelView.PS2DATASE.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 15 Then ChannelView.PS2DATASF.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 16 Then ChannelView.PS2DATASCH1.IsChecked = True
        If SavedVariable.PS2DataSignal(ChangingChannel) = 17 Then ChannelView.PS2DATASCH2.IsChecked = True

        'start of SM bus decoding controls
        ChannelView.SMSCKS0.IsChecked = True
        ' The SM bus rows read ClkSignal and DataSignal, which are stored apart from the I2C
        ' SCLSignal and SDASignal. The two decoders therefore keep their own signal choices.
        If SavedVariable.ClkSignal(ChangingChannel) = 0 Then ChannelView.SMSCKS0.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 1 Then ChannelView.SMSCKS1.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 2 Then ChannelView.SMSCKS2.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 3 Then ChannelView.SMSCKS3.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 4 Then ChannelView.SMSCKS4.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 5 Then ChannelView.SMSCKS5.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 6 Then ChannelView.SMSCKS6.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 7 Then ChannelView.SMSCKS7.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 8 Then ChannelView.SMSCKS8.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 9 Then ChannelView.SMSCKS9.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 10 Then ChannelView.SMSCKSA.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 11 Then ChannelView.SMSCKSB.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 12 Then ChannelView.SMSCKSC.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 13 Then ChannelView.SMSCKSD.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 14 Then ChannelView.SMSCKSE.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 15 Then ChannelView.SMSCKSF.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 16 Then ChannelView.SMSCKSCH1.IsChecked = True
        If SavedVariable.ClkSignal(ChangingChannel) = 17 Then ChannelView.SMSCKSCH2.IsChecked = True

        ' The SM bus data row starts from SMDATAS0 and then applies DataSignal with the usual
        ' mapping.
        ChannelView.SMDATAS0.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 0 Then ChannelView.SMDATAS0.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 1 Then ChannelView.SMDATAS1.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 2 Then ChannelView.SMDATAS2.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 3 Then ChannelView.SMDATAS3.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 4 Then ChannelView.SMDATAS4.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 5 Then ChannelView.SMDATAS5.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 6 Then ChannelView.SMDATAS6.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 7 Then ChannelView.SMDATAS7.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 8 Then ChannelView.SMDATAS8.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 9 Then ChannelView.SMDATAS9.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 10 Then ChannelView.SMDATASA.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 11 Then ChannelView.SMDATASB.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 12 Then ChannelView.SMDATASC.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 13 Then ChannelView.SMDATASD.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 14 Then ChannelView.SMDATASE.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 15 Then ChannelView.SMDATASF.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 16 Then ChannelView.SMDATASCH1.IsChecked = True
        If SavedVariable.DataSignal(ChangingChannel) = 17 Then ChannelView.SMDATASCH2.IsChecked = True

        'begin I2S decoding controls
        ChannelView.I2SDATAS0.IsChecked = True
        ' I2S has three selectors, read in the order data, word select and clock, filling
        ' I2SDATAS, I2SS and I2SSCKS.
        If SavedVariable.I2SDataSignal(ChangingChannel) = 0 Then ChannelView.I2SDATAS0.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 1 Then ChannelView.I2SDATAS1.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 2 Then ChannelView.I2SDATAS2.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 3 Then ChannelView.I2SDATAS3.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 4 Then ChannelView.I2SDATAS4.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 5 Then ChannelView.I2SDATAS5.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 6 Then ChannelView.I2SDATAS6.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 7 Then ChannelView.I2SDATAS7.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 8 Then ChannelView.I2SDATAS8.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 9 Then ChannelView.I2SDATAS9.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 10 Then ChannelView.I2SDATASA.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 11 Then ChannelView.I2SDATASB.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 12 Then ChannelView.I2SDATASC.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 13 Then ChannelView.I2SDATASD.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 14 Then ChannelView.I2SDATASE.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 15 Then ChannelView.I2SDATASF.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 16 Then ChannelView.I2SDATASCH1.IsChecked = True
        If SavedVariable.I2SDataSignal(ChangingChannel) = 17 Then ChannelView.I2SDATASCH2.IsChecked = True

        ' Word select uses the I2SS options. For example, I2SWordSelectSignal = 11 checks I2SSB.
        ChannelView.I2SS0.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 0 Then ChannelView.I2SS0.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 1 Then ChannelView.I2SS1.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 2 Then ChannelView.I2SS2.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 3 Then ChannelView.I2SS3.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 4 Then ChannelView.I2SS4.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 5 Then ChannelView.I2SS5.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 6 Then ChannelView.I2SS6.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 7 Then ChannelView.I2SS7.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 8 Then ChannelView.I2SS8.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 9 Then ChannelView.I2SS9.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 10 Then ChannelView.I2SSA.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 11 Then ChannelView.I2SSB.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 12 Then ChannelView.I2SSC.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 13 Then ChannelView.I2SSD.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 14 Then ChannelView.I2SSE.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 15 Then ChannelView.I2SSF.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 16 Then ChannelView.I2SSCH1.IsChecked = True
        If SavedVariable.I2SWordSelectSignal(ChangingChannel) = 17 Then ChannelView.I2SSCH2.IsChecked = True

        ' The I2S clock row reads I2SClkSignal, stored apart from the SDIO, SM bus and I2C clock
        ' values.
        ChannelView.I2SSCKS0.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 0 Then ChannelView.I2SSCKS0.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 1 Then ChannelView.I2SSCKS1.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 2 Then ChannelView.I2SSCKS2.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 3 Then ChannelView.I2SSCKS3.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 4 Then ChannelView.I2SSCKS4.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 5 Then ChannelView.I2SSCKS5.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 6 Then ChannelView.I2SSCKS6.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 7 Then ChannelView.I2SSCKS7.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 8 Then ChannelView.I2SSCKS8.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 9 Then ChannelView.I2SSCKS9.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 10 Then ChannelView.I2SSCKSA.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 11 Then ChannelView.I2SSCKSB.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 12 Then ChannelView.I2SSCKSC.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 13 Then ChannelView.I2SSCKSD.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 14 Then ChannelView.I2SSCKSE.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 15 Then ChannelView.I2SSCKSF.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 16 Then ChannelView.I2SSCKSCH1.IsChecked = True
        If SavedVariable.I2SClkSignal(ChangingChannel) = 17 Then ChannelView.I2SSCKSCH2.IsChecked = True

        ' The I2S clock edge uses the shared ClockEdge once more. Changing the edge for one
        ' decoder in storage changes it for all four that read it.
        If SavedVariable.ClockEdge(ChangingChannel) = 1 Then ChannelView.I2SRising.IsChecked = True
        If SavedVariable.ClockEdge(ChangingChannel) = 0 Then ChannelView.I2SFalling.IsChecked = True

        ' The second I2S edge pair reads AlignEdge, the same value as the serial alignment edge.
        If SavedVariable.AlignEdge(ChangingChannel) = 1 Then ChannelView.I2S2Rising.IsChecked = True
        If SavedVariable.AlignEdge(ChangingChannel) = 0 Then ChannelView.I2S2Falling.IsChecked = True

        ' This is the third bit order pair filled from msbfirst. The same -1 and 0 comparison
        ' applies.
        If SavedVariable.msbfirst(ChangingChannel) = -1 Then ChannelView.I2SMSBFirst.IsChecked = True
        If SavedVariable.msbfirst(ChangingChannel) = 0 Then ChannelView.I2SLSBfirst.IsChecked = True

        ' The I2S bit list takes the same stored position as SerialBits.
        ChannelView.I2SBits.SelectedIndex = SavedVariable.BitsPerValue(ChangingChannel)

        ' SerialBitOffset is used directly as a list position in I2SOffest.
        ChannelView.I2SOffest.SelectedIndex = SavedVariable.SerialBitOffset(ChangingChannel)

        ' One brush is built per signal color, and the same brush objects are shared by the From
        ' and To boxes of all 32 search controls. Changing a brush's Color later would recolor
        ' every event at once.
        Dim Colors(0 To 16) As SolidColorBrush
        ' i is declared at method level because it is the loop counter for the 32 events below.
        Dim i As Integer
        ' SigColor 0 to 15 are converted, one brush for each of the 16 From and 16 To boxes in an
        ' event, so brush k colors From k and To k.
        Colors(0) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(0)))
        Colors(1) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(1)))
        Colors(2) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(2)))
        Colors(3) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(3)))
        Colors(4) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(4)))
        Colors(5) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(5)))
        Colors(6) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(6)))
        Colors(7) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(7)))
        Colors(8) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(8)))
        Colors(9) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(9)))
        Colors(10) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(10)))
        Colors(11) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(11)))
        Colors(12) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(12)))
        Colors(13) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(13)))
        Colors(14) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(14)))
        Colors(15) = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedVariable.SigColor(15)))

        ' This builds 32 search events, numbered 0 to 31 in storage and 1 to 32 on screen. Str
        ' adds a leading space, so the first header reads "Event  1" with two spaces.
        For i = 0 To 31
            ' A new SearchControl is made on each pass. The events share nothing except the
            ' brushes built above.
            Dim NewSearch As New SearchControl
            NewSearch.Event1Expander.Header = "Event " & Str(i + 1)
            ' Every event gets its own expand and collapse handlers. Events added elsewhere would
            ' need the same two handlers to behave alike.
            AddHandler NewSearch.Event1Expander.Expanded, AddressOf SearchExpanded
            AddHandler NewSearch.Event1Expander.Collapsed, AddressOf SearchCollapsed
            ' From00 to From15 take brushes 0 to 15 in order. The two-digit suffix is the signal
            ' index, so From07 shows the color of signal 7.
            NewSearch.From00.Background = Colors(0)
            NewSearch.From01.Background = Colors(1)
            NewSearch.From02.Background = Colors(2)
            NewSearch.From03.Background = Colors(3)
            NewSearch.From04.Background = Colors(4)
            NewSearch.From05.Background = Colors(5)
            NewSearch.From06.Background = Colors(6)
            NewSearch.From07.Background = Colors(7)
            NewSearch.From08.Background = Colors(8)
            NewSearch.From09.Background = Colors(9)
            NewSearch.From10.Background = Colors(10)
            NewSearch.From11.Background = Colors(11)
            NewSearch.From12.Background = Colors(12)
            NewSearch.From13.Background = Colors(13)
            NewSearch.From14.Background = Colors(14)
            NewSearch.From15.Background = Colors(15)
            ' The To row takes the same 16 brushes in the same order, so From k and To k always
            ' show the same color.
            NewSearch.To00.Background = Colors(0)
            NewSearch.To01.Background = Colors(1)
            NewSearch.To02.Background = Colors(2)
            NewSearch.To03.Background = Colors(3)
            NewSearch.To04.Background = Colors(4)
            NewSearch.To05.Background = Colors(5)
            NewSearch.To06.Background = Colors(6)
            NewSearch.To07.Background = Colors(7)
            NewSearch.To08.Background = Colors(8)
            NewSearch.To09.Background = Colors(9)
            NewSearch.To10.Background = Colors(10)
            NewSearch.To11.Background = Colors(11)
            NewSearch.To12.Background = Colors(12)
            NewSearch.To13.Background = Colors(13)
            NewSearch.To14.Background = Colors(14)
            NewSearch.To15.Background = Colors(15)
            ' A "pick one" entry tagged -1 is added and selected first. If no stored bus or signal
            ' matches any listed entry, the placeholder stays selected.
            Dim Item As New ComboBoxItem
            ' Bus entry tags run from 0 to 31 and from 64 to 95, so no bus entry can carry the
            ' placeholder's -1, and a stored -1 keeps the placeholder.
            Item.Content = "pick one"
            Item.Tag = -1
            NewSearch.BusName.Items.Add(Item)
            NewSearch.BusName.SelectedItem = Item
            ' The digital signal list gets its own placeholder, built apart from the bus one,
            ' because a WPF element can sit in only one list.
            Dim SignalItem As New ComboBoxItem
            SignalItem.Content = "pick one"
            SignalItem.Tag = -1
            NewSearch.DigitalSignalName.Items.Add(SignalItem)
            NewSearch.DigitalSignalName.SelectedItem = SignalItem
            ' j walks all 32 wave slots for each of the 32 events. The inner body runs 1024 times
            ' in all, and the same entries are rebuilt for every event.
            Dim j As Integer
            ' Each of the 32 waves is checked. Only waves in use are offered, and the channel
            ' being edited is not skipped, so it can appear in its own lists. Waves with a bus
            ' type go to the bus list, tagged with their wave index. Plain digital waves (type 0)
            ' go to the digital signal list instead.
            For j = 0 To 31

                ' Waves not in use are skipped entirely. A stored choice that points at an unused
                ' wave finds no entry and leaves the placeholder selected.
                If SavedVariable.WaveInUse(j) = True Then
                    ' BusType 0 is the plain digital case, the same code that selects NoBus for
                    ' the channel being edited.
                    If SavedVariable.BusType(j) <> 0 Then
                        ' The first entry for a bus wave is named from BusSignalName(j, 0) and
                        ' tagged with the wave index j.
                        Dim NewItem As New ComboBoxItem
                        NewItem.Content = SavedVariable.BusSignalName(j, 0)
                        NewItem.Tag = j
                        NewSearch.BusName.Items.Add(NewItem)
                        ' The stored choice is matched by tag as entries are added, so the
                        ' selection is set while the list is still being built.
                        If SavedVariable.Search_BusName(ChangingChannel, i) = j Then NewSearch.BusName.SelectedItem = NewItem

                        ' Types 4 and 6 are the codes this method maps to AsyncBus and SPIBus.
                        ' These get a second entry named from BusSignalName(j, 1), tagged j + 64.
                        ' The offset keeps it apart from the first entry's tag, since wave indexes
                        ' stop at 31. For example, wave 3 gives tags 3 and 67. Search_BusName
                        ' holds whichever tag was chosen, so this offset must match wherever the
                        ' search is run.
                        If SavedVariable.BusType(j) = 4 Or SavedVariable.BusType(j) = 6 Then
                            ' Types 4 and 6 are the only types that add a second entry. Every
                            ' other bus wave gives exactly one entry in BusName.
                            Dim NNewItem As New ComboBoxItem
                            NNewItem.Content = SavedVariable.BusSignalName(j, 1)
                            NNewItem.Tag = j + 64
                            NewSearch.BusName.Items.Add(NNewItem)
                            If SavedVariable.Search_BusName(ChangingChannel, i) = j + 64 Then NewSearch.BusName.SelectedItem = NNewItem
                        End If

                    Else
                        ' Digital entries are tagged with the wave's WaveSignals mask, not its
                        ' index. The stored choice is matched by mask, so if two waves share a
                        ' mask, the later one in the loop ends up selected.
                        Dim NewItem As New ComboBoxItem
                        ' Digital entries show SignalNameOnScreen(j) rather than a bus name.
                        NewItem.Content = SavedVariable.SignalNameOnScreen(j)
                        NewSearch.DigitalSignalName.Items.Add(NewItem)
                        NewItem.Tag = SavedVariable.WaveSignals(j)
                        If SavedVariable.Search_DigitalSignalName(ChangingChannel, i) = SavedVariable.WaveSignals(j) Then NewSearch.DigitalSignalName.SelectedItem = NewItem

                    End If
                End If
            Next

            ' The From and To state rows each take a mask first and a state value second, read
            ' from separate stored arrays for this event.
            ConvertSearchToStringFrom(NewSearch, SavedVariable.Search_DigitalStatesFromMask(ChangingChannel, i), SavedVariable.Search_DigitalStatesFrom(ChangingChannel, i))
            ' Both conversion methods receive the new control and fill its From and To state rows
            ' before the control is added to SearchStack.
            ConvertSearchToStringTo(NewSearch, SavedVariable.Search_DigitalStatesToMask(ChangingChannel, i), SavedVariable.Search_DigitalStatesTo(ChangingChannel, i))
            ' The six enable flags are copied straight to IsChecked, each read on its own, so any
            ' mix of criteria can be enabled for one event.
            NewSearch.DigitalEdgeEnable.IsChecked = SavedVariable.Search_EnabledDigitalEdge(ChangingChannel, i)
            NewSearch.AnalogEdgeEnable.IsChecked = SavedVariable.Search_EnabledAnalogEdge(ChangingChannel, i)
            NewSearch.DigitalStatesEnable.IsChecked = SavedVariable.Search_EnabledDigitalRange(ChangingChannel, i)
            NewSearch.AnalogRangeEnable.IsChecked = SavedVariable.Search_EnabledAnalogRange(ChangingChannel, i)
            NewSearch.BusEnable.IsChecked = SavedVariable.Search_EnabledBus(ChangingChannel, i)
            ' Each enable flag is stored per channel and per event. Search_EnabledTimeRnage is the
            ' stored name for the time range flag.
            NewSearch.TimeRangeEnable.IsChecked = SavedVariable.Search_EnabledTimeRnage(ChangingChannel, i)

            ' These indexes are list positions in the search control's lists. Changing the order
            ' of those lists changes what every stored event means.
            NewSearch.AnalogCompare.SelectedIndex = SavedVariable.Search_AnalogCompare(ChangingChannel, i)
            NewSearch.AnalogEdge.SelectedIndex = SavedVariable.Search_AnalogEdge(ChangingChannel, i)
            ' The counts, times and voltages go through Str, so each non-negative number shows
            ' with a leading space.
            NewSearch.AnalogEdgeHappens.Text = Str(SavedVariable.Search_AnalogEdgeHappens(ChangingChannel, i))
            ' The analog signal lists for edge and range are separate positions, so one event can
            ' watch different analog signals for its edge test and its range test.
            NewSearch.AnalogSignalNameEdge.SelectedIndex = SavedVariable.Search_AnalogSignalNameEdge(ChangingChannel, i)
            NewSearch.AnalogSignalNameRange.SelectedIndex = SavedVariable.Search_AnalogSignalNameRange(ChangingChannel, i)
            ' BetweenOrigin is restored as a list position, like the other selectors in the search
            ' control.
            NewSearch.BetweenOrigin.SelectedIndex = SavedVariable.Search_BetweenOrigin(ChangingChannel, i)
            ' Data1 and Data2 are stored as text and placed into the boxes as they are.
            NewSearch.Data1.Text = SavedVariable.Search_Data1(ChangingChannel, i)
            NewSearch.Data2.Text = SavedVariable.Search_Data2(ChangingChannel, i)
            ' The digital edge choice is a list position. Its count, on the next line, comes from
            ' a separate array and is shown as text through Str.
            NewSearch.DigitalEdge.SelectedIndex = SavedVariable.Search_DigitalEdge(ChangingChannel, i)
            NewSearch.DigitalEdgeHappens.Text = Str(SavedVariable.Search_DigitalEdgeHappens(ChangingChannel, i))
            NewSearch.DigitalStateCompare.SelectedIndex = SavedVariable.Search_DigitalStateCompare(ChangingChannel, i)
            ' NotData1 is a list position as well, so its meaning depends on the order of items in
            ' that list.
            NewSearch.NotData1.SelectedIndex = SavedVariable.Search_NotData1(ChangingChannel, i)
            ' TimeFrom and TimeTo are shown as plain numbers. Their units come from the two unit
            ' lists set further down.
            NewSearch.TimeFrom.Text = Str(SavedVariable.Search_TimeFrom(ChangingChannel, i))
            NewSearch.TimeTo.Text = Str(SavedVariable.Search_TimeTo(ChangingChannel, i))
            ' VB Str always writes a period as the decimal sign, whatever the culture, so a
            ' voltage of 1.5 shows as " 1.5".
            NewSearch.VoltageFrom.Text = Str(SavedVariable.Search_VoltageFrom(ChangingChannel, i))
            NewSearch.VoltageThreshold.Text = Str(SavedVariable.Search_VoltageThreshold(ChangingChannel, i))
            NewSearch.VoltageTo.Text = Str(SavedVariable.Search_VoltageTo(ChangingChannel, i))
            ' The time units are list positions, kept separately for the From and To times.
            NewSearch.TimeUnitsFrom.SelectedIndex = SavedVariable.Search_TimeFromUnits(ChangingChannel, i)
            NewSearch.TimeUnitsTo.SelectedIndex = SavedVariable.Search_TimeToUnits(ChangingChannel, i)
            ' The event is added to SearchStack only after all its fields are set, so the stack
            ' never holds a partly filled event.
            ChannelView.SearchStack.Children.Add(NewSearch)

            ' A label goes between events but not after the last one. So 32 events add 31 labels,
            ' and SearchStack ends with 63 children in the order event, label, event. Event i sits
            ' at child index 2 * i, which matters to any code that walks SearchStack by position.
            If i <> 31 Then
                ' A new Label is made for each gap, because a WPF element can have only one parent
                ' and one label could not sit between two pairs of events.
                Dim AndLabel As New Label
                AndLabel.Content = "           Followed By"
                ChannelView.SearchStack.Children.Add(AndLabel)
            End If
        Next

        ' The timer is started only after every control and all 32 search events are filled, so
        ' its first tick sees the fully loaded window.
        UpdateTimer.Interval = 250
        ' The interval is set before Start, so the timer never runs at any other rate.
        UpdateTimer.Start()
    End Sub

End Class
