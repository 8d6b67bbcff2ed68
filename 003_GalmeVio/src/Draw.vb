' Builds the shared state behind a stack of up to 32 wave lines: one horizontal layout of fixed
' pixel offsets, per-lane arrays of WPF controls, and GDI+ and WPF drawing objects held in
' module-wide fields. CreateControls fills the control arrays for lanes 0 to 31, attaches one
' shared handler per kind of control, and creates the marker buttons. Until it has run, every
' control slot is Nothing, and ControlsInitialized stays False. Because the module is Partial, its
' Private fields are also visible to the other parts of Draw.
Option Explicit On

Imports System.Math
Imports System.Windows
Imports System.Windows.Controls

Partial Module Draw

    Public LastTimerTick As Integer
    Public LastLogPoint As String

    Public Const AUTO_SIZE As Integer = -99999999
    Public Const WAVELINE_HORIZONTAL_MARGIN As Integer = 0
    ''' <summary>
    ''' Both inner margin values are fractions, so 0.1 means ten percent and 0.25 means a quarter,
    ''' not whole-number percentages.
    ''' </summary>
    Public Const WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE As Double = 0.1
    Public Const WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE As Double = 0.25
    Public Const WAVELINE_VERTICAL_MARGIN As Integer = 2
    ''' <summary>
    ''' The marker buttons use this value as their left margin, and it equals BACKDROP_LEFT_OFFSET,
    ''' so markers line up with the lane backdrops.
    ''' </summary>
    Public Const WAVELINE_LEFT_MARGIN As Integer = 10
    Public Const WAVELINE_RIGHT_MARGIN As Integer = 0
    Public Const WAVELINE_TOP_MARGIN As Integer = 0
    Public Const WAVELINE_BOTTOM_MARGIN As Integer = 0
    Public Const FONT_SCALE As Integer = 2
    Public Const FONT_MAX As Integer = 14
    ''' <summary>
    ''' The backdrop spans 10 + 190 = 200, which ends exactly at GRAPH_LEFT_OFFSET, so the graph
    ''' canvas starts where the lane's control strip stops.
    ''' </summary>
    Public Const BACKDROP_CONTROL_WIDTH As Integer = 190
    Public Const BACKDROP_LEFT_OFFSET As Integer = 10
    Public Const LABEL_CONTROL_WIDTH As Integer = 40
    ''' <summary>
    ''' The label spans 12 to 52, and the name box spans 58 to 158, which leaves a 6-pixel gap
    ''' between them and a 2-pixel gap before the add and delete column at 160.
    ''' </summary>
    Public Const LABEL_LEFT_OFFSET As Integer = 12
    Public Const NAME_CONTROL_WIDTH As Integer = 100
    Public Const NAME_LEFT_OFFSET As Integer = 58
    Public Const DELETE_CONTROL_WIDTH As Integer = 12
    Public Const DELETE_CONTROL_HEIGHT As Integer = 12
    ''' <summary>
    ''' Delete and add share offset 160 and the same 12 by 12 size, so they occupy one horizontal
    ''' slot and must be told apart by vertical position.
    ''' </summary>
    Public Const DELETE_LEFT_OFFSET As Integer = 160
    Public Const ADD_CONTROL_WIDTH As Integer = 12
    Public Const ADD_CONTROL_HEIGHT As Integer = 12
    Public Const ADD_LEFT_OFFSET As Integer = 160
    Public Const TRIGGER_CONTROL_WIDTH As Integer = 20
    Public Const TRIGGER_CONTROL_HEIGHT As Integer = 20
    ''' <summary>
    ''' Trigger (174 to 194) overlaps SearchLeft (174 to 187) horizontally, so the two also rely on
    ''' different vertical placement.
    ''' </summary>
    Public Const TRIGGER_LEFT_OFFSET As Integer = 174
    ''' <summary>
    ''' The analog area spans 40 to 173, ending just before the trigger and search column at 174.
    ''' </summary>
    Public Const ANALOG_CH1_LEFT_OFFSET As Integer = 40
    Public Const ANALOG_CONTROL_WIDTH As Integer = 133
    Public Const SEARCHLEFT_CONTROL_WIDTH As Integer = 13
    Public Const SEARCHLEFT_CONTROL_HEIGHT As Integer = 20
    Public Const SEARCHLEFT_LEFT_OFFSET As Integer = 174
    Public Const SEARCHRIGHT_CONTROL_WIDTH As Integer = 13
    Public Const SEARCHRIGHT_CONTROL_HEIGHT As Integer = 20
    ''' <summary>
    ''' SearchRight spans 187 to 200, directly after SearchLeft and flush with the graph start at
    ''' 200.
    ''' </summary>
    Public Const SEARCHRIGHT_LEFT_OFFSET As Integer = 187
    Public Const GRAPH_CONTROL_WIDTH As Integer = 50
    Public Const GRAPH_LEFT_OFFSET As Integer = 200
    Public Const WAVE_MARGIN As Integer = 5
    Public Const OUTER_GLOW_DEFAULT As Double = 0.8
    ''' <summary>
    ''' The opacity constants are all 1, which is fully opaque, so a used and an unused channel
    ''' label look the same.
    ''' </summary>
    Public Const WAVE_BACKGROUND_OPACITY As Integer = 1
    Public Const CHANNEL_LABEL_USED_OPACITY As Integer = 1
    Public Const CHANNEL_LABEL_NOT_USED_OPACITY As Integer = 1
    Public Const DIGITAL_WAVELINE_HEIGHT As Integer = 1
    Public Const ANALOG_WAVELINE_HEIGHT As Integer = 8
    Public Const SPECTRUM_WAVELINE_HEIGHT As Integer = 8

    Public myGlareHorizontalGradient As System.Windows.Media.LinearGradientBrush
    Public myElementHorizontalGradient As System.Windows.Media.LinearGradientBrush
    Public SelectedWaveline As Integer
    Public WaveHeight As Integer
    Public GlobalimageRect As System.Drawing.Rectangle
    Public Globalg As System.Drawing.Graphics
    Public Globalpixelheight As Integer
    Public Globalpixelwidth As Integer
    Public Globalp As System.Drawing.Pen
    Public Globalbr As System.Drawing.SolidBrush
    Public GlobalwriteableBitmap As System.Windows.Media.Imaging.WriteableBitmap
    Public Globaldv As System.Windows.Media.DrawingVisual
    Public Globaldc As System.Windows.Media.DrawingContext
    Public GlobalPen As System.Windows.Media.Pen
    Public GlobalBrush As System.Windows.Media.Brush
    Public GlobalFillBrush As System.Windows.Media.Brush
    Public Globalimg As System.Windows.Controls.Image
    Public Instadv As System.Windows.Media.DrawingVisual
    Public Instadc As System.Windows.Media.DrawingContext
    Public InstaPen As System.Windows.Media.Pen
    Public InstaBrush As System.Windows.Media.Brush
    Public InstaFillBrush As System.Windows.Media.Brush

    ''' <summary>
    ''' MAX_SPECTRUM_POINTS is half of MAX_SPECTRUM_SAMPLES (4096 / 2 = 2048) and is typed Double so
    ''' it can divide without integer truncation.
    ''' </summary>
    Public Const MAX_SPECTRUM_SAMPLES As Integer = 4096
    Public Const MAX_SPECTRUM_POINTS As Double = 2048.0

    Public GraphLength As Integer

    ''' <summary>
    ''' Despite its constant-style name, this is a mutable field and can change at run time.
    ''' </summary>
    Public WAVE_DRAW_WIDTH As Double = 1.0
    Public CursorWidth As Integer = 3
    Public TurnDownElements As Integer = -1
    Public LabelDownFlag As Boolean = False
    Public LabelMoveFlag As Boolean = False
    ''' <summary>
    ''' An upper bound of 32 gives 33 slots (0 to 32), but CreateControls fills only 0 to 31, so
    ''' slot 32 of every control array remains Nothing.
    ''' </summary>
    Public tYHI(32) As Integer
    Public tYLOW(32) As Integer
    Public WaveBackdropControl(32) As System.Windows.Controls.Border
    Public WaveBackdropHighlightControl(32) As System.Windows.Controls.Border
    Public WaveLabelControl(32) As System.Windows.Controls.Label
    Public WaveNameControl(32) As System.Windows.Controls.TextBox
    Public WaveTriggerControl(32) As System.Windows.Controls.Button
    Public WaveGraphControl(32) As System.Windows.Controls.Canvas
    Public WaveAddControl(32) As System.Windows.Controls.Label
    Public WaveDeleteControl(32) As System.Windows.Controls.Label
    Public WaveMoveControl(32) As System.Windows.Controls.Button
    Public WavelineHeight(32) As Integer
    Public Marker(100) As System.Windows.Controls.Button
    Public WaveVoltsPerDivControl(32) As System.Windows.Controls.Slider
    Public WaveVoltsOffsetControl(32) As System.Windows.Controls.Slider
    Public WaveSearchLeftControl(32) As System.Windows.Controls.Button
    Public WaveSearchRightControl(32) As System.Windows.Controls.Button
    Public WaveVoltsPerDivCH1Knob(32) As ZennoFen.Knob_VDivCH1
    Public WaveVoltsPerDivCH2Knob(32) As ZennoFen.Knob_VDivCH2
    Public WaveOffsetCH2Knob(32) As ZennoFen.Knob_OffsetCH2
    Public WaveOffsetCH1Knob(32) As ZennoFen.Knob_OffsetCH1
    Public WaveOffsetSpectrumKnob(32) As ZennoFen.Knob_OffsetSpectrum
    Public WaveScaleSpectrumKnob(32) As ZennoFen.Knob_ScaleSpectrum
    Public WaveSpectrumNormal(32) As System.Windows.Controls.Button
    Public WaveSpectrumAverage(32) As System.Windows.Controls.Button
    Public WaveSpectrumPeak(32) As System.Windows.Controls.Button
    Public WaveSpectrumAuto(32) As System.Windows.Controls.Button
    Public WaveSpectrumdB(32) As System.Windows.Controls.Button
    Public WaveSpectrumVolts(32) As System.Windows.Controls.Button
    Public WaveAutoCH1(32) As System.Windows.Controls.Button
    Public WaveAutoCH2(32) As System.Windows.Controls.Button
    Public WaveSearchToolTip(32) As String
    Public GlobaldvWave(32) As System.Windows.Media.DrawingVisual
    Public GlobaldcWave(32) As System.Windows.Media.DrawingContext
    Public Globalbmp(32) As System.Drawing.Bitmap
    ''' <summary>
    ''' These are starting values for the largest drawing surface, 200 by 3000 pixels, and can be
    ''' changed at run time.
    ''' </summary>
    Public MaxGlobalpixelheight As Integer = 200
    Public MaxGlobalpixelwidth As Integer = 3000
    Public GlobaldvNew(32) As System.Windows.Media.DrawingVisual
    Public GlobaldcNew(32) As System.Windows.Media.DrawingContext
    Public ControlsInitialized As Boolean = False
    Public DecibelMode As Boolean = False
    Public tcount As Integer = 0
    ''' <summary>
    ''' As a Private field of a Partial Module, this flag is reachable from every part of Draw but
    ''' not from outside the module.
    ''' </summary>
    Private WPFInsteadofGDI As Boolean = False
    Public WavelineScrollImage(32) As System.Windows.Controls.Image
    Public WavelineImage(32) As System.Windows.Controls.Image
    Private VScroll2 As Integer = 3
    Private FORMSET As Integer = 0

    Sub LogTime(ByVal tStr As String)


    End Sub



    ''' <summary>
    ''' Creates fresh controls for lanes 0 to 31 and 101 marker buttons, then marks the module
    ''' ready. Running it again replaces every array entry with a new instance, and the old controls
    ''' keep their handlers but are no longer held by the arrays.
    ''' </summary>
    Public Sub CreateControls()

        ' The same handler is attached to the matching control of every lane, so a handler can
        ' tell which lane fired only through its sender.
        For i As Integer = 0 To 31
            WaveBackdropControl(i) = New Border

            WaveBackdropHighlightControl(i) = New Border

            WaveLabelControl(i) = New Label
            WaveLabelControl(i).ToolTip = "Click to configure wave line"
            ' The label takes down, move and up separately instead of a single click event, so a
            ' press can be told apart from a drag before the release is handled.
            AddHandler WaveLabelControl(i).MouseDown, AddressOf LabelDown
            AddHandler WaveLabelControl(i).MouseMove, AddressOf LabelMove
            AddHandler WaveLabelControl(i).MouseUp, AddressOf LabelClick

            WaveNameControl(i) = New TextBox
            AddHandler WaveNameControl(i).TextChanged, AddressOf NameBox_Changed
            WaveNameControl(i).ToolTip = "Click to edit wave name"

            WaveTriggerControl(i) = New Button
            AddHandler WaveTriggerControl(i).Click, AddressOf TriggerClick
            WaveTriggerControl(i).ToolTip = "Toggle trigger setting"

            WaveSearchLeftControl(i) = New Button
            AddHandler WaveSearchLeftControl(i).Click, AddressOf SearchLeftClick
            WaveSearchLeftControl(i).ToolTip = "Search Left"

            WaveSearchRightControl(i) = New Button
            AddHandler WaveSearchRightControl(i).Click, AddressOf SearchRightClick
            WaveSearchRightControl(i).ToolTip = "Search Right"
            WaveSearchToolTip(i) = ""

            ' A Canvas gives the lane absolute positioning for its images and also receives mouse
            ' input and wheel input over the graph area.
            WaveGraphControl(i) = New Canvas
            AddHandler WaveGraphControl(i).MouseDown, AddressOf GraphMouseDown
            AddHandler WaveGraphControl(i).MouseMove, AddressOf GraphMouseMove
            AddHandler WaveGraphControl(i).MouseUp, AddressOf GraphMouseUp
            AddHandler WaveGraphControl(i).MouseWheel, AddressOf GraphMouseWheel
            ' The lane's persisted and scrolled snapshots, shown inside WaveGraphControl.
            WavelineImage(i) = New System.Windows.Controls.Image
            WavelineScrollImage(i) = New System.Windows.Controls.Image
            WaveAddControl(i) = New Label
            AddHandler WaveAddControl(i).MouseDown, AddressOf AddClick
            WaveAddControl(i).ToolTip = "Insert wave line below"

            WaveDeleteControl(i) = New Label
            AddHandler WaveDeleteControl(i).MouseDown, AddressOf DeleteClick
            WaveDeleteControl(i).ToolTip = "Delete this wave line"

            ' Every lane gets all six knobs, for both channels and for spectrum, regardless of
            ' what the lane will show, so each slot is populated once here.
            WaveVoltsPerDivCH1Knob(i) = New ZennoFen.Knob_VDivCH1
            AddHandler WaveVoltsPerDivCH1Knob(i).ValueChanged, AddressOf Knob_CH1VoltsPerDivScroll_ValueChanged

            WaveVoltsPerDivCH2Knob(i) = New ZennoFen.Knob_VDivCH2
            AddHandler WaveVoltsPerDivCH2Knob(i).ValueChanged, AddressOf Knob_CH2VoltsPerDivScroll_ValueChanged

            WaveOffsetCH1Knob(i) = New ZennoFen.Knob_OffsetCH1
            AddHandler WaveOffsetCH1Knob(i).ValueChanged, AddressOf Knob_CH1OffsetScroll_ValueChanged

            WaveOffsetCH2Knob(i) = New ZennoFen.Knob_OffsetCH2
            AddHandler WaveOffsetCH2Knob(i).ValueChanged, AddressOf Knob_CH2OffsetScroll_ValueChanged

            WaveScaleSpectrumKnob(i) = New ZennoFen.Knob_ScaleSpectrum
            AddHandler WaveScaleSpectrumKnob(i).ValueChanged, AddressOf WaveScaleSpectrumKnob_ValueChanged

            WaveOffsetSpectrumKnob(i) = New ZennoFen.Knob_OffsetSpectrum
            AddHandler WaveOffsetSpectrumKnob(i).ValueChanged, AddressOf WaveOffsetSpectrumKnob_ValueChanged

            WaveSpectrumAuto(i) = New Button
            AddHandler WaveSpectrumAuto(i).Click, AddressOf SpectrumAuto_Click

            WaveSpectrumAverage(i) = New Button
            AddHandler WaveSpectrumAverage(i).Click, AddressOf SpectrumAverage_Click

            WaveSpectrumPeak(i) = New Button
            AddHandler WaveSpectrumPeak(i).Click, AddressOf SpectrumPeak_Click

            WaveSpectrumNormal(i) = New Button
            AddHandler WaveSpectrumNormal(i).Click, AddressOf SpectrumNormal_Click

            WaveSpectrumdB(i) = New Button
            AddHandler WaveSpectrumdB(i).Click, AddressOf SpectrumdB_Click

            WaveSpectrumVolts(i) = New Button
            AddHandler WaveSpectrumVolts(i).Click, AddressOf SpectrumVolts_Click

            WaveAutoCH1(i) = New Button
            AddHandler WaveAutoCH1(i).Click, AddressOf AutoCH1_Click
            WaveAutoCH1(i).ToolTip = "Auto Set CH1"

            WaveAutoCH2(i) = New Button
            AddHandler WaveAutoCH2(i).Click, AddressOf AutoCH2_Click
            WaveAutoCH2(i).ToolTip = "Auto Set CH2"

            ' Sliders raise ValueChanged for programmatic changes as well as user drags, so
            ' setting Value in code also runs these handlers.
            WaveVoltsPerDivControl(i) = New Slider
            AddHandler WaveVoltsPerDivControl(i).ValueChanged, AddressOf VoltsPerDivScroll_ValueChanged
            WaveVoltsPerDivControl(i).ToolTip = "Changes the Volts Per Division"

            WaveVoltsOffsetControl(i) = New Slider
            AddHandler WaveVoltsOffsetControl(i).ValueChanged, AddressOf VoltsOffsetScroll_ValueChanged
            WaveVoltsOffsetControl(i).ToolTip = "Changes the Trigger Level"

        Next

        ' The range 0 To 100 fills all 101 slots of Marker, unlike the lane loop, which stops one
        ' short of its array bound.
        For i As Integer = 0 To 100
            Marker(i) = New Button
            ' A top margin of 10000 pushes each marker far below any visible lane, and Collapsed
            ' also removes it from layout, so unused markers neither show nor take space.
            Marker(i).Margin = New Thickness(WAVELINE_LEFT_MARGIN, 10000, 0, 0)
            Marker(i).Visibility = Visibility.Collapsed
            ' PreviewMouseDown is a tunneling event that reaches the handler before the Button
            ' runs its own mouse handling. A plain MouseDown would usually be marked handled by
            ' the Button and would not reach the handler.
            AddHandler Marker(i).PreviewMouseDown, AddressOf MarkerClick
            Marker(i).ToolTip = "Click to edit this marker"
        Next

        ' The flag is set only after both loops finish, so a True value means every lane slot from
        ' 0 to 31 and every marker holds a control.
        ControlsInitialized = True

    End Sub



End Module
