Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Interop

Partial Public Class ChannelSettings
    Inherits Window

    ''' <summary>
    ''' Sets the label colours and which selectors show, from three inputs. BusDecoders is a bit
    ''' mask with one bit per bus: 1 USB, 2 CAN, 4 I2C, 8 Async, 16 one-wire, 32 SPI, 64 SM, 128
    ''' I2S, 256 generic serial, 512 parallel, 1024 PS/2 and 16384 custom. Bits not listed change
    ''' nothing here. For example, 37 (32 + 4 + 1) shows the SPI, I2C and USB sections and collapses
    ''' the others. A negative mask such as -1 has every bit set, so it shows every section.
    ''' DigitalChannels is only compared with 8, and AnalogChannels only with 0 and 1. Any digital
    ''' count above 8 gives the same screen, and so does any analog count above 1. Every statement
    ''' touches WPF elements or brushes, so the method must run on the dispatcher thread that owns
    ''' this window.
    ''' </summary>
    Public Sub EnableControls(ByVal BusDecoders As Integer, ByVal DigitalChannels As Integer, ByVal AnalogChannels As Integer)
        'Color code of all logic analyzer shortcuts is the same as the color of their assigned logic
        Dim SolidColorBrushArray(8) As SolidColorBrush
        ' One brush is made per channel and shared by that channel's label in all eleven sections.
        ' If a brush's Color is later changed, the channel's label changes in every section at
        ' once. Each call builds new brushes from SavedVariable.SigColor entries 0 to 7, so colour
        ' changes made since the last call show up on the next call.
        SolidColorBrushArray(0) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(0)))
        ' Brush n wraps the value MediaColorFromDrawingColor returns for SigColor entry n. The
        ' array slot, the SigColor index and the digit at the end of each label name therefore all
        ' match: slot 3 ends up on SSL3, USBL3, SPIL3 and every other label numbered 3.
        SolidColorBrushArray(1) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(1)))
        SolidColorBrushArray(2) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(2)))
        SolidColorBrushArray(3) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(3)))
        SolidColorBrushArray(4) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(4)))
        SolidColorBrushArray(5) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(5)))
        SolidColorBrushArray(6) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(6)))
        ' All eight brushes are built before the first label is touched. If reading an entry or
        ' building a brush throws, the method stops with every background and every visibility
        ' unchanged by this call. It never leaves some rows recoloured and others not.
        SolidColorBrushArray(7) = New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(7)))
        ' Only the labels for channels 0 to 7 are coloured. The 8 to F labels and the CH1 and CH2
        ' labels in every section are given no background by this method. These assignments use
        ' the names as members of this window, while all the visibility code below goes through
        ' ChannelView.
        SSL0.Background = SolidColorBrushArray(0)
        ' SSL0 to SSL7 are coloured here. Further down, in the SSL row, they are set Visible with
        ' no condition on the mask or on the channel counts.
        SSL1.Background = SolidColorBrushArray(1)
        SSL2.Background = SolidColorBrushArray(2)
        SSL3.Background = SolidColorBrushArray(3)
        SSL4.Background = SolidColorBrushArray(4)
        SSL5.Background = SolidColorBrushArray(5)
        SSL6.Background = SolidColorBrushArray(6)
        SSL7.Background = SolidColorBrushArray(7)
        ' The label colours do not depend on BusDecoders, because the mask is read only after
        ' every background is assigned. A mask of 0 still recolours all eight USBL labels, even
        ' though the USB container ends the call collapsed.
        USBL0.Background = SolidColorBrushArray(0)
        USBL1.Background = SolidColorBrushArray(1)
        USBL2.Background = SolidColorBrushArray(2)
        USBL3.Background = SolidColorBrushArray(3)
        USBL4.Background = SolidColorBrushArray(4)
        USBL5.Background = SolidColorBrushArray(5)
        USBL6.Background = SolidColorBrushArray(6)
        USBL7.Background = SolidColorBrushArray(7)
        ' After this row, brush 0 is shared by SSL0, USBL0 and SPIL0, and the sharing grows with
        ' each row. By the end of the block every brush sits on twelve labels: SSLn plus label n
        ' of each of the eleven bus rows.
        SPIL0.Background = SolidColorBrushArray(0)
        SPIL1.Background = SolidColorBrushArray(1)
        SPIL2.Background = SolidColorBrushArray(2)
        SPIL3.Background = SolidColorBrushArray(3)
        SPIL4.Background = SolidColorBrushArray(4)
        SPIL5.Background = SolidColorBrushArray(5)
        SPIL6.Background = SolidColorBrushArray(6)
        SPIL7.Background = SolidColorBrushArray(7)
        ' Assigning a brush stores a reference to the same object, so I2CL5 and SSL5 show the same
        ' colour after this call. That holds even if only one of their sections is visible.
        I2CL0.Background = SolidColorBrushArray(0)
        I2CL1.Background = SolidColorBrushArray(1)
        I2CL2.Background = SolidColorBrushArray(2)
        I2CL3.Background = SolidColorBrushArray(3)
        I2CL4.Background = SolidColorBrushArray(4)
        I2CL5.Background = SolidColorBrushArray(5)
        I2CL6.Background = SolidColorBrushArray(6)
        I2CL7.Background = SolidColorBrushArray(7)
        ' ASYNCL0 to ASYNCL7 are coloured here, while their visibility is decided only inside the
        ' bit-8 branch. The two steps are independent, so the order of the sections below has no
        ' effect on the colours.
        ASYNCL0.Background = SolidColorBrushArray(0)
        ASYNCL1.Background = SolidColorBrushArray(1)
        ASYNCL2.Background = SolidColorBrushArray(2)
        ASYNCL3.Background = SolidColorBrushArray(3)
        ASYNCL4.Background = SolidColorBrushArray(4)
        ASYNCL5.Background = SolidColorBrushArray(5)
        ASYNCL6.Background = SolidColorBrushArray(6)
        ASYNCL7.Background = SolidColorBrushArray(7)
        ' The OWL row follows the same index rule: OWL0 takes SigColor entry 0 and OWL7 takes
        ' entry 7. No OWL label past 7 is given a brush anywhere in this method.
        OWL0.Background = SolidColorBrushArray(0)
        OWL1.Background = SolidColorBrushArray(1)
        OWL2.Background = SolidColorBrushArray(2)
        OWL3.Background = SolidColorBrushArray(3)
        OWL4.Background = SolidColorBrushArray(4)
        OWL5.Background = SolidColorBrushArray(5)
        OWL6.Background = SolidColorBrushArray(6)
        OWL7.Background = SolidColorBrushArray(7)
        ' PS2L0 to PS2L7 are coloured even when the device reports fewer than eight digital
        ' channels, because DigitalChannels is not read in this block. Only labels 8 to F depend
        ' on it, and those are never coloured.
        PS2L0.Background = SolidColorBrushArray(0)
        PS2L1.Background = SolidColorBrushArray(1)
        PS2L2.Background = SolidColorBrushArray(2)
        PS2L3.Background = SolidColorBrushArray(3)
        PS2L4.Background = SolidColorBrushArray(4)
        PS2L5.Background = SolidColorBrushArray(5)
        PS2L6.Background = SolidColorBrushArray(6)
        PS2L7.Background = SolidColorBrushArray(7)
        ' If the index mapping were changed for SML alone, the SM row and the top SSL row would
        ' show the same channel in different colours. Every row uses the same slot for the same
        ' digit.
        SML0.Background = SolidColorBrushArray(0)
        SML1.Background = SolidColorBrushArray(1)
        SML2.Background = SolidColorBrushArray(2)
        SML3.Background = SolidColorBrushArray(3)
        SML4.Background = SolidColorBrushArray(4)
        SML5.Background = SolidColorBrushArray(5)
        SML6.Background = SolidColorBrushArray(6)
        SML7.Background = SolidColorBrushArray(7)
        ' Whatever colour brush 2 carries, I2SL2 shows the same one as SSL2 and the other ten
        ' labels numbered 2.
        I2SL0.Background = SolidColorBrushArray(0)
        I2SL1.Background = SolidColorBrushArray(1)
        I2SL2.Background = SolidColorBrushArray(2)
        I2SL3.Background = SolidColorBrushArray(3)
        I2SL4.Background = SolidColorBrushArray(4)
        I2SL5.Background = SolidColorBrushArray(5)
        I2SL6.Background = SolidColorBrushArray(6)
        I2SL7.Background = SolidColorBrushArray(7)
        ' Each of these assignments replaces whatever brush the CANL label held before the call,
        ' so the colour shown afterwards always comes from this call's SigColor entries.
        CANL0.Background = SolidColorBrushArray(0)
        CANL1.Background = SolidColorBrushArray(1)
        CANL2.Background = SolidColorBrushArray(2)
        CANL3.Background = SolidColorBrushArray(3)
        CANL4.Background = SolidColorBrushArray(4)
        CANL5.Background = SolidColorBrushArray(5)
        CANL6.Background = SolidColorBrushArray(6)
        CANL7.Background = SolidColorBrushArray(7)
        ' SerialL is the third of the four Serial groups, and it is the only one of the four that
        ' this method colours.
        SerialL0.Background = SolidColorBrushArray(0)
        SerialL1.Background = SolidColorBrushArray(1)
        SerialL2.Background = SolidColorBrushArray(2)
        SerialL3.Background = SolidColorBrushArray(3)
        SerialL4.Background = SolidColorBrushArray(4)
        SerialL5.Background = SolidColorBrushArray(5)
        SerialL6.Background = SolidColorBrushArray(6)
        SerialL7.Background = SolidColorBrushArray(7)
        ' The ParallelL row closes the colouring block. On every call, ninety-six Background
        ' assignments run, twelve rows of eight, before any visibility is changed.
        ParallelL0.Background = SolidColorBrushArray(0)
        ParallelL1.Background = SolidColorBrushArray(1)
        ParallelL2.Background = SolidColorBrushArray(2)
        ParallelL3.Background = SolidColorBrushArray(3)
        ParallelL4.Background = SolidColorBrushArray(4)
        ParallelL5.Background = SolidColorBrushArray(5)
        ParallelL6.Background = SolidColorBrushArray(6)
        ParallelL7.Background = SolidColorBrushArray(7)
        ' NoBus is shown on every call, whatever the mask. With a mask of 0 every bus container
        ' below is collapsed, and NoBus stays visible.
        ChannelView.NoBus.Visibility = Visibility.Visible

        ' Here And is the bitwise operator on two Integers. If then treats any nonzero result as
        ' True through an implicit Integer-to-Boolean conversion, which Option Strict On rejects.
        ' Example: 16385 And 16384 gives 16384, which is True, while 1 And 16384 gives 0, which is
        ' False. Every bus test below works the same way.
        If BusDecoders And 16384 Then  'Custom Decoders (Extra Data)
            ' Visibility.Visible here and Windows.Visibility.Visible elsewhere in this method are
            ' the same System.Windows.Visibility value, so the two spellings can be mixed.
            ChannelView.CustomBus.Visibility = Visibility.Visible
            'load data
            ChannelView.CustomParameters.Text = SavedVariable.CustomParameters(ChangingChannel)
        Else
            ' This hides only the container. Neither the text box nor
            ' SavedVariable.CustomParameters is cleared, so setting the bit again shows the saved
            ' entry.
            ChannelView.CustomBus.Visibility = Visibility.Collapsed
        End If

        ' GraphBus is collapsed on every call, and no mask bit makes it visible in this method.
        ChannelView.GraphBus.Visibility = Visibility.Collapsed


        ' DecoderVisibility is reused by every group in the method. Each group first sets it back
        ' to Visible, because the group before it ended on a CH2 test. On a device with fewer than
        ' two analog channels that test leaves it Collapsed, and without the reset channels 0 to 7
        ' of the next group would disappear.
        Dim DecoderVisibility As Visibility = Windows.Visibility.Visible

        ' The eight top-row toggles for channels 0 to 7 are shown on every call, whatever the mask
        ' or the device. The eighth one is named SlotCheck7, not SignalToggle7, and follows the
        ' same rule.
        ChannelView.SignalToggle0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
        ' Worked example for the top row: with DigitalChannels 8 and AnalogChannels 0, these eight
        ' entries show. SlotCheck8 to SlotCheckF, SlotCheckCh1 and SlotCheckCh2 collapse, so 8 of
        ' the row's 18 selectors remain.
        ChannelView.SignalToggle1.Visibility = DecoderVisibility
        ChannelView.SignalToggle2.Visibility = DecoderVisibility
        ChannelView.SignalToggle3.Visibility = DecoderVisibility
        ChannelView.SignalToggle4.Visibility = DecoderVisibility
        ChannelView.SignalToggle5.Visibility = DecoderVisibility
        ChannelView.SignalToggle6.Visibility = DecoderVisibility
        ChannelView.SlotCheck7.Visibility = DecoderVisibility

        ' This comparison appears in every group of every section, so channels 8 to F are shown or
        ' hidden together across all rows. A device with 8 or fewer channels hides all of them,
        ' and a device with 9 to 16 shows all of them. No count hides only some of the upper
        ' selectors. Changing this threshold means changing it in every group below, or the rows
        ' will disagree.
        If DigitalChannels > 8 Then
            ' A DigitalChannels of 9 or 16 lands here, while 8, 0 and any negative count fall to
            ' the Else. Because DigitalChannels does not change during the call, every later copy
            ' of this test gives the same result.
            DecoderVisibility = Windows.Visibility.Visible
        Else
            ' Collapsed is used rather than Hidden. A collapsed WPF element takes no layout space,
            ' so the remaining selectors close up instead of leaving gaps.
            DecoderVisibility = Windows.Visibility.Collapsed
        End If
        ' SlotCheck8 and SlotCheck9 are the first two of the upper eight. They and the six after
        ' them read the variable after the test, so all eight get one identical value.
        ChannelView.SlotCheck8.Visibility = DecoderVisibility
        ChannelView.SlotCheck9.Visibility = DecoderVisibility
        ' SSSA and SSSE sit inside this run of eight upper-channel controls. They follow the same
        ' threshold as the SlotCheck names around them, so a rename here has to be matched on this
        ' line.
        ChannelView.SSSA.Visibility = DecoderVisibility
        ChannelView.SlotCheckB.Visibility = DecoderVisibility
        ChannelView.SlotCheckC.Visibility = DecoderVisibility
        ChannelView.SlotCheckD.Visibility = DecoderVisibility
        ChannelView.SSSE.Visibility = DecoderVisibility
        ChannelView.SlotCheckF.Visibility = DecoderVisibility


        ' CH1 needs at least one analog channel and CH2 needs at least two. So 0 hides both, 1
        ' shows only CH1, and 3 or more still shows only the two. A negative count hides both.
        ' Every section below repeats this pair of tests.
        If AnalogChannels > 0 Then
            ' The variable now switches from the digital result to the analog one. Both branches
            ' overwrite it, so CH1 here depends only on AnalogChannels. Example: (0, 16, 0) shows
            ' all sixteen digital selectors in this row and neither CH entry.
            DecoderVisibility = Windows.Visibility.Visible
        Else
            DecoderVisibility = Windows.Visibility.Collapsed
        End If
        ChannelView.SlotCheckCh1.Visibility = DecoderVisibility

        ' A count of 1 passes the first analog test but fails this one, so SlotCheckCh1 shows and
        ' SlotCheckCh2 collapses. A count of 2 passes both.
        If AnalogChannels > 1 Then
            DecoderVisibility = Windows.Visibility.Visible
        Else
            DecoderVisibility = Windows.Visibility.Collapsed
        End If
        ' After this assignment the variable holds the top row's CH2 result. The reset that
        ' follows overwrites it before it is read.
        ChannelView.SlotCheckCh2.Visibility = DecoderVisibility

        ' The eight SSL labels below are set to Visible directly, so channels 0 to 7 of this row
        ' never depend on the variable. The reset only gives the next test a known starting value.
        DecoderVisibility = Windows.Visibility.Visible
        ChannelView.SSL0.Visibility = Windows.Visibility.Visible ' GalmeVio - Generator Mode
        ChannelView.SSL1.Visibility = Windows.Visibility.Visible
        ChannelView.SSL2.Visibility = Windows.Visibility.Visible
        ChannelView.SSL3.Visibility = Windows.Visibility.Visible
        ChannelView.SSL4.Visibility = Windows.Visibility.Visible
        ChannelView.SSL5.Visibility = Windows.Visibility.Visible
        ChannelView.SSL6.Visibility = Windows.Visibility.Visible
        ChannelView.SSL7.Visibility = Windows.Visibility.Visible

        ' This second copy of the digital test serves the SSL row. It yields the same answer as
        ' the SlotCheck test above, so signal labels 8 to F and SlotCheck selectors 8 to F are
        ' always shown or hidden together.
        If DigitalChannels > 8 Then
            DecoderVisibility = Windows.Visibility.Visible
        Else
            DecoderVisibility = Windows.Visibility.Collapsed
        End If
        ' Trace with DigitalChannels 12: 12 > 8 is True, so SSL8 through SSLF all become Visible
        ' in this call.
        ChannelView.SSL8.Visibility = DecoderVisibility
        ChannelView.SSL9.Visibility = DecoderVisibility
        ChannelView.SSLA.Visibility = DecoderVisibility
        ' The B, C, D and F entries here are named SignalLabel, while the A and E entries keep the
        ' SSL prefix. All eight follow the 8-channel threshold.
        ChannelView.SignalLabelB.Visibility = DecoderVisibility
        ChannelView.SignalLabelC.Visibility = DecoderVisibility
        ChannelView.SignalLabelD.Visibility = DecoderVisibility
        ChannelView.SSLE.Visibility = DecoderVisibility
        ChannelView.SignalLabelF.Visibility = DecoderVisibility

        ' This is the SSL row's CH1 test. With AnalogChannels 2, this test and the next both give
        ' Visible, so the row ends with SlotLabelCh1 and SlotLabelCh2 shown.
        If AnalogChannels > 0 Then
            DecoderVisibility = Windows.Visibility.Visible
        Else
            DecoderVisibility = Windows.Visibility.Collapsed
        End If
        ' The CH1 and CH2 labels follow the analog count but get no colour from SigColor, unlike
        ' SSL0 to SSL7.
        ChannelView.SlotLabelCh1.Visibility = DecoderVisibility

        ' Every later branch begins with its own reset, so the CH2 result left in the variable
        ' after this test is never read, whichever bits are set.
        If AnalogChannels > 1 Then
            DecoderVisibility = Windows.Visibility.Visible
        Else
            DecoderVisibility = Windows.Visibility.Collapsed
        End If
        ChannelView.SlotLabelCh2.Visibility = DecoderVisibility


        ' SPI section, bit 32. Five selector groups share the SPI container: SPIDATAS, SPIDATA2S,
        ' SPIS, SPIL and SPISCKS. Each group runs the same 0 to 7, 8 to F and CH1/CH2 steps.
        ' Example: mask 32 on a device with 16 digital and 1 analog channel shows 17 selectors per
        ' group (8 + 8 + CH1).
        If BusDecoders And 32 Then  'SPI Decoders
            ' From here to the end of the branch, 90 selectors are updated, 18 in each of the five
            ' groups: eight for channels 0 to 7, eight for 8 to F, and the CH1 and CH2 entries.
            ChannelView.SPIBus.Visibility = Visibility.Visible
            ' Back to Visible, because the variable still holds the CH2 result from the SSL row
            ' above.
            DecoderVisibility = Windows.Visibility.Visible
            ' SPIDATAS0 to SPIDATAS7 read the variable right after its reset, so they become
            ' Visible on every call that has bit 32 set.
            ChannelView.SPIDATAS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.SPIDATAS1.Visibility = DecoderVisibility
            ChannelView.SPIDATAS2.Visibility = DecoderVisibility
            ChannelView.SPIDATAS3.Visibility = DecoderVisibility
            ChannelView.SPIDATAS4.Visibility = DecoderVisibility
            ChannelView.SPIDATAS5.Visibility = DecoderVisibility
            ChannelView.SPIDATAS6.Visibility = DecoderVisibility
            ChannelView.SPIDATAS7.Visibility = DecoderVisibility

            ' Example for this group with inputs (32, 8, 2): 8 > 8 is False, so SPIDATAS8 to
            ' SPIDATASF collapse. The group ends with 10 of its 18 entries showing: channels 0 to
            ' 7 plus CH1 and CH2.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIDATAS8.Visibility = DecoderVisibility
            ChannelView.SPIDATAS9.Visibility = DecoderVisibility
            ChannelView.SPIDATASA.Visibility = DecoderVisibility
            ChannelView.SPIDATASB.Visibility = DecoderVisibility
            ChannelView.SPIDATASC.Visibility = DecoderVisibility
            ChannelView.SPIDATASD.Visibility = DecoderVisibility
            ChannelView.SPIDATASE.Visibility = DecoderVisibility
            ChannelView.SPIDATASF.Visibility = DecoderVisibility

            ' The analog tests have to follow the assignments for 8 to F, because they overwrite
            ' the variable. If those assignments were moved after this test, SPIDATAS8 to
            ' SPIDATASF would receive the CH1 result instead.
            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIDATASCH2.Visibility = DecoderVisibility

            ' SPIBus is already visible from the start of this branch. This assignment leaves it
            ' visible and has no effect on the SPIDATA2S group that follows.
            ChannelView.SPIBus.Visibility = Visibility.Visible
            ' Trace with AnalogChannels 1: the SPIDATASCH2 test left the variable Collapsed. This
            ' reset is what keeps SPIDATA2S0 to SPIDATA2S7 visible in that case.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.SPIDATA2S0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.SPIDATA2S1.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S2.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S3.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S4.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S5.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S6.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S7.Visibility = DecoderVisibility

            ' SPIDATA2S runs the same digital test as SPIDATAS, so for any input the two SPI data
            ' rows show exactly the same set of channels.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIDATA2S8.Visibility = DecoderVisibility
            ChannelView.SPIDATA2S9.Visibility = DecoderVisibility
            ChannelView.SPIDATA2SA.Visibility = DecoderVisibility
            ChannelView.SPIDATA2SB.Visibility = DecoderVisibility
            ChannelView.SPIDATA2SC.Visibility = DecoderVisibility
            ChannelView.SPIDATA2SD.Visibility = DecoderVisibility
            ChannelView.SPIDATA2SE.Visibility = DecoderVisibility
            ChannelView.SPIDATA2SF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIDATA2SCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIDATA2SCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' The SPIS, SPIL and SPISCKS groups set channels 0 to 7 with Visible directly. While
            ' the SPI bit is set, those channels are always shown, whatever the device.
            ChannelView.SPIS0.Visibility = Windows.Visibility.Visible ' GalmeVio - Generator Mode
            ChannelView.SPIS1.Visibility = Windows.Visibility.Visible
            ChannelView.SPIS2.Visibility = Windows.Visibility.Visible
            ChannelView.SPIS3.Visibility = Windows.Visibility.Visible
            ChannelView.SPIS4.Visibility = Windows.Visibility.Visible
            ChannelView.SPIS5.Visibility = Windows.Visibility.Visible
            ChannelView.SPIS6.Visibility = Windows.Visibility.Visible
            ChannelView.SPIS7.Visibility = Windows.Visibility.Visible

            ' With inputs (32, 16, 0), the SPIS row shows all sixteen digital entries and
            ' collapses SPISCH1 and SPISCH2, so 16 of its 18 entries show.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIS8.Visibility = DecoderVisibility
            ChannelView.SPIS9.Visibility = DecoderVisibility
            ChannelView.SPISA.Visibility = DecoderVisibility
            ChannelView.SPISB.Visibility = DecoderVisibility
            ChannelView.SPISC.Visibility = DecoderVisibility
            ChannelView.SPISD.Visibility = DecoderVisibility
            ChannelView.SPISE.Visibility = DecoderVisibility
            ChannelView.SPISF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPISCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPISCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' SPIL0 to SPIL7 received brushes 0 to 7 at the top of the method, so when shown they
            ' carry the channel colours. SPIL8 to SPILF do not.
            ChannelView.SPIL0.Visibility = Windows.Visibility.Visible ' GalmeVio - Generator Mode
            ChannelView.SPIL1.Visibility = Windows.Visibility.Visible
            ChannelView.SPIL2.Visibility = Windows.Visibility.Visible
            ChannelView.SPIL3.Visibility = Windows.Visibility.Visible
            ChannelView.SPIL4.Visibility = Windows.Visibility.Visible
            ChannelView.SPIL5.Visibility = Windows.Visibility.Visible
            ChannelView.SPIL6.Visibility = Windows.Visibility.Visible
            ChannelView.SPIL7.Visibility = Windows.Visibility.Visible

            ' DigitalChannels 0 also fails this test. Even a device that reports no digital
            ' channels therefore still shows SPIL0 to SPIL7 here, because those were set without
            ' any test.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPIL8.Visibility = DecoderVisibility
            ChannelView.SPIL9.Visibility = DecoderVisibility
            ChannelView.SPILA.Visibility = DecoderVisibility
            ChannelView.SPILB.Visibility = DecoderVisibility
            ChannelView.SPILC.Visibility = DecoderVisibility
            ChannelView.SPILD.Visibility = DecoderVisibility
            ChannelView.SPILE.Visibility = DecoderVisibility
            ChannelView.SPILF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPILCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPILCH2.Visibility = DecoderVisibility


            ' This starts the fifth and last SPI group, SPISCKS. Like SPIS and SPIL, it writes
            ' channels 0 to 7 with the literal Visible, so this reset only gives the digital test
            ' a known starting value.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.SPISCKS0.Visibility = Windows.Visibility.Visible ' GalmeVio - Generator Mode
            ChannelView.SPISCKS1.Visibility = Windows.Visibility.Visible
            ChannelView.SPISCKS2.Visibility = Windows.Visibility.Visible
            ChannelView.SPISCKS3.Visibility = Windows.Visibility.Visible
            ChannelView.SPISCKS4.Visibility = Windows.Visibility.Visible
            ChannelView.SPISCKS5.Visibility = Windows.Visibility.Visible
            ChannelView.SPISCKS6.Visibility = Windows.Visibility.Visible
            ChannelView.SPISCKS7.Visibility = Windows.Visibility.Visible

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPISCKS8.Visibility = DecoderVisibility
            ChannelView.SPISCKS9.Visibility = DecoderVisibility
            ChannelView.SPISCKSA.Visibility = DecoderVisibility
            ChannelView.SPISCKSB.Visibility = DecoderVisibility
            ChannelView.SPISCKSC.Visibility = DecoderVisibility
            ChannelView.SPISCKSD.Visibility = DecoderVisibility
            ChannelView.SPISCKSE.Visibility = DecoderVisibility
            ChannelView.SPISCKSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPISCKSCH1.Visibility = DecoderVisibility

            ' This is the last test in the SPI branch. With AnalogChannels 0 or 1, the variable
            ' leaves the branch Collapsed, and the I2C branch resets it before reading.
            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SPISCKSCH2.Visibility = DecoderVisibility

        Else
            ' When the SPI bit is clear, only the container is collapsed. The SPI selectors keep
            ' the visibility they were given on an earlier call, and they are recomputed only on a
            ' call where bit 32 is set again.
            ChannelView.SPIBus.Visibility = Windows.Visibility.Collapsed
        End If

        ' I2C section, bit 4. It has three groups: I2CDATAS, I2CL and I2CSCKS. Example: mask 6 (4
        ' + 2) shows I2C and CAN together.
        If BusDecoders And 4 Then 'I2C Decoders
            ' After showing I2CBus, the I2C branch updates 54 selectors in three groups of 18.
            ChannelView.I2CBus.Visibility = Visibility.Visible
            ' The reset is needed here because the SPI branch, if it ran, ended with the variable
            ' Collapsed on a device with fewer than two analog channels.
            DecoderVisibility = Windows.Visibility.Visible
            ' Unlike SPIS and SPIL, all three I2C groups write channels 0 to 7 through the freshly
            ' reset variable. Each of them comes out Visible, the same as with a literal.
            ChannelView.I2CDATAS0.Visibility = DecoderVisibility 'Analyzer Mode
            ChannelView.I2CDATAS1.Visibility = DecoderVisibility
            ChannelView.I2CDATAS2.Visibility = DecoderVisibility
            ChannelView.I2CDATAS3.Visibility = DecoderVisibility
            ChannelView.I2CDATAS4.Visibility = DecoderVisibility
            ChannelView.I2CDATAS5.Visibility = DecoderVisibility
            ChannelView.I2CDATAS6.Visibility = DecoderVisibility
            ChannelView.I2CDATAS7.Visibility = DecoderVisibility

            ' Trace (4, 16, 1): 16 > 8 shows I2CDATAS8 to I2CDATASF. The CH1 test passes and the
            ' CH2 test fails, so I2CDATAS ends with 17 of its 18 entries visible.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CDATAS8.Visibility = DecoderVisibility
            ChannelView.I2CDATAS9.Visibility = DecoderVisibility
            ChannelView.I2CDATASA.Visibility = DecoderVisibility
            ChannelView.I2CDATASB.Visibility = DecoderVisibility
            ChannelView.I2CDATASC.Visibility = DecoderVisibility
            ChannelView.I2CDATASD.Visibility = DecoderVisibility
            ChannelView.I2CDATASE.Visibility = DecoderVisibility
            ChannelView.I2CDATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CDATASCH2.Visibility = DecoderVisibility


            DecoderVisibility = Windows.Visibility.Visible
            ' I2CL0 to I2CL7 were coloured with brushes 0 to 7 above. Only these eight of the I2CL
            ' labels carry a signal colour.
            ChannelView.I2CL0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.I2CL1.Visibility = DecoderVisibility
            ChannelView.I2CL2.Visibility = DecoderVisibility
            ChannelView.I2CL3.Visibility = DecoderVisibility
            ChannelView.I2CL4.Visibility = DecoderVisibility
            ChannelView.I2CL5.Visibility = DecoderVisibility
            ChannelView.I2CL6.Visibility = DecoderVisibility
            ChannelView.I2CL7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CL8.Visibility = DecoderVisibility
            ChannelView.I2CL9.Visibility = DecoderVisibility
            ChannelView.I2CLA.Visibility = DecoderVisibility
            ChannelView.I2CLB.Visibility = DecoderVisibility
            ChannelView.I2CLC.Visibility = DecoderVisibility
            ChannelView.I2CLD.Visibility = DecoderVisibility
            ChannelView.I2CLE.Visibility = DecoderVisibility
            ChannelView.I2CLF.Visibility = DecoderVisibility

            ' I2CL's CH1 and CH2 labels use the same analog tests as SlotLabelCh1 and SlotLabelCh2
            ' in the top row, so the I2C label row and the SSL row show the same analog entries.
            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CLCH2.Visibility = DecoderVisibility


            ' I2CSCKS is the last I2C group. Its eighteen entries go through the same reset,
            ' digital test and two analog tests, in that order.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.I2CSCKS0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.I2CSCKS1.Visibility = DecoderVisibility
            ChannelView.I2CSCKS2.Visibility = DecoderVisibility
            ChannelView.I2CSCKS3.Visibility = DecoderVisibility
            ChannelView.I2CSCKS4.Visibility = DecoderVisibility
            ChannelView.I2CSCKS5.Visibility = DecoderVisibility
            ChannelView.I2CSCKS6.Visibility = DecoderVisibility
            ChannelView.I2CSCKS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CSCKS8.Visibility = DecoderVisibility
            ChannelView.I2CSCKS9.Visibility = DecoderVisibility
            ChannelView.I2CSCKSA.Visibility = DecoderVisibility
            ChannelView.I2CSCKSB.Visibility = DecoderVisibility
            ChannelView.I2CSCKSC.Visibility = DecoderVisibility
            ChannelView.I2CSCKSD.Visibility = DecoderVisibility
            ChannelView.I2CSCKSE.Visibility = DecoderVisibility
            ChannelView.I2CSCKSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CSCKSCH1.Visibility = DecoderVisibility

            ' With AnalogChannels 3 this test still gives Visible, the same as with 2. No selector
            ' exists beyond CH2 for a third channel to show on.
            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2CSCKSCH2.Visibility = DecoderVisibility

        Else
            ' Like the other sections, an unset I2C bit collapses only the container. The
            ' selectors keep their previous state until the bit is set again.
            ChannelView.I2CBus.Visibility = Windows.Visibility.Collapsed
        End If


        ' Async section, bit 8. It has three groups: ASYNCDATAS, ASYNCDATA2S and ASYNCL. Example:
        ' mask 8 alone leaves only the Async section visible, together with NoBus and the top
        ' rows.
        If BusDecoders And 8 Then 'Async Decoders
            ' AsyncBus is shown first, and then 54 selectors in three groups of 18 are updated.
            ChannelView.AsyncBus.Visibility = Visibility.Visible
            ' ASYNCDATAS0 to ASYNCDATAS7 read this reset straight away, so they come out Visible
            ' whatever value the I2C branch left in the variable.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.ASYNCDATAS0.Visibility = DecoderVisibility 'Analyzer Mode
            ChannelView.ASYNCDATAS1.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS2.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS3.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS4.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS5.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS6.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS7.Visibility = DecoderVisibility

            ' Trace (8, 8, 0): the digital test fails and both analog tests fail. Each Async group
            ' shows only channels 0 to 7, which is 8 of 18 entries per group and 24 of 54 across
            ' the section.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCDATAS8.Visibility = DecoderVisibility
            ChannelView.ASYNCDATAS9.Visibility = DecoderVisibility
            ChannelView.ASYNCDATASA.Visibility = DecoderVisibility
            ChannelView.ASYNCDATASB.Visibility = DecoderVisibility
            ChannelView.ASYNCDATASC.Visibility = DecoderVisibility
            ChannelView.ASYNCDATASD.Visibility = DecoderVisibility
            ChannelView.ASYNCDATASE.Visibility = DecoderVisibility
            ChannelView.ASYNCDATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCDATASCH2.Visibility = DecoderVisibility

            ' The second Async data group goes through the same three steps as the first, so the
            ' two rows always agree on the device's channels.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.ASYNCDATA2S0.Visibility = DecoderVisibility 'Analyzer Mode
            ChannelView.ASYNCDATA2S1.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S2.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S3.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S4.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S5.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S6.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCDATA2S8.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2S9.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2SA.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2SB.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2SC.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2SD.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2SE.Visibility = DecoderVisibility
            ChannelView.ASYNCDATA2SF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCDATA2SCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCDATA2SCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' ASYNCL0 to ASYNCL7 share the per-channel brushes created at the top of the method.
            ChannelView.ASYNCL0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.ASYNCL1.Visibility = DecoderVisibility
            ChannelView.ASYNCL2.Visibility = DecoderVisibility
            ChannelView.ASYNCL3.Visibility = DecoderVisibility
            ChannelView.ASYNCL4.Visibility = DecoderVisibility
            ChannelView.ASYNCL5.Visibility = DecoderVisibility
            ChannelView.ASYNCL6.Visibility = DecoderVisibility
            ChannelView.ASYNCL7.Visibility = DecoderVisibility

            ' The ASYNCL row uses the same test as the two Async data rows. ASYNCL8 to ASYNCLF are
            ' therefore shown exactly when ASYNCDATAS8 to F and ASYNCDATA2S8 to F are.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCL8.Visibility = DecoderVisibility
            ChannelView.ASYNCL9.Visibility = DecoderVisibility
            ChannelView.ASYNCLA.Visibility = DecoderVisibility
            ChannelView.ASYNCLB.Visibility = DecoderVisibility
            ChannelView.ASYNCLC.Visibility = DecoderVisibility
            ChannelView.ASYNCLD.Visibility = DecoderVisibility
            ChannelView.ASYNCLE.Visibility = DecoderVisibility
            ChannelView.ASYNCLF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ASYNCLCH2.Visibility = DecoderVisibility

        Else
            ' When bit 8 is clear, none of the 54 Async selectors is written; AsyncBus is the only
            ' control this call changes in the section.
            ChannelView.AsyncBus.Visibility = Windows.Visibility.Collapsed
        End If

        ' CAN section, bit 2. It has two groups: CANDATAS and CANL. Any odd-free mask containing
        ' 2, such as 2, 6 or 34, shows it.
        If BusDecoders And 2 Then  'CAN Decoders
            ' Example: mask 3, which is 2 + 1, enters this branch and the USB branch at the end of
            ' the method, while mask 4 skips it. CAN has two groups, so 36 selectors are updated
            ' here.
            ChannelView.CANBus.Visibility = Visibility.Visible

            ' Each section starts with its own reset and writes only its own controls. The
            ' sections therefore do not depend on each other, and their order in the method does
            ' not change the result.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.CANDATAS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.CANDATAS1.Visibility = DecoderVisibility
            ChannelView.CANDATAS2.Visibility = DecoderVisibility
            ChannelView.CANDATAS3.Visibility = DecoderVisibility
            ChannelView.CANDATAS4.Visibility = DecoderVisibility
            ChannelView.CANDATAS5.Visibility = DecoderVisibility
            ChannelView.CANDATAS6.Visibility = DecoderVisibility
            ChannelView.CANDATAS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.CANDATAS8.Visibility = DecoderVisibility
            ChannelView.CANDATAS9.Visibility = DecoderVisibility
            ChannelView.CANDATASA.Visibility = DecoderVisibility
            ChannelView.CANDATASB.Visibility = DecoderVisibility
            ChannelView.CANDATASC.Visibility = DecoderVisibility
            ChannelView.CANDATASD.Visibility = DecoderVisibility
            ChannelView.CANDATASE.Visibility = DecoderVisibility
            ChannelView.CANDATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.CANDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.CANDATASCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' CANL0 to CANL7 carry channel colours 0 to 7, and the remaining CANL labels do not.
            ChannelView.CANL0.Visibility = DecoderVisibility ' GalmeVio - Generator Mode
            ChannelView.CANL1.Visibility = DecoderVisibility
            ChannelView.CANL2.Visibility = DecoderVisibility
            ChannelView.CANL3.Visibility = DecoderVisibility
            ChannelView.CANL4.Visibility = DecoderVisibility
            ChannelView.CANL5.Visibility = DecoderVisibility
            ChannelView.CANL6.Visibility = DecoderVisibility
            ChannelView.CANL7.Visibility = DecoderVisibility


            ' The CANL row repeats the digital test rather than relying on the CANDATAS result,
            ' because the variable was reset to Visible in between.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.CANL8.Visibility = DecoderVisibility
            ChannelView.CANL9.Visibility = DecoderVisibility
            ChannelView.CANLA.Visibility = DecoderVisibility
            ChannelView.CANLB.Visibility = DecoderVisibility
            ChannelView.CANLC.Visibility = DecoderVisibility
            ChannelView.CANLD.Visibility = DecoderVisibility
            ChannelView.CANLE.Visibility = DecoderVisibility
            ChannelView.CANLF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.CANLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.CANLCH2.Visibility = DecoderVisibility
        Else
            ' When bit 2 is clear, the 36 CAN selectors are not touched; only CANBus changes.
            ChannelView.CANBus.Visibility = Windows.Visibility.Collapsed
        End If


        ' One-wire section, bit 16. It has two groups: OWS and OWL. Example: 16 + 32 = 48 shows
        ' one-wire and SPI.
        If BusDecoders And 16 Then 'OWIRE
            ' One-wire has two groups, OWS and OWL, so 36 selectors change when bit 16 is set.
            ChannelView.OneWireBus.Visibility = Visibility.Visible

            ' The reset matters here because the CAN branch before this, if it ran, may have left
            ' the variable Collapsed.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.OWS0.Visibility = DecoderVisibility
            ChannelView.OWS1.Visibility = DecoderVisibility
            ChannelView.OWS2.Visibility = DecoderVisibility
            ChannelView.OWS3.Visibility = DecoderVisibility
            ChannelView.OWS4.Visibility = DecoderVisibility
            ChannelView.OWS5.Visibility = DecoderVisibility
            ChannelView.OWS6.Visibility = DecoderVisibility
            ChannelView.OWS7.Visibility = DecoderVisibility

            ' Trace (16, 9, 2): 9 > 8 shows OWS8 to OWSF, and both analog tests pass, so the OWS
            ' row ends with all 18 entries visible.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.OWS8.Visibility = DecoderVisibility
            ChannelView.OWS9.Visibility = DecoderVisibility
            ChannelView.OWSA.Visibility = DecoderVisibility
            ChannelView.OWSB.Visibility = DecoderVisibility
            ChannelView.OWSC.Visibility = DecoderVisibility
            ChannelView.OWSD.Visibility = DecoderVisibility
            ChannelView.OWSE.Visibility = DecoderVisibility
            ChannelView.OWSF.Visibility = DecoderVisibility


            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.OWSCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.OWSCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' OWL0 to OWL7 are among the labels coloured at the top of the method.
            ChannelView.OWL0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.OWL1.Visibility = DecoderVisibility
            ChannelView.OWL2.Visibility = DecoderVisibility
            ChannelView.OWL3.Visibility = DecoderVisibility
            ChannelView.OWL4.Visibility = DecoderVisibility
            ChannelView.OWL5.Visibility = DecoderVisibility
            ChannelView.OWL6.Visibility = DecoderVisibility
            ChannelView.OWL7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.OWL8.Visibility = DecoderVisibility
            ChannelView.OWL9.Visibility = DecoderVisibility
            ChannelView.OWLA.Visibility = DecoderVisibility
            ChannelView.OWLB.Visibility = DecoderVisibility
            ChannelView.OWLC.Visibility = DecoderVisibility
            ChannelView.OWLD.Visibility = DecoderVisibility
            ChannelView.OWLE.Visibility = DecoderVisibility
            ChannelView.OWLF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.OWLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.OWLCH2.Visibility = DecoderVisibility

        Else
            ' With mask 32 alone this Else runs, so OneWireBus collapses while the SPI section
            ' stays visible.
            ChannelView.OneWireBus.Visibility = Windows.Visibility.Collapsed
        End If


        ' PS/2 section, bit 1024. It has three groups: PS2DATAS, PS2CLOCKS and PS2L. Example: 1024
        ' + 256 = 1280 shows PS/2 and generic serial.
        If BusDecoders And 1024 Then 'PS/2 decoders
            ' PS/2 updates 54 selectors in three groups of 18 after showing PS2Bus.
            ChannelView.PS2Bus.Visibility = Visibility.Visible
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.PS2DATAS0.Visibility = DecoderVisibility 'Analyzer Mode
            ChannelView.PS2DATAS1.Visibility = DecoderVisibility
            ChannelView.PS2DATAS2.Visibility = DecoderVisibility
            ChannelView.PS2DATAS3.Visibility = DecoderVisibility
            ChannelView.PS2DATAS4.Visibility = DecoderVisibility
            ChannelView.PS2DATAS5.Visibility = DecoderVisibility
            ChannelView.PS2DATAS6.Visibility = DecoderVisibility
            ChannelView.PS2DATAS7.Visibility = DecoderVisibility

            ' Trace (1024, 4, 1): 4 > 8 fails, so PS2DATAS8 to PS2DATASF collapse. CH1 shows and
            ' CH2 collapses, leaving 9 of 18 in this row.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2DATAS8.Visibility = DecoderVisibility
            ChannelView.PS2DATAS9.Visibility = DecoderVisibility
            ChannelView.PS2DATASA.Visibility = DecoderVisibility
            ChannelView.PS2DATASB.Visibility = DecoderVisibility
            ChannelView.PS2DATASC.Visibility = DecoderVisibility
            ChannelView.PS2DATASD.Visibility = DecoderVisibility
            ChannelView.PS2DATASE.Visibility = DecoderVisibility
            ChannelView.PS2DATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2DATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2DATASCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' The PS2CLOCKS group is handled exactly like PS2DATAS, so both selectors offer the
            ' same set of channels.
            ChannelView.PS2CLOCKS0.Visibility = DecoderVisibility 'Analyzer Mode
            ChannelView.PS2CLOCKS1.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS2.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS3.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS4.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS5.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS6.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2CLOCKS8.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKS9.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKSA.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKSB.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKSC.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKSD.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKSE.Visibility = DecoderVisibility
            ChannelView.PS2CLOCKSF.Visibility = DecoderVisibility


            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2CLOCKSCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2CLOCKSCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.PS2L0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.PS2L1.Visibility = DecoderVisibility
            ChannelView.PS2L2.Visibility = DecoderVisibility
            ChannelView.PS2L3.Visibility = DecoderVisibility
            ChannelView.PS2L4.Visibility = DecoderVisibility
            ChannelView.PS2L5.Visibility = DecoderVisibility
            ChannelView.PS2L6.Visibility = DecoderVisibility
            ChannelView.PS2L7.Visibility = DecoderVisibility

            ' The three PS/2 rows run the same digital test, so PS2DATAS, PS2CLOCKS and PS2L
            ' always agree on channels 8 to F.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2L8.Visibility = DecoderVisibility
            ChannelView.PS2L9.Visibility = DecoderVisibility
            ChannelView.PS2LA.Visibility = DecoderVisibility
            ChannelView.PS2LB.Visibility = DecoderVisibility
            ChannelView.PS2LC.Visibility = DecoderVisibility
            ChannelView.PS2LD.Visibility = DecoderVisibility
            ChannelView.PS2LE.Visibility = DecoderVisibility
            ChannelView.PS2LF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2LCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.PS2LCH2.Visibility = DecoderVisibility

        Else
            ' With mask 1280 this Else is skipped. With 256 alone it runs, and only PS2Bus is
            ' collapsed.
            ChannelView.PS2Bus.Visibility = Windows.Visibility.Collapsed
        End If


        ' Generic serial section, bit 256. It has four groups: SerialDATAS, SerialS, SerialL and
        ' SerialSCKS, and it is the largest section apart from SPI.
        If BusDecoders And 256 Then 'Generic Serial decoders
            ' Four groups of 18 make 72 selectors updated when bit 256 is set, second only to the
            ' 90 of the SPI section.
            ChannelView.SerialBus.Visibility = Visibility.Visible
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.SerialDATAS0.Visibility = DecoderVisibility 'Analyzer Mode
            ChannelView.SerialDATAS1.Visibility = DecoderVisibility
            ChannelView.SerialDATAS2.Visibility = DecoderVisibility
            ChannelView.SerialDATAS3.Visibility = DecoderVisibility
            ChannelView.SerialDATAS4.Visibility = DecoderVisibility
            ChannelView.SerialDATAS5.Visibility = DecoderVisibility
            ChannelView.SerialDATAS6.Visibility = DecoderVisibility
            ChannelView.SerialDATAS7.Visibility = DecoderVisibility

            ' Trace (256, 16, 2): every test passes, so all four Serial rows show all 18 entries,
            ' 72 visible selectors in the section.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialDATAS8.Visibility = DecoderVisibility
            ChannelView.SerialDATAS9.Visibility = DecoderVisibility
            ChannelView.SerialDATASA.Visibility = DecoderVisibility
            ChannelView.SerialDATASB.Visibility = DecoderVisibility
            ChannelView.SerialDATASC.Visibility = DecoderVisibility
            ChannelView.SerialDATASD.Visibility = DecoderVisibility
            ChannelView.SerialDATASE.Visibility = DecoderVisibility
            ChannelView.SerialDATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialDATASCH2.Visibility = DecoderVisibility

            ' SerialS writes channels 0 to 7 through the variable, whereas SPIS in the SPI section
            ' uses the literal Visible. Both end as Visible.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.SerialS0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.SerialS1.Visibility = DecoderVisibility
            ChannelView.SerialS2.Visibility = DecoderVisibility
            ChannelView.SerialS3.Visibility = DecoderVisibility
            ChannelView.SerialS4.Visibility = DecoderVisibility
            ChannelView.SerialS5.Visibility = DecoderVisibility
            ChannelView.SerialS6.Visibility = DecoderVisibility
            ChannelView.SerialS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialS8.Visibility = DecoderVisibility
            ChannelView.SerialS9.Visibility = DecoderVisibility
            ChannelView.SerialSA.Visibility = DecoderVisibility
            ChannelView.SerialSB.Visibility = DecoderVisibility
            ChannelView.SerialSC.Visibility = DecoderVisibility
            ChannelView.SerialSD.Visibility = DecoderVisibility
            ChannelView.SerialSE.Visibility = DecoderVisibility
            ChannelView.SerialSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialSCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialSCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' SerialL0 to SerialL7 share the channel brushes. SerialL8 to SerialLF are shown here
            ' but never coloured.
            ChannelView.SerialL0.Visibility = DecoderVisibility 'Generator Mode
            ChannelView.SerialL1.Visibility = DecoderVisibility
            ChannelView.SerialL2.Visibility = DecoderVisibility
            ChannelView.SerialL3.Visibility = DecoderVisibility
            ChannelView.SerialL4.Visibility = DecoderVisibility
            ChannelView.SerialL5.Visibility = DecoderVisibility
            ChannelView.SerialL6.Visibility = DecoderVisibility
            ChannelView.SerialL7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialL8.Visibility = DecoderVisibility
            ChannelView.SerialL9.Visibility = DecoderVisibility
            ChannelView.SerialLA.Visibility = DecoderVisibility
            ChannelView.SerialLB.Visibility = DecoderVisibility
            ChannelView.SerialLC.Visibility = DecoderVisibility
            ChannelView.SerialLD.Visibility = DecoderVisibility
            ChannelView.SerialLE.Visibility = DecoderVisibility
            ChannelView.SerialLF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialLCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' The reset above is needed because the SerialL group ended with the CH2 test.
            ChannelView.SerialSCKS0.Visibility = DecoderVisibility
            ChannelView.SerialSCKS1.Visibility = DecoderVisibility
            ChannelView.SerialSCKS2.Visibility = DecoderVisibility
            ChannelView.SerialSCKS3.Visibility = DecoderVisibility
            ChannelView.SerialSCKS4.Visibility = DecoderVisibility
            ChannelView.SerialSCKS5.Visibility = DecoderVisibility
            ChannelView.SerialSCKS6.Visibility = DecoderVisibility
            ChannelView.SerialSCKS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialSCKS8.Visibility = DecoderVisibility
            ChannelView.SerialSCKS9.Visibility = DecoderVisibility
            ChannelView.SerialSCKSA.Visibility = DecoderVisibility
            ChannelView.SerialSCKSB.Visibility = DecoderVisibility
            ChannelView.SerialSCKSC.Visibility = DecoderVisibility
            ChannelView.SerialSCKSD.Visibility = DecoderVisibility
            ChannelView.SerialSCKSE.Visibility = DecoderVisibility
            ChannelView.SerialSCKSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialSCKSCH1.Visibility = DecoderVisibility

            ' This is the last test of the Serial branch. The variable leaves holding the
            ' SerialSCKSCH2 result, which the Parallel branch overwrites before reading.
            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SerialSCKSCH2.Visibility = DecoderVisibility

        Else
            ' With bit 256 clear, only SerialBus is collapsed; the 72 Serial selectors keep the
            ' values from the last call that set the bit.
            ChannelView.SerialBus.Visibility = Windows.Visibility.Collapsed
        End If


        ' Parallel section, bit 512. It has three groups: ParallelDATAS, ParallelCLOCK and
        ' ParallelL. Unlike the other sections, its container is set at the end of the branch, not
        ' the start.
        If BusDecoders And 512 Then ' Interop - Parallel
            ' Because the container is set last in this branch, this reset is the branch's first
            ' statement. Three groups of 18, 54 selectors, follow.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.ParallelDATAS0.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS1.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS2.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS3.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS4.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS5.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS6.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS7.Visibility = DecoderVisibility

            ' Trace (512, 8, 1): ParallelDATAS keeps channels 0 to 7 and CH1, 9 of 18, while
            ' ParallelDATAS8 to ParallelDATASF and ParallelDATASCH2 collapse.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelDATAS8.Visibility = DecoderVisibility
            ChannelView.ParallelDATAS9.Visibility = DecoderVisibility
            ChannelView.ParallelDATASA.Visibility = DecoderVisibility
            ChannelView.ParallelDATASB.Visibility = DecoderVisibility
            ChannelView.ParallelDATASC.Visibility = DecoderVisibility
            ChannelView.ParallelDATASD.Visibility = DecoderVisibility
            ChannelView.ParallelDATASE.Visibility = DecoderVisibility
            ChannelView.ParallelDATASF.Visibility = DecoderVisibility


            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelDATASCH1.Visibility = DecoderVisibility


            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelDATASCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.ParallelCLOCK0.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK1.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK2.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK3.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK4.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK5.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK6.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK7.Visibility = DecoderVisibility

            ' ParallelCLOCK repeats the test used for ParallelDATAS, so the clock and data
            ' selectors offer the same channels.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelCLOCK8.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCK9.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCKA.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCKB.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCKC.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCKD.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCKE.Visibility = DecoderVisibility
            ChannelView.ParallelCLOCKF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelCLOCKCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelCLOCKCH2.Visibility = DecoderVisibility


            ' ParallelL0 to ParallelL7 are the last labels that received a brush at the top. Here
            ' they are set through the variable, which holds Visible after the reset.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.ParallelL0.Visibility = DecoderVisibility
            ChannelView.ParallelL1.Visibility = DecoderVisibility
            ChannelView.ParallelL2.Visibility = DecoderVisibility
            ChannelView.ParallelL3.Visibility = DecoderVisibility
            ChannelView.ParallelL4.Visibility = DecoderVisibility
            ChannelView.ParallelL5.Visibility = DecoderVisibility
            ChannelView.ParallelL6.Visibility = DecoderVisibility
            ChannelView.ParallelL7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelL8.Visibility = DecoderVisibility
            ChannelView.ParallelL9.Visibility = DecoderVisibility
            ChannelView.ParallelLA.Visibility = DecoderVisibility
            ChannelView.ParallelLB.Visibility = DecoderVisibility
            ChannelView.ParallelLC.Visibility = DecoderVisibility
            ChannelView.ParallelLD.Visibility = DecoderVisibility
            ChannelView.ParallelLE.Visibility = DecoderVisibility
            ChannelView.ParallelLF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelLCH1.Visibility = DecoderVisibility

            ' With AnalogChannels 1, ParallelLCH2 collapses here while ParallelLCH1 stays visible,
            ' matching the two data rows above.
            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.ParallelLCH2.Visibility = DecoderVisibility

            ' The whole method runs before WPF's next layout pass, so showing the container last
            ' gives the same result as showing it first, as the other sections do.
            ChannelView.ParallelBus.Visibility = Visibility.Visible

        Else
            ' As elsewhere, only the container is collapsed when bit 512 is clear.
            ChannelView.ParallelBus.Visibility = Windows.Visibility.Collapsed

        End If


        ' I2S section, bit 128. It has four groups: I2SDATAS, I2SS, I2SL and I2SSCKS. Example: 128
        ' + 64 = 192 shows I2S and SM.
        If BusDecoders And 128 Then  'I2S Decoders
            ' I2S has four groups of 18, so 72 selectors are updated once I2SBus is shown.
            ChannelView.I2SBus.Visibility = Visibility.Visible
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.I2SDATAS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.I2SDATAS1.Visibility = DecoderVisibility
            ChannelView.I2SDATAS2.Visibility = DecoderVisibility
            ChannelView.I2SDATAS3.Visibility = DecoderVisibility
            ChannelView.I2SDATAS4.Visibility = DecoderVisibility
            ChannelView.I2SDATAS5.Visibility = DecoderVisibility
            ChannelView.I2SDATAS6.Visibility = DecoderVisibility
            ChannelView.I2SDATAS7.Visibility = DecoderVisibility

            ' Trace (128, 16, 0): the digital test passes and both analog tests fail, so each I2S
            ' row shows 16 of its 18 entries.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SDATAS8.Visibility = DecoderVisibility
            ChannelView.I2SDATAS9.Visibility = DecoderVisibility
            ChannelView.I2SDATASA.Visibility = DecoderVisibility
            ChannelView.I2SDATASB.Visibility = DecoderVisibility
            ChannelView.I2SDATASC.Visibility = DecoderVisibility
            ChannelView.I2SDATASD.Visibility = DecoderVisibility
            ChannelView.I2SDATASE.Visibility = DecoderVisibility
            ChannelView.I2SDATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SDATASCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.I2SS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.I2SS1.Visibility = DecoderVisibility
            ChannelView.I2SS2.Visibility = DecoderVisibility
            ChannelView.I2SS3.Visibility = DecoderVisibility
            ChannelView.I2SS4.Visibility = DecoderVisibility
            ChannelView.I2SS5.Visibility = DecoderVisibility
            ChannelView.I2SS6.Visibility = DecoderVisibility
            ChannelView.I2SS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SS8.Visibility = DecoderVisibility
            ChannelView.I2SS9.Visibility = DecoderVisibility
            ChannelView.I2SSA.Visibility = DecoderVisibility
            ChannelView.I2SSB.Visibility = DecoderVisibility
            ChannelView.I2SSC.Visibility = DecoderVisibility
            ChannelView.I2SSD.Visibility = DecoderVisibility
            ChannelView.I2SSE.Visibility = DecoderVisibility
            ChannelView.I2SSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SSCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SSCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' I2SL0 to I2SL7 are coloured with brushes 0 to 7 from the top of the method.
            ChannelView.I2SL0.Visibility = DecoderVisibility ' GalmeVio - Generator Mode
            ChannelView.I2SL1.Visibility = DecoderVisibility
            ChannelView.I2SL2.Visibility = DecoderVisibility
            ChannelView.I2SL3.Visibility = DecoderVisibility
            ChannelView.I2SL4.Visibility = DecoderVisibility
            ChannelView.I2SL5.Visibility = DecoderVisibility
            ChannelView.I2SL6.Visibility = DecoderVisibility
            ChannelView.I2SL7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SL8.Visibility = DecoderVisibility
            ChannelView.I2SL9.Visibility = DecoderVisibility
            ChannelView.I2SLA.Visibility = DecoderVisibility
            ChannelView.I2SLB.Visibility = DecoderVisibility
            ChannelView.I2SLC.Visibility = DecoderVisibility
            ChannelView.I2SLD.Visibility = DecoderVisibility
            ChannelView.I2SLE.Visibility = DecoderVisibility
            ChannelView.I2SLF.Visibility = DecoderVisibility


            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SLCH2.Visibility = DecoderVisibility

            ' I2SSCKS is the last of the four I2S groups and goes through the same reset and three
            ' tests as I2SDATAS, I2SS and I2SL.
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.I2SSCKS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.I2SSCKS1.Visibility = DecoderVisibility
            ChannelView.I2SSCKS2.Visibility = DecoderVisibility
            ChannelView.I2SSCKS3.Visibility = DecoderVisibility
            ChannelView.I2SSCKS4.Visibility = DecoderVisibility
            ChannelView.I2SSCKS5.Visibility = DecoderVisibility
            ChannelView.I2SSCKS6.Visibility = DecoderVisibility
            ChannelView.I2SSCKS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SSCKS8.Visibility = DecoderVisibility
            ChannelView.I2SSCKS9.Visibility = DecoderVisibility
            ChannelView.I2SSCKSA.Visibility = DecoderVisibility
            ChannelView.I2SSCKSB.Visibility = DecoderVisibility
            ChannelView.I2SSCKSC.Visibility = DecoderVisibility
            ChannelView.I2SSCKSD.Visibility = DecoderVisibility
            ChannelView.I2SSCKSE.Visibility = DecoderVisibility
            ChannelView.I2SSCKSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SSCKSCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.I2SSCKSCH2.Visibility = DecoderVisibility

        Else
            ' With mask 64 this Else runs, so I2SBus collapses while the SM section that follows
            ' is shown.
            ChannelView.I2SBus.Visibility = Windows.Visibility.Collapsed
        End If


        ' SM section, bit 64. It has three groups: SMDATAS, SMSCKS and SML.
        If BusDecoders And 64 Then  'SM decoders
            ' SM has three groups, SMDATAS, SMSCKS and SML, so 54 selectors are updated when bit
            ' 64 is set.
            ChannelView.SMBus.Visibility = Visibility.Visible
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.SMDATAS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.SMDATAS1.Visibility = DecoderVisibility
            ChannelView.SMDATAS2.Visibility = DecoderVisibility
            ChannelView.SMDATAS3.Visibility = DecoderVisibility
            ChannelView.SMDATAS4.Visibility = DecoderVisibility
            ChannelView.SMDATAS5.Visibility = DecoderVisibility
            ChannelView.SMDATAS6.Visibility = DecoderVisibility
            ChannelView.SMDATAS7.Visibility = DecoderVisibility

            ' Trace (64, 9, 1): 9 > 8 shows SMDATAS8 to SMDATASF. CH1 shows and CH2 collapses, so
            ' 17 of 18 entries in this row are visible.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMDATAS8.Visibility = DecoderVisibility
            ChannelView.SMDATAS9.Visibility = DecoderVisibility
            ChannelView.SMDATASA.Visibility = DecoderVisibility
            ChannelView.SMDATASB.Visibility = DecoderVisibility
            ChannelView.SMDATASC.Visibility = DecoderVisibility
            ChannelView.SMDATASD.Visibility = DecoderVisibility
            ChannelView.SMDATASE.Visibility = DecoderVisibility
            ChannelView.SMDATASF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMDATASCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.SMSCKS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.SMSCKS1.Visibility = DecoderVisibility
            ChannelView.SMSCKS2.Visibility = DecoderVisibility
            ChannelView.SMSCKS3.Visibility = DecoderVisibility
            ChannelView.SMSCKS4.Visibility = DecoderVisibility
            ChannelView.SMSCKS5.Visibility = DecoderVisibility
            ChannelView.SMSCKS6.Visibility = DecoderVisibility
            ChannelView.SMSCKS7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMSCKS8.Visibility = DecoderVisibility
            ChannelView.SMSCKS9.Visibility = DecoderVisibility
            ChannelView.SMSCKSA.Visibility = DecoderVisibility
            ChannelView.SMSCKSB.Visibility = DecoderVisibility
            ChannelView.SMSCKSC.Visibility = DecoderVisibility
            ChannelView.SMSCKSD.Visibility = DecoderVisibility
            ChannelView.SMSCKSE.Visibility = DecoderVisibility
            ChannelView.SMSCKSF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMSCKSCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMSCKSCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' SML0 to SML7 carry the channel colours, and the upper SML labels and CH1/CH2 do not.
            ChannelView.SML0.Visibility = DecoderVisibility ' GalmeVio - Generator Mode
            ChannelView.SML1.Visibility = DecoderVisibility
            ChannelView.SML2.Visibility = DecoderVisibility
            ChannelView.SML3.Visibility = DecoderVisibility
            ChannelView.SML4.Visibility = DecoderVisibility
            ChannelView.SML5.Visibility = DecoderVisibility
            ChannelView.SML6.Visibility = DecoderVisibility
            ChannelView.SML7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SML8.Visibility = DecoderVisibility
            ChannelView.SML9.Visibility = DecoderVisibility
            ChannelView.SMLA.Visibility = DecoderVisibility
            ChannelView.SMLB.Visibility = DecoderVisibility
            ChannelView.SMLC.Visibility = DecoderVisibility
            ChannelView.SMLD.Visibility = DecoderVisibility
            ChannelView.SMLE.Visibility = DecoderVisibility
            ChannelView.SMLF.Visibility = DecoderVisibility


            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMLCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.SMLCH2.Visibility = DecoderVisibility

        Else
            ' When bit 64 is clear, the SM selectors are left as they were and only SMBus
            ' collapses.
            ChannelView.SMBus.Visibility = Windows.Visibility.Collapsed
        End If


        ' USB section, bit 1. Every odd mask includes it, for example 1, 3 or 37. It has three
        ' groups: USBDATAS, USBDATA2S and USBL.
        If BusDecoders And 1 Then 'USB decoders
            ' USB is the last section and has three groups, 54 selectors. The variable's final
            ' value is dropped when the method returns.
            ChannelView.USBBus.Visibility = Visibility.Visible
            DecoderVisibility = Windows.Visibility.Visible
            ChannelView.USBDATAS0.Visibility = DecoderVisibility ' GalmeVio - Analyzer Mode
            ChannelView.USBDATAS1.Visibility = DecoderVisibility
            ChannelView.USBDATAS2.Visibility = DecoderVisibility
            ChannelView.USBDATAS3.Visibility = DecoderVisibility
            ChannelView.USBDATAS4.Visibility = DecoderVisibility
            ChannelView.USBDATAS5.Visibility = DecoderVisibility
            ChannelView.USBDATAS6.Visibility = DecoderVisibility
            ChannelView.USBDATAS7.Visibility = DecoderVisibility

            ' Trace (1, 8, 2): the digital test fails, so USBDATAS8, USBDATAS9, USBDATASA,
            ' UsbDataOptionB and the rest up to UsbDataOptionF collapse, while CH1 and CH2 both
            ' show.
            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBDATAS8.Visibility = DecoderVisibility
            ChannelView.USBDATAS9.Visibility = DecoderVisibility
            ChannelView.USBDATASA.Visibility = DecoderVisibility
            ' UsbDataOptionB and UsbDataOptionF take the B and F places among the USBDATAS
            ' controls. They follow the same threshold, so a rename must be matched here.
            ChannelView.UsbDataOptionB.Visibility = DecoderVisibility
            ChannelView.USBDATASC.Visibility = DecoderVisibility
            ChannelView.USBDATASD.Visibility = DecoderVisibility
            ChannelView.USBDATASE.Visibility = DecoderVisibility
            ChannelView.UsbDataOptionF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBDATASCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBDATASCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' USBDATA2S is the second USB data row. It goes through the same three tests as
            ' USBDATAS, so the two rows show the same channels.
            ChannelView.USBDATA2S0.Visibility = DecoderVisibility ' GalmeVio - Generator Mode
            ChannelView.USBDATA2S1.Visibility = DecoderVisibility
            ChannelView.USBDATA2S2.Visibility = DecoderVisibility
            ChannelView.USBDATA2S3.Visibility = DecoderVisibility
            ChannelView.USBDATA2S4.Visibility = DecoderVisibility
            ChannelView.USBDATA2S5.Visibility = DecoderVisibility
            ChannelView.USBDATA2S6.Visibility = DecoderVisibility
            ChannelView.USBDATA2S7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBDATA2S8.Visibility = DecoderVisibility
            ChannelView.USBDATA2S9.Visibility = DecoderVisibility
            ChannelView.USBDATA2SA.Visibility = DecoderVisibility
            ChannelView.USBDATA2SB.Visibility = DecoderVisibility
            ChannelView.USBDATA2SC.Visibility = DecoderVisibility
            ChannelView.USBDATA2SD.Visibility = DecoderVisibility
            ChannelView.USBDATA2SE.Visibility = DecoderVisibility
            ChannelView.USBDATA2SF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBDATA2SCH1.Visibility = DecoderVisibility

            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBDATA2SCH2.Visibility = DecoderVisibility

            DecoderVisibility = Windows.Visibility.Visible
            ' USBL0 to USBL7 were given brushes 0 to 7 above, like the first eight labels of every
            ' other section.
            ChannelView.USBL0.Visibility = DecoderVisibility ' GalmeVio - Generator Mode
            ChannelView.USBL1.Visibility = DecoderVisibility
            ChannelView.USBL2.Visibility = DecoderVisibility
            ChannelView.USBL3.Visibility = DecoderVisibility
            ChannelView.USBL4.Visibility = DecoderVisibility
            ChannelView.USBL5.Visibility = DecoderVisibility
            ChannelView.USBL6.Visibility = DecoderVisibility
            ChannelView.USBL7.Visibility = DecoderVisibility

            If DigitalChannels > 8 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBL8.Visibility = DecoderVisibility
            ChannelView.USBL9.Visibility = DecoderVisibility
            ChannelView.USBLA.Visibility = DecoderVisibility
            ' UsbLabelB, UsbLabelC and UsbLabelF take the B, C and F places among the USBL labels
            ' and follow the same 8-channel test.
            ChannelView.UsbLabelB.Visibility = DecoderVisibility
            ChannelView.UsbLabelC.Visibility = DecoderVisibility
            ChannelView.USBLD.Visibility = DecoderVisibility
            ChannelView.USBLE.Visibility = DecoderVisibility
            ChannelView.UsbLabelF.Visibility = DecoderVisibility

            If AnalogChannels > 0 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBLCH1.Visibility = DecoderVisibility

            ' With bit 1 set, this is the last test of the method, and the next assignment is the
            ' method's final visibility change.
            If AnalogChannels > 1 Then
                DecoderVisibility = Windows.Visibility.Visible
            Else
                DecoderVisibility = Windows.Visibility.Collapsed
            End If
            ChannelView.USBLCH2.Visibility = DecoderVisibility

        Else
            ' Only the USB container is collapsed. Its selectors keep their state from the last
            ' call on which bit 1 was set.
            ChannelView.USBBus.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

End Class
