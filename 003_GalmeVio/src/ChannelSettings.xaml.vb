' Declares the controls of a WPF settings window as fields, grouped under TabItem fields for
' several bus tabs, with each group's options after its tab field. Every field is Friend
' WithEvents, so it is visible across the assembly. Any handler bound with a Handles clause is
' attached to whatever control is assigned to the field and detached from the control it replaces.
' Most groups repeat one shape: 18 labels and one or more rows of 18 radio buttons, suffixed 0 to
' 9, A to F, CH1 and CH2, plus a four-way value-format choice. Every field starts as Nothing, so
' code must assign it before reading its state or relying on its events.
Imports System.Windows.Controls
Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' Typed as the containing window class, so it can hold this instance or another
    ''' ChannelSettings window. Window events such as Closing reach Handles-clause handlers bound to
    ''' it only after it has been assigned.
    ''' </summary>
    Friend WithEvents ChannelView As ChannelSettings

    ''' <summary>
    ''' Typed as a StackPanel, so its children are laid out in sequence along one orientation.
    ''' Canvas.Left and Canvas.Top set on those children have no effect.
    ''' </summary>
    Friend WithEvents SaveCancelButtonsCanvas As StackPanel
    ''' <summary>
    ''' Five PP-prefixed controls share one declaration: a Border, a CheckBox, two Buttons and a
    ''' TextBox. The TextBox Text reaches readers as an unvalidated String, so empty or malformed
    ''' entries arrive exactly as typed.
    ''' </summary>
    Friend WithEvents PPWindow As Border, PPOn As CheckBox, PPBrowse As Button, PPEdit As Button, PPDefFile As TextBox
    ''' <summary>
    ''' A Handles Button1.Click clause fires only for the control currently held in this field, so
    ''' reassigning either field moves its handlers along with it.
    ''' </summary>
    Friend WithEvents Button1 As Button, Button2 As Button

    ''' <summary>
    ''' Only one TabItem is selected at a time. SelectedItem or SelectedIndex tells code which group
    ''' is active, and SelectedIndex is -1 when nothing is selected.
    ''' </summary>
    Friend WithEvents TabControl1 As TabControl
    ''' <summary>
    ''' The fields declared after this one, up to AnalogBus, are grouped with it only by their
    ''' position in the declarations. Which tab actually contains a control is decided by the visual
    ''' tree, not by field order.
    ''' </summary>
    Friend WithEvents NoBus As TabItem
    ''' <summary>
    ''' Sixteen labels suffixed 0 through F, under the mixed prefixes SSL and SignalLabel. Code that
    ''' finds them by string, for example with FindName, must use each exact name.
    ''' </summary>
    Friend WithEvents SSL0 As Label, SSL1 As Label, SSL2 As Label, SSL3 As Label, SSL4 As Label, SSL5 As Label, SSL6 As Label, SSL7 As Label, SSL8 As Label, SSL9 As Label, SSLA As Label, SignalLabelB As Label, SignalLabelC As Label, SignalLabelD As Label, SSLE As Label, SignalLabelF As Label
    ''' <summary>
    ''' Sixteen CheckBoxes matching the labels by suffix, again with mixed prefixes. Each one
    ''' toggles independently. IsChecked is a nullable Boolean and is Nothing in the indeterminate
    ''' state when IsThreeState is enabled.
    ''' </summary>
    Friend WithEvents SignalToggle0 As CheckBox, SignalToggle1 As CheckBox, SignalToggle2 As CheckBox, SignalToggle3 As CheckBox, SignalToggle4 As CheckBox, SignalToggle5 As CheckBox, SignalToggle6 As CheckBox, SlotCheck7 As CheckBox, SlotCheck8 As CheckBox, SlotCheck9 As CheckBox, SSSA As CheckBox, SlotCheckB As CheckBox, SlotCheckC As CheckBox, SlotCheckD As CheckBox, SSSE As CheckBox, SlotCheckF As CheckBox
    ''' <summary>
    ''' These two act as one exclusive pair only when WPF groups them, which happens when they share
    ''' a parent panel or a GroupName.
    ''' </summary>
    Friend WithEvents ShowValOff As RadioButton, ShowValOn As RadioButton
    ''' <summary>
    ''' Four format options with a trailing 1. They are separate fields from ParallelDecimal and its
    ''' siblings under ParallelBus, so checking one of these leaves those unchanged.
    ''' </summary>
    Friend WithEvents ParallelDecimal1 As RadioButton, ParallelHex1 As RadioButton, ParallelASCII1 As RadioButton, ParallelBinary1 As RadioButton

    ''' <summary>
    ''' This tab's group has no row suffixed 0 through F, only two entries suffixed Ch1 and Ch2.
    ''' </summary>
    Friend WithEvents AnalogBus As TabItem
    Friend WithEvents SlotLabelCh1 As Label, SlotLabelCh2 As Label
    ''' <summary>
    ''' Two independent CheckBoxes, so both, either or neither can be checked at once.
    ''' </summary>
    Friend WithEvents SlotCheckCh1 As CheckBox, SlotCheckCh2 As CheckBox

    ''' <summary>
    ''' The labels in this group continue the numbering at Ch3 and Ch4, while its radio buttons are
    ''' suffixed CH1 and CH2.
    ''' </summary>
    Friend WithEvents SpectrumBus As TabItem
    Friend WithEvents SlotLabelCh3 As Label, SlotLabelCh4 As Label
    ''' <summary>
    ''' As RadioButtons in one group, at most one of the two is checked. The CheckBoxes on the
    ''' previous tab allow both at once.
    ''' </summary>
    Friend WithEvents SpectrumCH1 As RadioButton, SpectrumCH2 As RadioButton
    ''' <summary>
    ''' A headered container whose name keeps its underscores. Code must use this exact identifier.
    ''' </summary>
    Friend WithEvents ___GroupBox___Vertical_Units_ As GroupBox
    Friend WithEvents ShowdB As RadioButton, ShowV As RadioButton
    ''' <summary>
    ''' A second GroupBox, named after the first with a Copy suffix. It is a distinct control with
    ''' its own content.
    ''' </summary>
    Friend WithEvents ___GroupBox___Vertical_Units__Copy As GroupBox
    ''' <summary>
    ''' A three-way choice. When the three are grouped, checking one clears the other two, so
    ''' exactly one is set after any user choice.
    ''' </summary>
    Friend WithEvents ViewNormal As RadioButton, ViewPeak As RadioButton, ViewAverage As RadioButton
    ''' <summary>
    ''' Five options. When grouped, at most one stays checked, so code can read the choice from the
    ''' first button whose IsChecked is True.
    ''' </summary>
    Friend WithEvents WindowRect As RadioButton, WindowHann As RadioButton, WindowHamm As RadioButton, WindowFlattop As RadioButton, WindowBlackman As RadioButton

    Friend WithEvents ReferenceOn As RadioButton, ReferenceOff As RadioButton

    Friend WithEvents USBBus As TabItem
    ''' <summary>
    ''' Eighteen labels in suffix order 0 to F, then CH1 and CH2. UsbLabelB, UsbLabelC and UsbLabelF
    ''' depart from the USBL prefix that the others keep.
    ''' </summary>
    Friend WithEvents USBL0 As Label, USBL1 As Label, USBL2 As Label, USBL3 As Label, USBL4 As Label, USBL5 As Label, USBL6 As Label, USBL7 As Label, USBL8 As Label, USBL9 As Label, USBLA As Label, UsbLabelB As Label, UsbLabelC As Label, USBLD As Label, USBLE As Label, UsbLabelF As Label, USBLCH1 As Label, USBLCH2 As Label
    ''' <summary>
    ''' Eighteen radio buttons in the same suffix order as the labels, with UsbDataOptionB and
    ''' UsbDataOptionF named differently from the rest. When grouped, the row yields one selection
    ''' among its 18 entries.
    ''' </summary>
    Friend WithEvents USBDATAS0 As RadioButton, USBDATAS1 As RadioButton, USBDATAS2 As RadioButton, USBDATAS3 As RadioButton, USBDATAS4 As RadioButton, USBDATAS5 As RadioButton, USBDATAS6 As RadioButton, USBDATAS7 As RadioButton, USBDATAS8 As RadioButton, USBDATAS9 As RadioButton, USBDATASA As RadioButton, UsbDataOptionB As RadioButton, USBDATASC As RadioButton, USBDATASD As RadioButton, USBDATASE As RadioButton, UsbDataOptionF As RadioButton, USBDATASCH1 As RadioButton, USBDATASCH2 As RadioButton
    ''' <summary>
    ''' A second row of 18 with the DATA2 prefix. Nothing in these declarations links it to the row
    ''' above, so the same suffix can be checked in both rows unless other logic prevents it.
    ''' </summary>
    Friend WithEvents USBDATA2S0 As RadioButton, USBDATA2S1 As RadioButton, USBDATA2S2 As RadioButton, USBDATA2S3 As RadioButton, USBDATA2S4 As RadioButton, USBDATA2S5 As RadioButton, USBDATA2S6 As RadioButton, USBDATA2S7 As RadioButton, USBDATA2S8 As RadioButton, USBDATA2S9 As RadioButton, USBDATA2SA As RadioButton, USBDATA2SB As RadioButton, USBDATA2SC As RadioButton, USBDATA2SD As RadioButton, USBDATA2SE As RadioButton, USBDATA2SF As RadioButton, USBDATA2SCH1 As RadioButton, USBDATA2SCH2 As RadioButton
    ''' <summary>
    ''' A two-way choice that is exclusive only when the pair is grouped.
    ''' </summary>
    Friend WithEvents USBLowSpeed As RadioButton, USBFullSpeed As RadioButton
    ''' <summary>
    ''' Both values are Strings in TextBox.Text. Any numeric use requires parsing, and empty or
    ''' non-numeric entries pass through unchanged.
    ''' </summary>
    Friend WithEvents USBAddress As TextBox, USBEndpoint As TextBox
    ''' <summary>
    ''' One four-way format choice per tab. Each tab declares its own quartet, so these buttons are
    ''' independent of the same-named options on other tabs.
    ''' </summary>
    Friend WithEvents USBDecimal As RadioButton, USBHex As RadioButton, USBASCII As RadioButton, USBBinary As RadioButton

    Friend WithEvents SPIBus As TabItem
    ''' <summary>
    ''' Eighteen labels, all using the SPIL prefix, with suffixes 0 to F, then CH1 and CH2.
    ''' </summary>
    Friend WithEvents SPIL0 As Label, SPIL1 As Label, SPIL2 As Label, SPIL3 As Label, SPIL4 As Label, SPIL5 As Label, SPIL6 As Label, SPIL7 As Label, SPIL8 As Label, SPIL9 As Label, SPILA As Label, SPILB As Label, SPILC As Label, SPILD As Label, SPILE As Label, SPILF As Label, SPILCH1 As Label, SPILCH2 As Label
    ''' <summary>
    ''' The first of four SPI rows of 18 radio buttons, whose prefixes are S, SCKS, DATAS and
    ''' DATA2S.
    ''' </summary>
    Friend WithEvents SPIS0 As RadioButton, SPIS1 As RadioButton, SPIS2 As RadioButton, SPIS3 As RadioButton, SPIS4 As RadioButton, SPIS5 As RadioButton, SPIS6 As RadioButton, SPIS7 As RadioButton, SPIS8 As RadioButton, SPIS9 As RadioButton, SPISA As RadioButton, SPISB As RadioButton, SPISC As RadioButton, SPISD As RadioButton, SPISE As RadioButton, SPISF As RadioButton, SPISCH1 As RadioButton, SPISCH2 As RadioButton
    ''' <summary>
    ''' Each row is its own 18-way set. Checking SPIS3, for example, does nothing to SPISCKS3 by
    ''' itself.
    ''' </summary>
    Friend WithEvents SPISCKS0 As RadioButton, SPISCKS1 As RadioButton, SPISCKS2 As RadioButton, SPISCKS3 As RadioButton, SPISCKS4 As RadioButton, SPISCKS5 As RadioButton, SPISCKS6 As RadioButton, SPISCKS7 As RadioButton, SPISCKS8 As RadioButton, SPISCKS9 As RadioButton, SPISCKSA As RadioButton, SPISCKSB As RadioButton, SPISCKSC As RadioButton, SPISCKSD As RadioButton, SPISCKSE As RadioButton, SPISCKSF As RadioButton, SPISCKSCH1 As RadioButton, SPISCKSCH2 As RadioButton
    Friend WithEvents SPIDATAS0 As RadioButton, SPIDATAS1 As RadioButton, SPIDATAS2 As RadioButton, SPIDATAS3 As RadioButton, SPIDATAS4 As RadioButton, SPIDATAS5 As RadioButton, SPIDATAS6 As RadioButton, SPIDATAS7 As RadioButton, SPIDATAS8 As RadioButton, SPIDATAS9 As RadioButton, SPIDATASA As RadioButton, SPIDATASB As RadioButton, SPIDATASC As RadioButton, SPIDATASD As RadioButton, SPIDATASE As RadioButton, SPIDATASF As RadioButton, SPIDATASCH1 As RadioButton, SPIDATASCH2 As RadioButton
    Friend WithEvents SPIDATA2S0 As RadioButton, SPIDATA2S1 As RadioButton, SPIDATA2S2 As RadioButton, SPIDATA2S3 As RadioButton, SPIDATA2S4 As RadioButton, SPIDATA2S5 As RadioButton, SPIDATA2S6 As RadioButton, SPIDATA2S7 As RadioButton, SPIDATA2S8 As RadioButton, SPIDATA2S9 As RadioButton, SPIDATA2SA As RadioButton, SPIDATA2SB As RadioButton, SPIDATA2SC As RadioButton, SPIDATA2SD As RadioButton, SPIDATA2SE As RadioButton, SPIDATA2SF As RadioButton, SPIDATA2SCH1 As RadioButton, SPIDATA2SCH2 As RadioButton
    ''' <summary>
    ''' This Rising and Falling pair is separate from the SPI2 pair below, so the two edge settings
    ''' can differ.
    ''' </summary>
    Friend WithEvents SPIRising As RadioButton, SPIFalling As RadioButton
    Friend WithEvents SPI2Rising As RadioButton, SPI2Falling As RadioButton
    ''' <summary>
    ''' An On/Off pair, followed by a separate Low/High pair. Both are read independently.
    ''' </summary>
    Friend WithEvents SPISSOn As RadioButton, SPISSOff As RadioButton
    Friend WithEvents SPISSLow As RadioButton, SPISSHigh As RadioButton
    ''' <summary>
    ''' SelectedIndex is -1 until an item is chosen, so code must handle the no-selection case.
    ''' </summary>
    Friend WithEvents SPIBits As ComboBox
    ''' <summary>
    ''' Thirty-three ListBoxItem fields numbered 0 through 32. The first six use the BitCountItem
    ''' prefix and the rest use ChannelItem, so code that builds names from an index must switch
    ''' prefix at 6, e.g. index 5 gives BitCountItem5 and index 6 gives ChannelItem6.
    ''' </summary>
    Friend WithEvents BitCountItem0 As ListBoxItem, BitCountItem1 As ListBoxItem, BitCountItem2 As ListBoxItem, BitCountItem3 As ListBoxItem, BitCountItem4 As ListBoxItem, BitCountItem5 As ListBoxItem, ChannelItem6 As ListBoxItem, ChannelItem7 As ListBoxItem, ChannelItem8 As ListBoxItem, ChannelItem9 As ListBoxItem, ChannelItem10 As ListBoxItem, ChannelItem11 As ListBoxItem, ChannelItem12 As ListBoxItem, ChannelItem13 As ListBoxItem, ChannelItem14 As ListBoxItem, ChannelItem15 As ListBoxItem, ChannelItem16 As ListBoxItem, ChannelItem17 As ListBoxItem, ChannelItem18 As ListBoxItem, ChannelItem19 As ListBoxItem, ChannelItem20 As ListBoxItem, ChannelItem21 As ListBoxItem, ChannelItem22 As ListBoxItem, ChannelItem23 As ListBoxItem, ChannelItem24 As ListBoxItem, ChannelItem25 As ListBoxItem, ChannelItem26 As ListBoxItem, ChannelItem27 As ListBoxItem, ChannelItem28 As ListBoxItem, ChannelItem29 As ListBoxItem, ChannelItem30 As ListBoxItem, ChannelItem31 As ListBoxItem, ChannelItem32 As ListBoxItem
    Friend WithEvents SPIDecimal As RadioButton, SPIHex As RadioButton, SPIASCII As RadioButton, SPIBinary As RadioButton

    Friend WithEvents I2CBus As TabItem
    ''' <summary>
    ''' Eighteen labels for this tab, in the same 0 to F, CH1, CH2 order used by the other bus
    ''' groups.
    ''' </summary>
    Friend WithEvents I2CL0 As Label, I2CL1 As Label, I2CL2 As Label, I2CL3 As Label, I2CL4 As Label, I2CL5 As Label, I2CL6 As Label, I2CL7 As Label, I2CL8 As Label, I2CL9 As Label, I2CLA As Label, I2CLB As Label, I2CLC As Label, I2CLD As Label, I2CLE As Label, I2CLF As Label, I2CLCH1 As Label, I2CLCH2 As Label
    ''' <summary>
    ''' The SCKS row and the DATAS row that follows are two independent 18-way choices. Nothing in
    ''' these declarations stops both from selecting the same suffix.
    ''' </summary>
    Friend WithEvents I2CSCKS0 As RadioButton, I2CSCKS1 As RadioButton, I2CSCKS2 As RadioButton, I2CSCKS3 As RadioButton, I2CSCKS4 As RadioButton, I2CSCKS5 As RadioButton, I2CSCKS6 As RadioButton, I2CSCKS7 As RadioButton, I2CSCKS8 As RadioButton, I2CSCKS9 As RadioButton, I2CSCKSA As RadioButton, I2CSCKSB As RadioButton, I2CSCKSC As RadioButton, I2CSCKSD As RadioButton, I2CSCKSE As RadioButton, I2CSCKSF As RadioButton, I2CSCKSCH1 As RadioButton, I2CSCKSCH2 As RadioButton
    Friend WithEvents I2CDATAS0 As RadioButton, I2CDATAS1 As RadioButton, I2CDATAS2 As RadioButton, I2CDATAS3 As RadioButton, I2CDATAS4 As RadioButton, I2CDATAS5 As RadioButton, I2CDATAS6 As RadioButton, I2CDATAS7 As RadioButton, I2CDATAS8 As RadioButton, I2CDATAS9 As RadioButton, I2CDATASA As RadioButton, I2CDATASB As RadioButton, I2CDATASC As RadioButton, I2CDATASD As RadioButton, I2CDATASE As RadioButton, I2CDATASF As RadioButton, I2CDATASCH1 As RadioButton, I2CDATASCH2 As RadioButton
    Friend WithEvents I2CDecimal As RadioButton, I2CHex As RadioButton, I2CASCII As RadioButton, I2CBinary As RadioButton


    Friend WithEvents AsyncBus As TabItem
    ''' <summary>
    ''' Eighteen labels, followed by two rows of 18 radio buttons prefixed DATAS and DATA2S.
    ''' </summary>
    Friend WithEvents ASYNCL0 As Label, ASYNCL1 As Label, ASYNCL2 As Label, ASYNCL3 As Label, ASYNCL4 As Label, ASYNCL5 As Label, ASYNCL6 As Label, ASYNCL7 As Label, ASYNCL8 As Label, ASYNCL9 As Label, ASYNCLA As Label, ASYNCLB As Label, ASYNCLC As Label, ASYNCLD As Label, ASYNCLE As Label, ASYNCLF As Label, ASYNCLCH1 As Label, ASYNCLCH2 As Label
    Friend WithEvents ASYNCDATAS0 As RadioButton, ASYNCDATAS1 As RadioButton, ASYNCDATAS2 As RadioButton, ASYNCDATAS3 As RadioButton, ASYNCDATAS4 As RadioButton, ASYNCDATAS5 As RadioButton, ASYNCDATAS6 As RadioButton, ASYNCDATAS7 As RadioButton, ASYNCDATAS8 As RadioButton, ASYNCDATAS9 As RadioButton, ASYNCDATASA As RadioButton, ASYNCDATASB As RadioButton, ASYNCDATASC As RadioButton, ASYNCDATASD As RadioButton, ASYNCDATASE As RadioButton, ASYNCDATASF As RadioButton, ASYNCDATASCH1 As RadioButton, ASYNCDATASCH2 As RadioButton
    Friend WithEvents ASYNCDATA2S0 As RadioButton, ASYNCDATA2S1 As RadioButton, ASYNCDATA2S2 As RadioButton, ASYNCDATA2S3 As RadioButton, ASYNCDATA2S4 As RadioButton, ASYNCDATA2S5 As RadioButton, ASYNCDATA2S6 As RadioButton, ASYNCDATA2S7 As RadioButton, ASYNCDATA2S8 As RadioButton, ASYNCDATA2S9 As RadioButton, ASYNCDATA2SA As RadioButton, ASYNCDATA2SB As RadioButton, ASYNCDATA2SC As RadioButton, ASYNCDATA2SD As RadioButton, ASYNCDATA2SE As RadioButton, ASYNCDATA2SF As RadioButton, ASYNCDATA2SCH1 As RadioButton, ASYNCDATA2SCH2 As RadioButton
    ''' <summary>
    ''' Six options whose suffixes run 6 to 10 and then jump to 20. A loop over consecutive suffixes
    ''' would miss ASYNC20.
    ''' </summary>
    Friend WithEvents ASYNC6 As RadioButton, ASYNC7 As RadioButton, ASYNC8 As RadioButton, ASYNC9 As RadioButton, ASYNC10 As RadioButton, ASYNC20 As RadioButton
    ''' <summary>
    ''' A five-way choice. When grouped, exactly one remains checked once any has been chosen.
    ''' </summary>
    Friend WithEvents ASYNCParityNone As RadioButton, ASYNCParityEven As RadioButton, ASYNCParityOdd As RadioButton, ASYNCParityMark As RadioButton, ASYNCParitySpace As RadioButton
    Friend WithEvents ASYNCDecimal As RadioButton, ASYNCHex As RadioButton, ASYNCASCII As RadioButton, ASYNCBinary As RadioButton
    ''' <summary>
    ''' An On/Off pair declared Off second. Its default checked state depends on how the controls
    ''' are set up, not on these fields.
    ''' </summary>
    Friend WithEvents ASYNCInvertOn As RadioButton, ASYNCInvertOff As RadioButton
    ''' <summary>
    ''' This pair is distinct from SerialMSBFirst and SerialLSBfirst under SerialBus. VB identifiers
    ''' ignore case, so SerialLSBFirst1 and SerialLSBfirst1 name the same field.
    ''' </summary>
    Friend WithEvents SerialMSBFirst1 As RadioButton, SerialLSBfirst1 As RadioButton

    ''' <summary>
    ''' No TabItem field is declared for this group, so it falls under AsyncBus only by order of
    ''' declaration.
    ''' </summary>
    Friend WithEvents OWL0 As Label, OWL1 As Label, OWL2 As Label, OWL3 As Label, OWL4 As Label, OWL5 As Label, OWL6 As Label, OWL7 As Label, OWL8 As Label, OWL9 As Label, OWLA As Label, OWLB As Label, OWLC As Label, OWLD As Label, OWLE As Label, OWLF As Label, OWLCH1 As Label, OWLCH2 As Label
    ''' <summary>
    ''' One row of 18 radio buttons, prefixed OWS and suffixed like its labels.
    ''' </summary>
    Friend WithEvents OWS0 As RadioButton, OWS1 As RadioButton, OWS2 As RadioButton, OWS3 As RadioButton, OWS4 As RadioButton, OWS5 As RadioButton, OWS6 As RadioButton, OWS7 As RadioButton, OWS8 As RadioButton, OWS9 As RadioButton, OWSA As RadioButton, OWSB As RadioButton, OWSC As RadioButton, OWSD As RadioButton, OWSE As RadioButton, OWSF As RadioButton, OWSCH1 As RadioButton, OWSCH2 As RadioButton
    Friend WithEvents OneWireDecimal As RadioButton, OneWireHex As RadioButton, OneWireASCII As RadioButton, OneWireBinary As RadioButton

    Friend WithEvents PS2Bus As TabItem
    Friend WithEvents PS2L0 As Label, PS2L1 As Label, PS2L2 As Label, PS2L3 As Label, PS2L4 As Label, PS2L5 As Label, PS2L6 As Label, PS2L7 As Label, PS2L8 As Label, PS2L9 As Label, PS2LA As Label, PS2LB As Label, PS2LC As Label, PS2LD As Label, PS2LE As Label, PS2LF As Label, PS2LCH1 As Label, PS2LCH2 As Label
    ''' <summary>
    ''' The DATAS row and the CLOCKS row below are each separate 18-way choices.
    ''' </summary>
    Friend WithEvents PS2DATAS0 As RadioButton, PS2DATAS1 As RadioButton, PS2DATAS2 As RadioButton, PS2DATAS3 As RadioButton, PS2DATAS4 As RadioButton, PS2DATAS5 As RadioButton, PS2DATAS6 As RadioButton, PS2DATAS7 As RadioButton, PS2DATAS8 As RadioButton, PS2DATAS9 As RadioButton, PS2DATASA As RadioButton, PS2DATASB As RadioButton, PS2DATASC As RadioButton, PS2DATASD As RadioButton, PS2DATASE As RadioButton, PS2DATASF As RadioButton, PS2DATASCH1 As RadioButton, PS2DATASCH2 As RadioButton
    Friend WithEvents PS2CLOCKS0 As RadioButton, PS2CLOCKS1 As RadioButton, PS2CLOCKS2 As RadioButton, PS2CLOCKS3 As RadioButton, PS2CLOCKS4 As RadioButton, PS2CLOCKS5 As RadioButton, PS2CLOCKS6 As RadioButton, PS2CLOCKS7 As RadioButton, PS2CLOCKS8 As RadioButton, PS2CLOCKS9 As RadioButton, PS2CLOCKSA As RadioButton, PS2CLOCKSB As RadioButton, PS2CLOCKSC As RadioButton, PS2CLOCKSD As RadioButton, PS2CLOCKSE As RadioButton, PS2CLOCKSF As RadioButton, PS2CLOCKSCH1 As RadioButton, PS2CLOCKSCH2 As RadioButton
    Friend WithEvents PS2Decimal As RadioButton, PS2Hex As RadioButton, PS2ASCII As RadioButton, PS2Binary As RadioButton

    Friend WithEvents SMBus As TabItem
    ''' <summary>
    ''' Eighteen labels, with SCKS and DATAS rows of 18 radio buttons following.
    ''' </summary>
    Friend WithEvents SML0 As Label, SML1 As Label, SML2 As Label, SML3 As Label, SML4 As Label, SML5 As Label, SML6 As Label, SML7 As Label, SML8 As Label, SML9 As Label, SMLA As Label, SMLB As Label, SMLC As Label, SMLD As Label, SMLE As Label, SMLF As Label, SMLCH1 As Label, SMLCH2 As Label
    Friend WithEvents SMSCKS0 As RadioButton, SMSCKS1 As RadioButton, SMSCKS2 As RadioButton, SMSCKS3 As RadioButton, SMSCKS4 As RadioButton, SMSCKS5 As RadioButton, SMSCKS6 As RadioButton, SMSCKS7 As RadioButton, SMSCKS8 As RadioButton, SMSCKS9 As RadioButton, SMSCKSA As RadioButton, SMSCKSB As RadioButton, SMSCKSC As RadioButton, SMSCKSD As RadioButton, SMSCKSE As RadioButton, SMSCKSF As RadioButton, SMSCKSCH1 As RadioButton, SMSCKSCH2 As RadioButton
    Friend WithEvents SMDATAS0 As RadioButton, SMDATAS1 As RadioButton, SMDATAS2 As RadioButton, SMDATAS3 As RadioButton, SMDATAS4 As RadioButton, SMDATAS5 As RadioButton, SMDATAS6 As RadioButton, SMDATAS7 As RadioButton, SMDATAS8 As RadioButton, SMDATAS9 As RadioButton, SMDATASA As RadioButton, SMDATASB As RadioButton, SMDATASC As RadioButton, SMDATASD As RadioButton, SMDATASE As RadioButton, SMDATASF As RadioButton, SMDATASCH1 As RadioButton, SMDATASCH2 As RadioButton
    Friend WithEvents SMBusDecimal As RadioButton, SMBusHex As RadioButton, SMBusASCII As RadioButton, SMBusBinary As RadioButton


    ''' <summary>
    ''' No TabItem field is declared for this group either. It follows SMBus in declaration order.
    ''' </summary>
    Friend WithEvents I2SL0 As Label, I2SL1 As Label, I2SL2 As Label, I2SL3 As Label, I2SL4 As Label, I2SL5 As Label, I2SL6 As Label, I2SL7 As Label, I2SL8 As Label, I2SL9 As Label, I2SLA As Label, I2SLB As Label, I2SLC As Label, I2SLD As Label, I2SLE As Label, I2SLF As Label, I2SLCH1 As Label, I2SLCH2 As Label
    ''' <summary>
    ''' The first of three I2S rows of 18, prefixed S, SCKS and DATAS. Each row forms its own
    ''' selection set.
    ''' </summary>
    Friend WithEvents I2SS0 As RadioButton, I2SS1 As RadioButton, I2SS2 As RadioButton, I2SS3 As RadioButton, I2SS4 As RadioButton, I2SS5 As RadioButton, I2SS6 As RadioButton, I2SS7 As RadioButton, I2SS8 As RadioButton, I2SS9 As RadioButton, I2SSA As RadioButton, I2SSB As RadioButton, I2SSC As RadioButton, I2SSD As RadioButton, I2SSE As RadioButton, I2SSF As RadioButton, I2SSCH1 As RadioButton, I2SSCH2 As RadioButton
    Friend WithEvents I2SSCKS0 As RadioButton, I2SSCKS1 As RadioButton, I2SSCKS2 As RadioButton, I2SSCKS3 As RadioButton, I2SSCKS4 As RadioButton, I2SSCKS5 As RadioButton, I2SSCKS6 As RadioButton, I2SSCKS7 As RadioButton, I2SSCKS8 As RadioButton, I2SSCKS9 As RadioButton, I2SSCKSA As RadioButton, I2SSCKSB As RadioButton, I2SSCKSC As RadioButton, I2SSCKSD As RadioButton, I2SSCKSE As RadioButton, I2SSCKSF As RadioButton, I2SSCKSCH1 As RadioButton, I2SSCKSCH2 As RadioButton
    Friend WithEvents I2SDATAS0 As RadioButton, I2SDATAS1 As RadioButton, I2SDATAS2 As RadioButton, I2SDATAS3 As RadioButton, I2SDATAS4 As RadioButton, I2SDATAS5 As RadioButton, I2SDATAS6 As RadioButton, I2SDATAS7 As RadioButton, I2SDATAS8 As RadioButton, I2SDATAS9 As RadioButton, I2SDATASA As RadioButton, I2SDATASB As RadioButton, I2SDATASC As RadioButton, I2SDATASD As RadioButton, I2SDATASE As RadioButton, I2SDATASF As RadioButton, I2SDATASCH1 As RadioButton, I2SDATASCH2 As RadioButton
    ''' <summary>
    ''' Two separate Rising and Falling pairs. The second pair carries the I2S2 prefix.
    ''' </summary>
    Friend WithEvents I2SRising As RadioButton, I2SFalling As RadioButton
    Friend WithEvents I2S2Rising As RadioButton, I2S2Falling As RadioButton
    ''' <summary>
    ''' A two-way pair. As with the Serial pair, identifiers ending in first and First resolve to
    ''' the same name in VB.
    ''' </summary>
    Friend WithEvents I2SMSBFirst As RadioButton, I2SLSBfirst As RadioButton
    ''' <summary>
    ''' Two ComboBoxes. The second is spelled I2SOffest, and that spelling must be used exactly in
    ''' code and in any Handles clause.
    ''' </summary>
    Friend WithEvents I2SBits As ComboBox, I2SOffest As ComboBox
    Friend WithEvents I2SDecimal As RadioButton, I2SHex As RadioButton, I2SASCII As RadioButton, I2SBinary As RadioButton

    ''' <summary>
    ''' Eighteen labels, again with no TabItem field of their own.
    ''' </summary>
    Friend WithEvents CANL0 As Label, CANL1 As Label, CANL2 As Label, CANL3 As Label, CANL4 As Label, CANL5 As Label, CANL6 As Label, CANL7 As Label, CANL8 As Label, CANL9 As Label, CANLA As Label, CANLB As Label, CANLC As Label, CANLD As Label, CANLE As Label, CANLF As Label, CANLCH1 As Label, CANLCH2 As Label
    ''' <summary>
    ''' The only 18-way row in this group.
    ''' </summary>
    Friend WithEvents CANDATAS0 As RadioButton, CANDATAS1 As RadioButton, CANDATAS2 As RadioButton, CANDATAS3 As RadioButton, CANDATAS4 As RadioButton, CANDATAS5 As RadioButton, CANDATAS6 As RadioButton, CANDATAS7 As RadioButton, CANDATAS8 As RadioButton, CANDATAS9 As RadioButton, CANDATASA As RadioButton, CANDATASB As RadioButton, CANDATASC As RadioButton, CANDATASD As RadioButton, CANDATASE As RadioButton, CANDATASF As RadioButton, CANDATASCH1 As RadioButton, CANDATASCH2 As RadioButton
    ''' <summary>
    ''' Three separate String inputs. Nothing in these fields keeps CANMinID at or below CANMaxID,
    ''' or makes CANBitRate numeric.
    ''' </summary>
    Friend WithEvents CANBitRate As TextBox, CANMinID As TextBox, CANMaxID As TextBox
    Friend WithEvents CANDecimal As RadioButton, CANHex As RadioButton, CANASCII As RadioButton, CANBinary As RadioButton

    Friend WithEvents SerialBus As TabItem
    Friend WithEvents SerialL0 As Label, SerialL1 As Label, SerialL2 As Label, SerialL3 As Label, SerialL4 As Label, SerialL5 As Label, SerialL6 As Label, SerialL7 As Label, SerialL8 As Label, SerialL9 As Label, SerialLA As Label, SerialLB As Label, SerialLC As Label, SerialLD As Label, SerialLE As Label, SerialLF As Label, SerialLCH1 As Label, SerialLCH2 As Label
    ''' <summary>
    ''' The first of three Serial rows of 18, prefixed S, SCKS and DATAS, each its own selection
    ''' set.
    ''' </summary>
    Friend WithEvents SerialS0 As RadioButton, SerialS1 As RadioButton, SerialS2 As RadioButton, SerialS3 As RadioButton, SerialS4 As RadioButton, SerialS5 As RadioButton, SerialS6 As RadioButton, SerialS7 As RadioButton, SerialS8 As RadioButton, SerialS9 As RadioButton, SerialSA As RadioButton, SerialSB As RadioButton, SerialSC As RadioButton, SerialSD As RadioButton, SerialSE As RadioButton, SerialSF As RadioButton, SerialSCH1 As RadioButton, SerialSCH2 As RadioButton
    Friend WithEvents SerialSCKS0 As RadioButton, SerialSCKS1 As RadioButton, SerialSCKS2 As RadioButton, SerialSCKS3 As RadioButton, SerialSCKS4 As RadioButton, SerialSCKS5 As RadioButton, SerialSCKS6 As RadioButton, SerialSCKS7 As RadioButton, SerialSCKS8 As RadioButton, SerialSCKS9 As RadioButton, SerialSCKSA As RadioButton, SerialSCKSB As RadioButton, SerialSCKSC As RadioButton, SerialSCKSD As RadioButton, SerialSCKSE As RadioButton, SerialSCKSF As RadioButton, SerialSCKSCH1 As RadioButton, SerialSCKSCH2 As RadioButton
    Friend WithEvents SerialDATAS0 As RadioButton, SerialDATAS1 As RadioButton, SerialDATAS2 As RadioButton, SerialDATAS3 As RadioButton, SerialDATAS4 As RadioButton, SerialDATAS5 As RadioButton, SerialDATAS6 As RadioButton, SerialDATAS7 As RadioButton, SerialDATAS8 As RadioButton, SerialDATAS9 As RadioButton, SerialDATASA As RadioButton, SerialDATASB As RadioButton, SerialDATASC As RadioButton, SerialDATASD As RadioButton, SerialDATASE As RadioButton, SerialDATASF As RadioButton, SerialDATASCH1 As RadioButton, SerialDATASCH2 As RadioButton
    ''' <summary>
    ''' An edge pair, followed by a Signal/Value pair and an alignment edge pair. All are
    ''' independent of one another.
    ''' </summary>
    Friend WithEvents SerialRising As RadioButton, SerialFalling As RadioButton
    Friend WithEvents SerialSignal As RadioButton, SerialValue As RadioButton
    Friend WithEvents SerialAlignRising As RadioButton, SerialAlignFalling As RadioButton
    ''' <summary>
    ''' A separate field pair from SerialMSBFirst1 and SerialLSBfirst1 declared under AsyncBus.
    ''' </summary>
    Friend WithEvents SerialMSBFirst As RadioButton, SerialLSBfirst As RadioButton
    ''' <summary>
    ''' Read SelectedIndex, which is -1 when nothing is chosen, or SelectedItem, which is Nothing in
    ''' that case.
    ''' </summary>
    Friend WithEvents SerialBits As ComboBox
    ''' <summary>
    ''' A free-text String, so an empty or malformed value arrives as typed.
    ''' </summary>
    Friend WithEvents SerialAlignValue As TextBox
    Friend WithEvents SerialDecimal As RadioButton, SerialHex As RadioButton, SerialASCII As RadioButton, SerialBinary As RadioButton

    Friend WithEvents ParallelBus As TabItem
    Friend WithEvents ParallelL0 As Label, ParallelL1 As Label, ParallelL2 As Label, ParallelL3 As Label, ParallelL4 As Label, ParallelL5 As Label, ParallelL6 As Label, ParallelL7 As Label, ParallelL8 As Label, ParallelL9 As Label, ParallelLA As Label, ParallelLB As Label, ParallelLC As Label, ParallelLD As Label, ParallelLE As Label, ParallelLF As Label, ParallelLCH1 As Label, ParallelLCH2 As Label
    ''' <summary>
    ''' These data selectors are CheckBoxes, so any number of the 18 entries can be set together.
    ''' The clock row below uses RadioButtons and yields at most one entry per group.
    ''' </summary>
    Friend WithEvents ParallelDATAS0 As CheckBox, ParallelDATAS1 As CheckBox, ParallelDATAS2 As CheckBox, ParallelDATAS3 As CheckBox, ParallelDATAS4 As CheckBox, ParallelDATAS5 As CheckBox, ParallelDATAS6 As CheckBox, ParallelDATAS7 As CheckBox, ParallelDATAS8 As CheckBox, ParallelDATAS9 As CheckBox, ParallelDATASA As CheckBox, ParallelDATASB As CheckBox, ParallelDATASC As CheckBox, ParallelDATASD As CheckBox, ParallelDATASE As CheckBox, ParallelDATASF As CheckBox, ParallelDATASCH1 As CheckBox, ParallelDATASCH2 As CheckBox
    Friend WithEvents ParallelCLOCK0 As RadioButton, ParallelCLOCK1 As RadioButton, ParallelCLOCK2 As RadioButton, ParallelCLOCK3 As RadioButton, ParallelCLOCK4 As RadioButton, ParallelCLOCK5 As RadioButton, ParallelCLOCK6 As RadioButton, ParallelCLOCK7 As RadioButton, ParallelCLOCK8 As RadioButton, ParallelCLOCK9 As RadioButton, ParallelCLOCKA As RadioButton, ParallelCLOCKB As RadioButton, ParallelCLOCKC As RadioButton, ParallelCLOCKD As RadioButton, ParallelCLOCKE As RadioButton, ParallelCLOCKF As RadioButton, ParallelCLOCKCH1 As RadioButton, ParallelCLOCKCH2 As RadioButton
    ''' <summary>
    ''' A Rising/Falling pair for this tab, independent of the same-named pairs on other tabs.
    ''' </summary>
    Friend WithEvents ParallelRising As RadioButton, ParallelFalling As RadioButton
    Friend WithEvents ParallelDecimal As RadioButton, ParallelHex As RadioButton, ParallelASCII As RadioButton, ParallelBinary As RadioButton

    Friend WithEvents SDIOBus As TabItem
    ''' <summary>
    ''' Labels under SDIOBus reuse the SPIL prefix with an extra 1, as in SPIL10 and SPILA1, and end
    ''' with SPILCH3 and SPILCH4. SPIL1 and SPIL10 are distinct fields.
    ''' </summary>
    Friend WithEvents SPIL10 As Label, SPIL11 As Label, SPIL12 As Label, SPIL13 As Label, SPIL14 As Label, SPIL15 As Label, SPIL16 As Label, SPIL17 As Label, SPIL18 As Label, SPIL19 As Label, SPILA1 As Label, SPILB1 As Label, SPILC1 As Label, SPILD1 As Label, SPILE1 As Label, SPILF1 As Label, SPILCH3 As Label, SPILCH4 As Label
    ''' <summary>
    ''' A total of 108 radio buttons numbered 0 through 107, without the hexadecimal and CH suffixes
    ''' used on the other tabs. Code that addresses them by name builds it from the index, so index
    ''' 37 gives ChannelRadio37.
    ''' </summary>
    Friend WithEvents ChannelRadio0 As RadioButton, ChannelRadio1 As RadioButton, ChannelRadio2 As RadioButton, ChannelRadio3 As RadioButton, ChannelRadio4 As RadioButton, ChannelRadio5 As RadioButton, ChannelRadio6 As RadioButton, ChannelRadio7 As RadioButton, ChannelRadio8 As RadioButton, ChannelRadio9 As RadioButton, ChannelRadio10 As RadioButton, ChannelRadio11 As RadioButton, ChannelRadio12 As RadioButton, ChannelRadio13 As RadioButton, ChannelRadio14 As RadioButton, ChannelRadio15 As RadioButton, ChannelRadio16 As RadioButton, ChannelRadio17 As RadioButton, ChannelRadio18 As RadioButton, ChannelRadio19 As RadioButton, ChannelRadio20 As RadioButton, ChannelRadio21 As RadioButton, ChannelRadio22 As RadioButton, ChannelRadio23 As RadioButton, ChannelRadio24 As RadioButton, ChannelRadio25 As RadioButton, ChannelRadio26 As RadioButton, ChannelRadio27 As RadioButton, ChannelRadio28 As RadioButton, ChannelRadio29 As RadioButton, ChannelRadio30 As RadioButton, ChannelRadio31 As RadioButton, ChannelRadio32 As RadioButton, ChannelRadio33 As RadioButton, ChannelRadio34 As RadioButton, ChannelRadio35 As RadioButton, ChannelRadio36 As RadioButton, ChannelRadio37 As RadioButton, ChannelRadio38 As RadioButton, ChannelRadio39 As RadioButton, ChannelRadio40 As RadioButton, ChannelRadio41 As RadioButton, ChannelRadio42 As RadioButton, ChannelRadio43 As RadioButton, ChannelRadio44 As RadioButton, ChannelRadio45 As RadioButton, ChannelRadio46 As RadioButton, ChannelRadio47 As RadioButton, ChannelRadio48 As RadioButton, ChannelRadio49 As RadioButton, ChannelRadio50 As RadioButton, ChannelRadio51 As RadioButton, ChannelRadio52 As RadioButton, ChannelRadio53 As RadioButton, ChannelRadio54 As RadioButton, ChannelRadio55 As RadioButton, ChannelRadio56 As RadioButton, ChannelRadio57 As RadioButton, ChannelRadio58 As RadioButton, ChannelRadio59 As RadioButton, ChannelRadio60 As RadioButton, ChannelRadio61 As RadioButton, ChannelRadio62 As RadioButton, ChannelRadio63 As RadioButton, ChannelRadio64 As RadioButton, ChannelRadio65 As RadioButton, ChannelRadio66 As RadioButton, ChannelRadio67 As RadioButton, ChannelRadio68 As RadioButton, ChannelRadio69 As RadioButton, ChannelRadio70 As RadioButton, ChannelRadio71 As RadioButton, ChannelRadio72 As RadioButton, ChannelRadio73 As RadioButton, ChannelRadio74 As RadioButton, ChannelRadio75 As RadioButton, ChannelRadio76 As RadioButton, ChannelRadio77 As RadioButton, ChannelRadio78 As RadioButton, ChannelRadio79 As RadioButton, ChannelRadio80 As RadioButton, ChannelRadio81 As RadioButton, ChannelRadio82 As RadioButton, ChannelRadio83 As RadioButton, ChannelRadio84 As RadioButton, ChannelRadio85 As RadioButton, ChannelRadio86 As RadioButton, ChannelRadio87 As RadioButton, ChannelRadio88 As RadioButton, ChannelRadio89 As RadioButton, ChannelRadio90 As RadioButton, ChannelRadio91 As RadioButton, ChannelRadio92 As RadioButton, ChannelRadio93 As RadioButton, ChannelRadio94 As RadioButton, ChannelRadio95 As RadioButton, ChannelRadio96 As RadioButton, ChannelRadio97 As RadioButton, ChannelRadio98 As RadioButton, ChannelRadio99 As RadioButton, ChannelRadio100 As RadioButton, ChannelRadio101 As RadioButton, ChannelRadio102 As RadioButton, ChannelRadio103 As RadioButton, ChannelRadio104 As RadioButton, ChannelRadio105 As RadioButton, ChannelRadio106 As RadioButton, ChannelRadio107 As RadioButton
    Friend WithEvents SDIORising As RadioButton, SDIOFalling As RadioButton
    ''' <summary>
    ''' A two-way pair, exclusive only when grouped, followed by this tab's own four-way format
    ''' choice.
    ''' </summary>
    Friend WithEvents SDIO1DAT As RadioButton, SDIO4DAT As RadioButton
    Friend WithEvents SDIODecimal As RadioButton, SDIOHex As RadioButton, SDIOASCII As RadioButton, SDIOBinary As RadioButton

    ''' <summary>
    ''' A two-option pair declared after every tab group. It has no TabItem field and no other
    ''' controls in its group.
    ''' </summary>
    Friend WithEvents GraphDecimal As RadioButton, GraphHex As RadioButton
End Class
