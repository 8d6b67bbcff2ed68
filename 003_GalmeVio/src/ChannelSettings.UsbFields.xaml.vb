Imports Microsoft.Win32
Imports ActiproSoftware.Windows
Imports System.Math
Imports System.Drawing.Imaging
Imports GalmeVio.DisplayWindow

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' Every control is a WithEvents field, so methods in this class can bind to it with a Handles
    ''' clause. Assigning another control to a field detaches those handlers from the old one and
    ''' attaches them to the new one. Friend keeps the fields reachable from the rest of the
    ''' assembly.
    ''' </summary>
    Friend WithEvents SlotCheck7 As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' SlotCheck7 through SlotCheckF, with SSSA and SSSE, form one series of slot checkboxes whose
    ''' suffixes run past 9 into the letters A to F. CheckBox.IsChecked is a Nullable(Of Boolean),
    ''' so reading it as a plain Boolean needs GetValueOrDefault or a comparison with True.
    ''' </summary>
    Friend WithEvents SlotCheck8 As System.Windows.Controls.CheckBox
    Friend WithEvents SlotCheck9 As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' SSSA stands in the slot A position but breaks the SlotCheck naming, as does SSSE for slot E,
    ''' so a search for SlotCheck misses both.
    ''' </summary>
    Friend WithEvents SSSA As System.Windows.Controls.CheckBox
    Friend WithEvents SlotCheckB As System.Windows.Controls.CheckBox
    Friend WithEvents SlotCheckC As System.Windows.Controls.CheckBox
    Friend WithEvents SlotCheckD As System.Windows.Controls.CheckBox
    Friend WithEvents SSSE As System.Windows.Controls.CheckBox
    Friend WithEvents SlotCheckF As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' ShowValOn and the three Parallel options are separate fields with no grouping of their own.
    ''' WPF makes RadioButtons mutually exclusive by shared parent panel or GroupName, so the layout
    ''' decides which of them exclude each other.
    ''' </summary>
    Friend WithEvents ShowValOn As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelHex1 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelASCII1 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelBinary1 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' SlotLabelCh2, SlotCheckCh2 and SlotLabelCh4 use a Ch suffix instead of the digit-and-letter
    ''' suffix of the slot series above.
    ''' </summary>
    Friend WithEvents SlotLabelCh2 As System.Windows.Controls.Label
    Friend WithEvents SlotCheckCh2 As System.Windows.Controls.CheckBox
    Friend WithEvents SlotLabelCh4 As System.Windows.Controls.Label
    Friend WithEvents SpectrumCH2 As System.Windows.Controls.RadioButton
    Friend WithEvents ShowV As System.Windows.Controls.RadioButton
    Friend WithEvents ViewPeak As System.Windows.Controls.RadioButton
    Friend WithEvents ViewAverage As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' The four window-shape options are picked one at a time. RadioButton.IsChecked is also a
    ''' Nullable(Of Boolean), so the chosen one is found by testing each option for True.
    ''' </summary>
    Friend WithEvents WindowHann As System.Windows.Controls.RadioButton
    Friend WithEvents WindowHamm As System.Windows.Controls.RadioButton
    Friend WithEvents WindowFlattop As System.Windows.Controls.RadioButton
    Friend WithEvents WindowBlackman As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' A checked RadioButton such as ReferenceOff cannot be cleared by clicking it again. Only
    ''' checking another option in its group, or setting IsChecked in code, clears it.
    ''' </summary>
    Friend WithEvents ReferenceOff As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' USBL1 through USBLCH2 are seventeen labels with the same suffixes as the USBDATAS and
    ''' USBDATA2S option sets below: 1 to 9, A to F, CH1 and CH2. Code that walks one set by suffix
    ''' can therefore reach the matching entry in the other two. Label text is set through Content,
    ''' which is typed as Object.
    ''' </summary>
    Friend WithEvents USBL1 As System.Windows.Controls.Label
    Friend WithEvents USBL2 As System.Windows.Controls.Label
    Friend WithEvents USBL3 As System.Windows.Controls.Label
    Friend WithEvents USBL4 As System.Windows.Controls.Label
    Friend WithEvents USBL5 As System.Windows.Controls.Label
    Friend WithEvents USBL6 As System.Windows.Controls.Label
    Friend WithEvents USBL7 As System.Windows.Controls.Label
    Friend WithEvents USBL8 As System.Windows.Controls.Label
    Friend WithEvents USBL9 As System.Windows.Controls.Label
    Friend WithEvents USBLA As System.Windows.Controls.Label
    Friend WithEvents UsbLabelB As System.Windows.Controls.Label
    Friend WithEvents UsbLabelC As System.Windows.Controls.Label
    Friend WithEvents USBLD As System.Windows.Controls.Label
    Friend WithEvents USBLE As System.Windows.Controls.Label
    Friend WithEvents UsbLabelF As System.Windows.Controls.Label
    Friend WithEvents USBLCH1 As System.Windows.Controls.Label
    Friend WithEvents USBLCH2 As System.Windows.Controls.Label
    ''' <summary>
    ''' USBDATAS1 through USBDATASCH2 give one option per suffix. Their panels or GroupName decide
    ''' whether this set and the USBDATA2S set act as two separate choices or merge into one.
    ''' </summary>
    Friend WithEvents USBDATAS1 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS2 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS3 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS4 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS5 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS6 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS7 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS8 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATAS9 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATASA As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' UsbDataOptionB and UsbDataOptionF break the USBDATAS naming used by the rest of this set.
    ''' UsbLabelB, UsbLabelC and UsbLabelF do the same among the USBL labels.
    ''' </summary>
    Friend WithEvents UsbDataOptionB As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATASC As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATASD As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATASE As System.Windows.Controls.RadioButton
    Friend WithEvents UsbDataOptionF As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATASCH1 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATASCH2 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' USBDATA2S1 through USBDATA2SCH2 is the only set of the three that keeps its naming for every
    ''' suffix, A to F included.
    ''' </summary>
    Friend WithEvents USBDATA2S1 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S2 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S3 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S4 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S5 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S6 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S7 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S8 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2S9 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SA As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SB As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SC As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SD As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SE As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SF As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SCH1 As System.Windows.Controls.RadioButton
    Friend WithEvents USBDATA2SCH2 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' USBFullSpeed stays checked until another option in its group, or code, clears it.
    ''' </summary>
    Friend WithEvents USBFullSpeed As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' USBEndpoint.Text is a String, so code that uses it as a number must parse it and handle
    ''' empty or non-numeric text.
    ''' </summary>
    Friend WithEvents USBEndpoint As System.Windows.Controls.TextBox
    ''' <summary>
    ''' USBHex, USBASCII and USBBinary repeat the three format choices of ParallelHex1,
    ''' ParallelASCII1 and ParallelBinary1 under USB-prefixed names.
    ''' </summary>
    Friend WithEvents USBHex As System.Windows.Controls.RadioButton
    Friend WithEvents USBASCII As System.Windows.Controls.RadioButton
    Friend WithEvents USBBinary As System.Windows.Controls.RadioButton
End Class
