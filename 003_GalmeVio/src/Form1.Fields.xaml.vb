' Declares the named WPF elements of MainWindow as Friend WithEvents fields, so the other parts of
' this partial class can reach each element by name and bind handlers to it with Handles clauses.
' The file holds no logic. Each field is Nothing until an instance is assigned to it. Whenever a
' new instance is assigned, any Handles clause that names the field is unhooked from the old
' object and hooked to the new one. The control types are written with their full namespaces
' because the imported System.Drawing, System.IO and WPF namespaces share simple names such as
' Image and Path, which would otherwise be ambiguous.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports System.Threading.Thread
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows.Media.CompositionTarget
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Bitmap
Imports System.Windows.Xps
Imports System.Printing

Partial Public Class MainWindow


    Inherits System.Windows.Window

    ''' <summary>
    ''' This field is typed as the class itself, so handlers for the window's own events can be
    ''' written as Handles Form1Window.EventName. While the field is Nothing, none of those handlers
    ''' run.
    ''' </summary>
    Friend WithEvents Form1Window As MainWindow
    ''' <summary>
    ''' WholeThing, WholePanel and MenuPanel are layout containers. Declaring them WithEvents only
    ''' matters if some other part of the class handles their events. Reading or changing their
    ''' children needs only the field reference.
    ''' </summary>
    Friend WithEvents WholeThing As System.Windows.Controls.Grid
    Friend WithEvents WholePanel As System.Windows.Controls.DockPanel
    Friend WithEvents MenuPanel As System.Windows.Controls.Canvas
    ''' <summary>
    ''' From Menu1 down to TestMenu are the main menu bar and its items. A MenuItem raises Click
    ''' when chosen, so each item's behaviour lives in whatever handler names its field.
    ''' </summary>
    Friend WithEvents Menu1 As System.Windows.Controls.Menu
    Friend WithEvents FileMenu As System.Windows.Controls.MenuItem
    Friend WithEvents NewMenu As System.Windows.Controls.MenuItem
    Friend WithEvents OpenMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ImportMenu As System.Windows.Controls.MenuItem
    Friend WithEvents SaveMenu As System.Windows.Controls.MenuItem
    Friend WithEvents SaveAsMenu As System.Windows.Controls.MenuItem
    Friend WithEvents SaveBetweenCursorsMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportAllBinaryMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportBinaryMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportBinaryScreenMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportAllTextMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportScreenMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportAllBussesMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportBussesMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExportBussesScreenMenu As System.Windows.Controls.MenuItem
    Friend WithEvents PrintMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ScreenshotMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ScreenshotRegionMenu As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' File1 to File5 are five separate fields, not an array. Code that picks one by number has to
    ''' map each index to its field explicitly, and adding a sixth means declaring another field.
    ''' </summary>
    Friend WithEvents File1 As System.Windows.Controls.MenuItem
    Friend WithEvents File2 As System.Windows.Controls.MenuItem
    Friend WithEvents File3 As System.Windows.Controls.MenuItem
    Friend WithEvents File4 As System.Windows.Controls.MenuItem
    Friend WithEvents File5 As System.Windows.Controls.MenuItem
    Friend WithEvents ExitMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ViewMenu As System.Windows.Controls.MenuItem
    Friend WithEvents PacketPresenterMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DecodeListMenu As System.Windows.Controls.MenuItem
    Friend WithEvents AnnotationMenu As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' The color and gridline items come in opposed pairs, such as white and black or analog and
    ''' digital. Keeping each pair's check marks consistent is left to the handlers, because nothing
    ''' here links them.
    ''' </summary>
    Friend WithEvents AnalogColorWhiteMenu As System.Windows.Controls.MenuItem
    Friend WithEvents AnalogColorBlackMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DigitalColorWhiteMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DigitalColorBlackMenu As System.Windows.Controls.MenuItem
    Friend WithEvents AnalogGridlinesMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DigitalGridlinesMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Separator1 As System.Windows.Controls.Separator
    Friend WithEvents ShowMarkerMenu As System.Windows.Controls.MenuItem
    Friend WithEvents AddSampleMarker As System.Windows.Controls.MenuItem
    Friend WithEvents AddSmartMarkerMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DeleteMarkerMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Separator2 As System.Windows.Controls.Separator
    Friend WithEvents AddStickyNoteMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DeleteStickyNoteMenu As System.Windows.Controls.MenuItem
    Friend WithEvents RelativeMenu As System.Windows.Controls.MenuItem
    Friend WithEvents AbsoluteMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DecodeBetweenMenu As System.Windows.Controls.MenuItem
    Friend WithEvents WideMenu As System.Windows.Controls.MenuItem
    Friend WithEvents PersistMenu As System.Windows.Controls.MenuItem
    Friend WithEvents VectorsMenu As System.Windows.Controls.MenuItem
    Friend WithEvents CursorsMenu As System.Windows.Controls.MenuItem
    Friend WithEvents X1ColorMenu As System.Windows.Controls.MenuItem
    Friend WithEvents X2ColorMenu As System.Windows.Controls.MenuItem
    Friend WithEvents TriggerColorMenu As System.Windows.Controls.MenuItem
    Friend WithEvents GlassMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DefaultColorMenu As System.Windows.Controls.MenuItem
    Friend WithEvents SpeedAndSampleMenu As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' SpeedScroll and SizeScroll are Sliders. WPF coerces a Slider's Value into its Minimum to
    ''' Maximum range, so code reading Value never sees an out-of-range number. ValueChanged reports
    ''' both the old and the new value as Doubles.
    ''' </summary>
    Friend WithEvents SpeedPanel As System.Windows.Controls.Canvas
    Friend WithEvents SpeedPanelLabel As System.Windows.Controls.Label
    Friend WithEvents SpeedScroll As System.Windows.Controls.Slider
    Friend WithEvents SizePanel As System.Windows.Controls.Canvas
    Friend WithEvents SizePanelLabel As System.Windows.Controls.Label
    Friend WithEvents SizeScroll As System.Windows.Controls.Slider
    ''' <summary>
    ''' The compression, clocking, HF-reject and gate items form groups in which each state has its
    ''' own MenuItem. Which one is checked is not enforced by the type, so handlers must clear the
    ''' others themselves.
    ''' </summary>
    Friend WithEvents CompressMenu As System.Windows.Controls.MenuItem
    Friend WithEvents CompressionOffMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ExternalClockingMenu As System.Windows.Controls.MenuItem
    Friend WithEvents InternalClockingMenu As System.Windows.Controls.MenuItem
    Friend WithEvents HFRejectMenu As System.Windows.Controls.MenuItem
    Friend WithEvents HFRejectDisabledMenu As System.Windows.Controls.MenuItem
    Friend WithEvents GateOffMenu As System.Windows.Controls.MenuItem
    Friend WithEvents GateOnHighMenu As System.Windows.Controls.MenuItem
    Friend WithEvents GateOnLowMenu As System.Windows.Controls.MenuItem
    Friend WithEvents TimePanel As System.Windows.Controls.Canvas
    ''' <summary>
    ''' TimeMenu is a Label, not a MenuItem, despite its name. It has no Click event, so any
    ''' reaction to it must come from mouse or other UIElement events.
    ''' </summary>
    Friend WithEvents TimeMenu As System.Windows.Controls.Label
    Friend WithEvents TriggerMenu As System.Windows.Controls.MenuItem
    Friend WithEvents TriggerPositionPanel As System.Windows.Controls.Canvas
    ''' <summary>
    ''' TriggerPositionScroll is another Slider, so its Value is likewise kept within Minimum and
    ''' Maximum by WPF.
    ''' </summary>
    Friend WithEvents TriggerPositionScroll As System.Windows.Controls.Slider
    ''' <summary>
    ''' NormalMode and AutoMode are separate MenuItems. Nothing here makes them exclusive, so
    ''' switching one on has to switch the other off explicitly.
    ''' </summary>
    Friend WithEvents NormalMode As System.Windows.Controls.MenuItem
    Friend WithEvents AutoMode As System.Windows.Controls.MenuItem
    Friend WithEvents TriggerSettingsMenu As System.Windows.Controls.MenuItem
    Friend WithEvents SetupMenu As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' The Quick items are individual setup shortcuts, each with its own field. Adding another
    ''' preset means a new field here plus its handler.
    ''' </summary>
    Friend WithEvents Quick8DMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick16DMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick1AMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick2AMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick8D1AMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick8D2AMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick16D1AMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Quick16D2AMenu As System.Windows.Controls.MenuItem
    Friend WithEvents QuickSPIMenu As System.Windows.Controls.MenuItem
    Friend WithEvents QuickI2CMenu As System.Windows.Controls.MenuItem
    Friend WithEvents QuickAsyncMenu As System.Windows.Controls.MenuItem
    Friend WithEvents Separator3 As System.Windows.Controls.Separator
    Friend WithEvents AnalogMenu As System.Windows.Controls.MenuItem
    Friend WithEvents RegisterProMenu As System.Windows.Controls.MenuItem
    Friend WithEvents UnRegisterProMenu As System.Windows.Controls.MenuItem
    Friend WithEvents CalibrateMenu As System.Windows.Controls.MenuItem
    Friend WithEvents InitProtolyzer As System.Windows.Controls.MenuItem
    Friend WithEvents CreateSpectrum As System.Windows.Controls.MenuItem
    Friend WithEvents HelpMenu As System.Windows.Controls.MenuItem
    Friend WithEvents UpdateMenu As System.Windows.Controls.MenuItem
    Friend WithEvents DownloadMenu As System.Windows.Controls.MenuItem
    Friend WithEvents TechSupportMenu As System.Windows.Controls.MenuItem
    Friend WithEvents FeedbackMenu As System.Windows.Controls.MenuItem
    Friend WithEvents ManualMenu As System.Windows.Controls.MenuItem
    Friend WithEvents AboutMenu As System.Windows.Controls.MenuItem
    Friend WithEvents TestMenu As System.Windows.Controls.MenuItem
    Friend WithEvents RightPanel As System.Windows.Controls.Canvas
    Friend WithEvents BottomPanel As System.Windows.Controls.Canvas
    Friend WithEvents TitleAndCopyright As System.Windows.Controls.StackPanel
    Friend WithEvents TextBox2 As System.Windows.Controls.TextBox
    Friend WithEvents Label2 As System.Windows.Controls.Label
    Friend WithEvents Label3 As System.Windows.Controls.Label
    Friend WithEvents CopyrightLabel As System.Windows.Controls.TextBlock
    Friend WithEvents CopyrightLabel_Copy As System.Windows.Controls.TextBlock
    Friend WithEvents AcquireBorder_Copy As System.Windows.Controls.Border
    Friend WithEvents FirstSelectorGrid As System.Windows.Controls.Grid
    ''' <summary>
    ''' Inside MainWindow, the member name Path resolves to this Shapes.Path field before any
    ''' imported type. Code in this class that wants the System.IO Path helpers must therefore write
    ''' System.IO.Path in full.
    ''' </summary>
    Friend WithEvents Path As System.Windows.Shapes.Path
    Friend WithEvents ArrowPathLeft As System.Windows.Shapes.Path
    Friend WithEvents ArrowPathRight As System.Windows.Shapes.Path
    ''' <summary>
    ''' This field has the same name as its own type. An unqualified TextBlock used as a value
    ''' inside this class therefore means this particular element.
    ''' </summary>
    Friend WithEvents TextBlock As System.Windows.Controls.TextBlock
    Friend WithEvents ArrowPathCenter As System.Windows.Shapes.Path
    ''' <summary>
    ''' The selector grids, both the numbered ones and the wide ones, are distinct fields. Code that
    ''' treats them as a set must list each one by name.
    ''' </summary>
    Friend WithEvents SecondSelectorGrid As System.Windows.Controls.Grid
    Friend WithEvents ValueTextBlock As System.Windows.Controls.TextBlock
    Friend WithEvents ThirdSelectorGrid As System.Windows.Controls.Grid
    Friend WithEvents FirstWideSelectorGrid As System.Windows.Controls.Grid
    Friend WithEvents SecondWideSelectorGrid As System.Windows.Controls.Grid
    Friend WithEvents SignalGridLeft As System.Windows.Controls.Grid
    Friend WithEvents _Fast As System.Windows.Controls.Grid
    Friend WithEvents SignalGridRight As System.Windows.Controls.Grid
    Friend WithEvents SignalGridLower As System.Windows.Controls.Grid
    Friend WithEvents AcquireBorder As System.Windows.Controls.Border
    Friend WithEvents CaptureSettings As System.Windows.Controls.Label
    ''' <summary>
    ''' Command22 and Command24 are plain Buttons whose Click handlers are attached elsewhere
    ''' through these field names.
    ''' </summary>
    Friend WithEvents Command22 As System.Windows.Controls.Button
    Friend WithEvents Command24 As System.Windows.Controls.Button
    Friend WithEvents Status As System.Windows.Controls.Label
    Friend WithEvents PART_Background As System.Windows.Controls.Canvas
    ''' <summary>
    ''' _Light_, _Dark_ and LED are Ellipses, so their colour is changed through Fill or Stroke
    ''' rather than through Background.
    ''' </summary>
    Friend WithEvents _Light_ As System.Windows.Shapes.Ellipse
    Friend WithEvents _Dark_ As System.Windows.Shapes.Ellipse
    Friend WithEvents PART_Dial As System.Windows.Controls.Canvas
    Friend WithEvents LED As System.Windows.Shapes.Ellipse
    Friend WithEvents PART_Foreground As System.Windows.Controls.Canvas
    ''' <summary>
    ''' Progress derives from RangeBase, so WPF coerces any Value assigned to it into the bar's
    ''' Minimum to Maximum range instead of throwing.
    ''' </summary>
    Friend WithEvents Progress As System.Windows.Controls.ProgressBar
    Friend WithEvents TriggerButton As System.Windows.Controls.Button
    Friend WithEvents ViewControls As System.Windows.Controls.Border
    Friend WithEvents Overview As System.Windows.Controls.Canvas
    ''' <summary>
    ''' These two knobs come from ZennoFen. Their names are fully qualified, so the
    ''' file needs no Imports for that namespace, but the project still needs a reference to the
    ''' assembly that defines them.
    ''' </summary>
    Friend WithEvents Knob_Zoom1 As ZennoFen.Knob_Zoom
    ''' <summary>
    ''' PanKnob and Knob_Zoom1 come from an external assembly. The events they raise, and the
    ''' argument types those events carry, are defined there, so handlers must match those
    ''' signatures.
    ''' </summary>
    Friend WithEvents PanKnob As ZennoFen.Knob_Pan
    Friend WithEvents ViewAllButton As System.Windows.Controls.Button
    Friend WithEvents TextBox1 As System.Windows.Controls.TextBox
    Friend WithEvents Measurements As System.Windows.Controls.Border
    ''' <summary>
    ''' These Labels are measurement read-outs. Label.Content is an Object, so whatever code writes
    ''' here decides the text formatting, and assigning Nothing leaves the label blank.
    ''' </summary>
    Friend WithEvents TValue As System.Windows.Controls.Label
    Friend WithEvents XValue As System.Windows.Controls.Label
    Friend WithEvents OValue As System.Windows.Controls.Label
    Friend WithEvents XtoOValue As System.Windows.Controls.Label
    Friend WithEvents FreqX As System.Windows.Controls.Label
    Friend WithEvents YAxisValue1 As System.Windows.Controls.Label
    Friend WithEvents YAxisValue2 As System.Windows.Controls.Label
    Friend WithEvents DeltaYValue As System.Windows.Controls.Label
    Friend WithEvents InstaMeasureResults As System.Windows.Controls.StackPanel
    Friend WithEvents CFreq As System.Windows.Controls.Label
    Friend WithEvents DutyCycle As System.Windows.Controls.Label
    Friend WithEvents CWidth As System.Windows.Controls.Label
    Friend WithEvents CPeriod As System.Windows.Controls.Label
    Friend WithEvents MeasurementName As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' MeasurementValue1 to 5, Channel1Reading1 to 5 and Channel2Reading1 to 5 are three parallel
    ''' sets of five Labels. A row is identified by the shared numeric suffix, so a change to one
    ''' set usually needs the same change to the other two.
    ''' </summary>
    Friend WithEvents MeasurementValue1 As System.Windows.Controls.Label
    Friend WithEvents MeasurementValue2 As System.Windows.Controls.Label
    Friend WithEvents MeasurementValue3 As System.Windows.Controls.Label
    Friend WithEvents MeasurementValue4 As System.Windows.Controls.Label
    Friend WithEvents MeasurementValue5 As System.Windows.Controls.Label
    Friend WithEvents CH1Results As System.Windows.Controls.StackPanel
    Friend WithEvents Channel1Reading1 As System.Windows.Controls.Label
    Friend WithEvents Channel1Reading2 As System.Windows.Controls.Label
    Friend WithEvents Channel1Reading3 As System.Windows.Controls.Label
    Friend WithEvents Channel1Reading4 As System.Windows.Controls.Label
    Friend WithEvents Channel1Reading5 As System.Windows.Controls.Label
    Friend WithEvents CH2Results As System.Windows.Controls.StackPanel
    Friend WithEvents Channel2Reading1 As System.Windows.Controls.Label
    Friend WithEvents Channel2Reading2 As System.Windows.Controls.Label
    Friend WithEvents Channel2Reading3 As System.Windows.Controls.Label
    Friend WithEvents Channel2Reading4 As System.Windows.Controls.Label
    Friend WithEvents Channel2Reading5 As System.Windows.Controls.Label
    Friend WithEvents TestStuff As System.Windows.Controls.StackPanel
    Friend WithEvents Button1 As System.Windows.Controls.Button
    ''' <summary>
    ''' HScroll1 is a ScrollBar, which also derives from RangeBase. Its Value is therefore clamped
    ''' to its range, and it raises both Scroll and ValueChanged.
    ''' </summary>
    Friend WithEvents HScroll1 As System.Windows.Controls.Primitives.ScrollBar
    ''' <summary>
    ''' ChannelText and ADCText are TextBoxes whose Text is always a String. Any numeric use has to
    ''' parse it, and parsing can fail on empty or non-numeric input.
    ''' </summary>
    Friend WithEvents ChannelText As System.Windows.Controls.TextBox
    Friend WithEvents ADCText As System.Windows.Controls.TextBox
    Friend WithEvents OverallPanel As System.Windows.Controls.Grid
    ''' <summary>
    ''' The GridSplitter resizes the rows or columns of its parent Grid at run time. Code that sets
    ''' sizes on OverallPanel may be overridden by later user drags.
    ''' </summary>
    Friend WithEvents GridSplitter2 As System.Windows.Controls.GridSplitter
    Friend WithEvents AnnotationsTop As System.Windows.Controls.Grid
    Friend WithEvents AnnotationsTopText As System.Windows.Controls.TextBox
    Friend WithEvents ProtolyzerWindow As System.Windows.Controls.Grid
    Friend WithEvents ProtolyzerExpander As System.Windows.Controls.Expander
    Friend WithEvents DACSlider As System.Windows.Controls.Slider
    Friend WithEvents DACLabel As System.Windows.Controls.Label
    Friend WithEvents FreqSlider As System.Windows.Controls.Slider
    Friend WithEvents FreqLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' These RadioButtons behave as WPF groups, where buttons sharing a GroupName or a parent panel
    ''' exclude each other. Selecting one raises Checked on it and Unchecked on the one it replaces,
    ''' so handlers may see two events for one click.
    ''' </summary>
    Friend WithEvents SineRadioButton As System.Windows.Controls.RadioButton
    Friend WithEvents TriangleRadioButton As System.Windows.Controls.RadioButton
    Friend WithEvents ScaleX1Radio As System.Windows.Controls.RadioButton
    Friend WithEvents ScaleX10Radio As System.Windows.Controls.RadioButton
    Friend WithEvents Freq100Radio As System.Windows.Controls.RadioButton
    Friend WithEvents Freq1KRadio As System.Windows.Controls.RadioButton
    Friend WithEvents Freq10KRadio As System.Windows.Controls.RadioButton
    Friend WithEvents Freq100KRadio As System.Windows.Controls.RadioButton
    Friend WithEvents Freq1MRadio As System.Windows.Controls.RadioButton
    Friend WithEvents Freq10MRadio As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' Edge3 to Edge0 are declared in descending order. Field order has no effect on layout, which
    ''' is decided wherever the elements are created, so the order here is free.
    ''' </summary>
    Friend WithEvents Edge3 As System.Windows.Controls.Border
    Friend WithEvents Edge2 As System.Windows.Controls.Border
    Friend WithEvents Edge1 As System.Windows.Controls.Border
    Friend WithEvents Edge0 As System.Windows.Controls.Border
    Friend WithEvents ClearButton As System.Windows.Controls.Button
    Friend WithEvents VddLabel As System.Windows.Controls.Label
    Friend WithEvents ADC0Label As System.Windows.Controls.Label
    Friend WithEvents ADC1Label As System.Windows.Controls.Label
    Friend WithEvents ADC2Label As System.Windows.Controls.Label
    Friend WithEvents ADC3Label As System.Windows.Controls.Label
    ''' <summary>
    ''' Probe7 to Probe0 also run downward. Code that indexes probes must map each number to its
    ''' field explicitly, since these are eight separate members rather than an array.
    ''' </summary>
    Friend WithEvents Probe7 As System.Windows.Controls.Label
    Friend WithEvents Probe6 As System.Windows.Controls.Label
    Friend WithEvents Probe5 As System.Windows.Controls.Label
    Friend WithEvents Probe4 As System.Windows.Controls.Label
    Friend WithEvents Probe3 As System.Windows.Controls.Label
    Friend WithEvents Probe2 As System.Windows.Controls.Label
    Friend WithEvents Probe1 As System.Windows.Controls.Label
    Friend WithEvents Probe0 As System.Windows.Controls.Label
    Friend WithEvents DebugCenterImage As System.Windows.Controls.Image
    Friend WithEvents ConfigNumber As System.Windows.Controls.Label
    ''' <summary>
    ''' LED1 and LED2 are Borders, unlike the Ellipse fields LED and ALED. Their colour is therefore
    ''' set through Background, not Fill, and code shared between them cannot use a single property.
    ''' </summary>
    Friend WithEvents LED1 As System.Windows.Controls.Border
    Friend WithEvents LED2 As System.Windows.Controls.Border
    Friend WithEvents BaudRate As System.Windows.Controls.Label
    Friend WithEvents DataBitsList As System.Windows.Controls.Label
    Friend WithEvents ComPortName As System.Windows.Controls.Label
    Friend WithEvents MacroName As System.Windows.Controls.TextBox
    Friend WithEvents USBeeRXSettings As System.Windows.Controls.Grid
    Friend WithEvents USBeeRXExpander As System.Windows.Controls.Expander
    Friend WithEvents DACSlider2 As System.Windows.Controls.Slider
    Friend WithEvents DACLabel2 As System.Windows.Controls.Label
    Friend WithEvents CH1X1 As System.Windows.Controls.RadioButton
    Friend WithEvents CH1X10 As System.Windows.Controls.RadioButton
    Friend WithEvents CH2X1 As System.Windows.Controls.RadioButton
    Friend WithEvents CH2X10 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' The unit, scale and offset boxes for CH1 and CH2 are TextBoxes. Numeric scale or offset
    ''' values must be parsed from Text, and empty or malformed input has to be handled by the
    ''' caller.
    ''' </summary>
    Friend WithEvents CH1Units As System.Windows.Controls.TextBox
    Friend WithEvents CH2Units As System.Windows.Controls.TextBox
    Friend WithEvents CH1Scale As System.Windows.Controls.TextBox
    Friend WithEvents CH2Scale As System.Windows.Controls.TextBox
    Friend WithEvents CH1Offset As System.Windows.Controls.TextBox
    Friend WithEvents CH2Offset As System.Windows.Controls.TextBox
    Friend WithEvents CH16Vis As System.Windows.Controls.Label
    Friend WithEvents CH26Vis As System.Windows.Controls.Label
    Friend WithEvents CH10Vis As System.Windows.Controls.Label
    Friend WithEvents CH20Vis As System.Windows.Controls.Label
    Friend WithEvents CH1M6Vis As System.Windows.Controls.Label
    Friend WithEvents CH2M6Vis As System.Windows.Controls.Label
    Friend WithEvents ADC0Label1 As System.Windows.Controls.Label
    Friend WithEvents ADC0Label2 As System.Windows.Controls.Label
    ''' <summary>
    ''' chlevel0 to chlevel15 are sixteen separate Labels. Visual Basic names are case-insensitive,
    ''' so a reference written as ChLevel3 reaches the same field.
    ''' </summary>
    Friend WithEvents chlevel0 As System.Windows.Controls.Label
    Friend WithEvents chlevel1 As System.Windows.Controls.Label
    Friend WithEvents chlevel2 As System.Windows.Controls.Label
    Friend WithEvents chlevel3 As System.Windows.Controls.Label
    Friend WithEvents chlevel4 As System.Windows.Controls.Label
    Friend WithEvents chlevel5 As System.Windows.Controls.Label
    Friend WithEvents chlevel6 As System.Windows.Controls.Label
    Friend WithEvents chlevel7 As System.Windows.Controls.Label
    Friend WithEvents chlevel8 As System.Windows.Controls.Label
    Friend WithEvents chlevel9 As System.Windows.Controls.Label
    Friend WithEvents chlevel10 As System.Windows.Controls.Label
    Friend WithEvents chlevel11 As System.Windows.Controls.Label
    Friend WithEvents chlevel12 As System.Windows.Controls.Label
    Friend WithEvents chlevel13 As System.Windows.Controls.Label
    Friend WithEvents chlevel14 As System.Windows.Controls.Label
    Friend WithEvents chlevel15 As System.Windows.Controls.Label
    Friend WithEvents LogLabel As System.Windows.Controls.Label
    Friend WithEvents LogButton As System.Windows.Controls.Button
    Friend WithEvents AnalogGenerateButton As System.Windows.Controls.Button
    Friend WithEvents ALED As System.Windows.Shapes.Ellipse
    Friend WithEvents AnalogWavePicture As System.Windows.Controls.Border
    ''' <summary>
    ''' The five wave Paths pair by name with the five RadioButtons below them. These are separate
    ''' objects, so showing the image that matches the selected button has to be done in code.
    ''' </summary>
    Friend WithEvents TriangleImage As System.Windows.Shapes.Path
    Friend WithEvents SineImage As System.Windows.Shapes.Path
    Friend WithEvents SquareImage As System.Windows.Shapes.Path
    Friend WithEvents DCImage1 As System.Windows.Shapes.Path
    Friend WithEvents RampImage As System.Windows.Shapes.Path
    ''' <summary>
    ''' SineRadioButton1 and TriangleRadioButton1 are different fields from SineRadioButton and
    ''' TriangleRadioButton declared earlier. Mixing them up changes a different group of controls.
    ''' </summary>
    Friend WithEvents SineRadioButton1 As System.Windows.Controls.RadioButton
    Friend WithEvents SquareRadioButton As System.Windows.Controls.RadioButton
    Friend WithEvents TriangleRadioButton1 As System.Windows.Controls.RadioButton
    Friend WithEvents RampRadioButton As System.Windows.Controls.RadioButton
    Friend WithEvents DCRadioButton As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' AFreq, AMin and AMax are TextBoxes, each paired with a Slider of matching name. Keeping each
    ''' box and its slider in step is the job of their handlers, since neither updates the other by
    ''' itself.
    ''' </summary>
    Friend WithEvents AFreq As System.Windows.Controls.TextBox
    Friend WithEvents AFreqSlider As System.Windows.Controls.Slider
    Friend WithEvents AMin As System.Windows.Controls.TextBox
    Friend WithEvents AMinSlider As System.Windows.Controls.Slider
    Friend WithEvents AMax As System.Windows.Controls.TextBox
    Friend WithEvents AMaxSlider As System.Windows.Controls.Slider
    Friend WithEvents GenerateDigitalOnButton As System.Windows.Controls.Button
    Friend WithEvents GenerateDigitalOnLED As System.Windows.Shapes.Ellipse
    Friend WithEvents SigGenFilename As System.Windows.Controls.Label
    Friend WithEvents SigGenFileBrowseButton As System.Windows.Controls.Button
    Friend WithEvents SigGenEditButton As System.Windows.Controls.Button
    Friend WithEvents GenerateDigitalNumberOfSamples As System.Windows.Controls.Label
    ''' <summary>
    ''' CheckBox.IsChecked is a Nullable(Of Boolean). Tests should compare it with True, or use
    ''' GetValueOrDefault, so that an indeterminate Nothing state counts as unchecked rather than
    ''' causing an error.
    ''' </summary>
    Friend WithEvents LoopCheckbox As System.Windows.Controls.CheckBox
    Friend WithEvents WaitTCheckbox As System.Windows.Controls.CheckBox
    Friend WithEvents TRiseCheckbox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' DSigGenInternalSampleClock and DSigGenExternalClock are RadioButtons. DSigGenSampleFrequency
    ''' is text that must be parsed before use as a number.
    ''' </summary>
    Friend WithEvents DSigGenInternalSampleClock As System.Windows.Controls.RadioButton
    Friend WithEvents DSigGenSampleFrequency As System.Windows.Controls.TextBox
    Friend WithEvents DSigGenExternalClock As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' Lines from SigGen0 to DutySlider7 are eight banks of eight fields each. Each bank has five
    ''' mode RadioButtons, a frequency box, a duty box and a duty slider, and the trailing digit 0
    ''' to 7 ties them together. Any change to one bank must be repeated for the others.
    ''' </summary>
    Friend WithEvents SigGen0 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM0 As System.Windows.Controls.RadioButton
    Friend WithEvents High0 As System.Windows.Controls.RadioButton
    Friend WithEvents Low0 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out0 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq0 As System.Windows.Controls.TextBox
    Friend WithEvents Duty0 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider0 As System.Windows.Controls.Slider
    Friend WithEvents SigGen1 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM1 As System.Windows.Controls.RadioButton
    Friend WithEvents High1 As System.Windows.Controls.RadioButton
    Friend WithEvents Low1 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out1 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq1 As System.Windows.Controls.TextBox
    Friend WithEvents Duty1 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider1 As System.Windows.Controls.Slider
    Friend WithEvents SigGen2 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM2 As System.Windows.Controls.RadioButton
    Friend WithEvents High2 As System.Windows.Controls.RadioButton
    Friend WithEvents Low2 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out2 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq2 As System.Windows.Controls.TextBox
    Friend WithEvents Duty2 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider2 As System.Windows.Controls.Slider
    Friend WithEvents SigGen3 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM3 As System.Windows.Controls.RadioButton
    Friend WithEvents High3 As System.Windows.Controls.RadioButton
    Friend WithEvents Low3 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out3 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq3 As System.Windows.Controls.TextBox
    Friend WithEvents Duty3 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider3 As System.Windows.Controls.Slider
    Friend WithEvents SigGen4 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM4 As System.Windows.Controls.RadioButton
    Friend WithEvents High4 As System.Windows.Controls.RadioButton
    Friend WithEvents Low4 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out4 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq4 As System.Windows.Controls.TextBox
    Friend WithEvents Duty4 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider4 As System.Windows.Controls.Slider
    Friend WithEvents SigGen5 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM5 As System.Windows.Controls.RadioButton
    Friend WithEvents High5 As System.Windows.Controls.RadioButton
    Friend WithEvents Low5 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out5 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq5 As System.Windows.Controls.TextBox
    Friend WithEvents Duty5 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider5 As System.Windows.Controls.Slider
    Friend WithEvents SigGen6 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM6 As System.Windows.Controls.RadioButton
    Friend WithEvents High6 As System.Windows.Controls.RadioButton
    Friend WithEvents Low6 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out6 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq6 As System.Windows.Controls.TextBox
    Friend WithEvents Duty6 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider6 As System.Windows.Controls.Slider
    Friend WithEvents SigGen7 As System.Windows.Controls.RadioButton
    Friend WithEvents PWM7 As System.Windows.Controls.RadioButton
    Friend WithEvents High7 As System.Windows.Controls.RadioButton
    Friend WithEvents Low7 As System.Windows.Controls.RadioButton
    Friend WithEvents Trigger_Out7 As System.Windows.Controls.RadioButton
    Friend WithEvents Freq7 As System.Windows.Controls.TextBox
    Friend WithEvents Duty7 As System.Windows.Controls.TextBox
    Friend WithEvents DutySlider7 As System.Windows.Controls.Slider
    ''' <summary>
    ''' The first four label fields pair with PulseCount0 to PulseCount3. The labels with suffixes 4
    ''' to 7 sit beside Frequency4 to Frequency7 instead, so the suffix alone does not say which
    ''' kind of box a label accompanies.
    ''' </summary>
    Friend WithEvents ___Label___Pulse_Count_ As System.Windows.Controls.Label
    Friend WithEvents PulseCount0 As System.Windows.Controls.TextBox
    Friend WithEvents ___Label___Pulse_Count_1 As System.Windows.Controls.Label
    Friend WithEvents PulseCount1 As System.Windows.Controls.TextBox
    Friend WithEvents ___Label___Pulse_Count_2 As System.Windows.Controls.Label
    Friend WithEvents PulseCount2 As System.Windows.Controls.TextBox
    Friend WithEvents ___Label___Pulse_Count_3 As System.Windows.Controls.Label
    Friend WithEvents PulseCount3 As System.Windows.Controls.TextBox
    ''' <summary>
    ''' CountOn is a CheckBox, so its IsChecked is nullable as described above. CountClear is a
    ''' Button whose effect comes entirely from its Click handler.
    ''' </summary>
    Friend WithEvents CountOn As System.Windows.Controls.CheckBox
    Friend WithEvents CountClear As System.Windows.Controls.Button
    Friend WithEvents ___Label___Pulse_Count_4 As System.Windows.Controls.Label
    Friend WithEvents Frequency4 As System.Windows.Controls.TextBox
    Friend WithEvents ___Label___Pulse_Count_5 As System.Windows.Controls.Label
    Friend WithEvents Frequency5 As System.Windows.Controls.TextBox
    Friend WithEvents ___Label___Pulse_Count_6 As System.Windows.Controls.Label
    Friend WithEvents Frequency6 As System.Windows.Controls.TextBox
    Friend WithEvents ___Label___Pulse_Count_7 As System.Windows.Controls.Label
    Friend WithEvents Frequency7 As System.Windows.Controls.TextBox
    ''' <summary>
    ''' UpdateRegs is another nullable-state CheckBox. FPGARegs is a Label whose Content is whatever
    ''' the writing code assigns.
    ''' </summary>
    Friend WithEvents UpdateRegs As System.Windows.Controls.CheckBox
    Friend WithEvents FPGARegs As System.Windows.Controls.Label
    Friend WithEvents AnnotationsBottom As System.Windows.Controls.Grid
    Friend WithEvents AnnotationsBottomText As System.Windows.Controls.TextBox
    Friend WithEvents PPBorder As System.Windows.Controls.Border
    ''' <summary>
    ''' MenuFile through MenuTileVertically form a second menu set, separate from the main FileMenu
    ''' group. For example, MenuPrint and PrintMenu are different fields with separate handlers.
    ''' </summary>
    Friend WithEvents MenuFile As System.Windows.Controls.MenuItem
    Friend WithEvents MenuSaveAsText As System.Windows.Controls.MenuItem
    Friend WithEvents MenuSaveAsRTF As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPrint As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEdit As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopy As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyRTF As System.Windows.Controls.MenuItem
    Friend WithEvents MenuLarger As System.Windows.Controls.MenuItem
    Friend WithEvents MenuSmaller As System.Windows.Controls.MenuItem
    Friend WithEvents MenuSearch As System.Windows.Controls.MenuItem
    Friend WithEvents MenuFilter As System.Windows.Controls.MenuItem
    Friend WithEvents MenuWindow As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' MenuTileVertically is the last declared element. A new named element needs its own field
    ''' here to be reachable from the rest of the partial class.
    ''' </summary>
    Friend WithEvents MenuTileVertically As System.Windows.Controls.MenuItem


End Class
