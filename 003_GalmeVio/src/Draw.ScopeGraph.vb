' Renders the analyser's display into WPF panels. It draws analogue scope traces from per-pixel
' low/high ADC arrays and line graphs of one named field taken from comma-separated packet
' strings. It also draws a strip showing where the visible window and the cursors sit within the
' whole capture, plus cursor lines and labels over each wave. Horizontal positions come from
' sample numbers scaled by the settings in SavedVariable, so TScale, TStartingSample and the
' cursor samples must be set before drawing. The trace and graph routines each build one frozen
' StreamGeometry and add it as a new Path to WaveGraphControl(Waveline).Children; nothing here
' removes earlier children. The overview and cursor routines go through the
' StartDrawing/FinishDrawing helpers, and module arrays such as ScopeMin, ScopeMax, GraphValue and
' GraphPixel stay filled after each call.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Math
Imports System.Windows.Media.Effects

Partial Module Draw

    ''' <summary>
    ''' Builds one channel's trace and adds it to wave panel Waveline. Odd Channel values take
    ''' channel 1's offset, volts per division and green; even values take channel 2's settings and
    ''' red. The sample data comes from A1L/A1H only when Channel is exactly 1, and from A2L/A2H
    ''' otherwise.
    ''' </summary>
    Public Sub DrawOScope(ByRef Waveline As Integer, ByRef Channel As Integer, tEffect As Effects.Effect)

        Dim x As Integer
        Dim DrawColor As Color

        Const NumberOfScreenMarkers As Integer = 8

        Dim bn As New StreamGeometry
        Dim bnContext As StreamGeometryContext = bn.Open

        ' Every PixelGivenADCCount call below is passed NumberOfDiv, so the vertical scale here
        ' always uses eight divisions, and the shared setting keeps that value after this call
        ' returns.
        SavedVariable.NumberOfDiv = NumberOfScreenMarkers

        Dim ScreenPointMaxA As Integer
        Dim ScreenPointMin As Integer

        Dim PrevScreenPointMaxA As Integer
        Dim PrevScreenPointMaxB As Integer
        Dim PrevScreenPointMax As Integer

        Dim PrevScreenPointMin As Integer

        Dim DoTimeScreen As Integer
        Dim TimeScreen As Integer

        Dim TriggerEdgeOK As Integer

        Dim WhatWhere As Double
        Dim WhereTrig2 As Double
        Dim WhatTrig2 As Single

        Dim myLine As Path
        Dim Trigger As Single

        Trigger = CSng(SavedVariable.TriggerSetting(Channel) / 10)

        ' And 1 tests only the lowest bit, so Channel 1, 3, … select the channel 1 position and
        ' Channel 0, 2, … select channel 2's.
        If (Channel And 1) <> 0 Then
            OffsetValue = CShort(SavedVariable.CH1LeftPosition)
        Else
            OffsetValue = CShort(SavedVariable.CH2LeftPosition)
        End If

        Dim ScopeVoltString As String
        If (Channel And 1) <> 0 Then
            ScopeVoltString = AnalogChannelValue(SavedVariable.ScopeVoltsPerDiv1, 1)
            DrawColor = Colors.Green
            SavedVariable.ScopeVoltsPerDiv = SavedVariable.ScopeVoltsPerDiv1
        Else
            ScopeVoltString = AnalogChannelValue(SavedVariable.ScopeVoltsPerDiv2, 2)
            SavedVariable.ScopeVoltsPerDiv = SavedVariable.ScopeVoltsPerDiv2
            DrawColor = Colors.Red
        End If

        Dim myStrokeBrush As SolidColorBrush = New SolidColorBrush(DrawColor)

        Dim WavePen = New Pen(myStrokeBrush, WAVE_DRAW_WIDTH)
        WavePen.EndLineCap = PenLineCap.Square
        WavePen.LineJoin = PenLineJoin.Round
        WavePen.StartLineCap = PenLineCap.Square
        WavePen.DashStyle = DashStyles.Solid
        WavePen.Freeze()

        Dim PixelsPerTrigger As Int64
        Dim i As Integer

        PixelsPerTrigger = SavedVariable.TTrigger

        If SavedVariable.TriggerUsed = 0 Then
            TriggerEdgeOK = 0
        Else
            If SavedVariable.TriggerUsed = 3 Then
                TriggerEdgeOK = 1
            Else
                TriggerEdgeOK = 2
            End If
        End If

        ' x picks the slot in ScopeMinStore/ScopeMaxStore; any Channel other than 1 or 2 leaves it
        ' at 0.
        If Channel = 1 Then
            x = 1
        End If
        If Channel = 2 Then
            x = 2
        End If
        Dim Count As Integer
        ' The upper bound is inclusive, so ActualWidth + 1 entries (0 to width) are copied. The
        ' searches below can read index width, so every array involved must hold at least that
        ' many entries.
        For i = 0 To CInt(Form1.PaintGrid.ActualWidth)
            If Channel = 1 Then
                ScopeMin(i) = A1L(i)
                ScopeMax(i) = A1H(i)
                ScopeMinStore(x, i) = A1L(i)
                ScopeMaxStore(x, i) = A1H(i)
            Else
                ScopeMin(i) = A2L(i)
                ScopeMax(i) = A2H(i)
                ScopeMinStore(x, i) = A2L(i)
                ScopeMaxStore(x, i) = A2H(i)
            End If
        Next i

        If SavedVariable.TriggerSetting(Channel) = 3 Then
            TriggerEdgeOK = 0
        Else
            TriggerEdgeOK = 1
        End If

        Dim CountTime As Integer

        Dim StartSearch As Integer
        Dim EndSearch As Integer
        TimeScreen = 0
        DoTimeScreen = 1024

        Dim DoTrig As Int64
        DoTrig = SavedVariable.TStartingSample


        ' A zero in ScopeMin marks a column with no sample, and the search starts at column 1. If
        ' every column is zero, StartSearch ends equal to the width and EndSearch ends at 0. The
        ' drawing loop then runs no iterations, leaving only the starting moves in the geometry.
        For StartSearch = 1 To CInt(Form1.PaintGrid.ActualWidth - 1) ' Search for first sample in screen that''s not off screen

            If ScopeMin(StartSearch) <> 0 Then
                Exit For
            End If

        Next StartSearch

        For EndSearch = CInt(Form1.PaintGrid.ActualWidth - 1) To 1 Step -1 ' Search for last sample in screen that''s not off screen

            If ScopeMin(EndSearch) <> 0 Then
                Exit For
            End If

        Next EndSearch

        WhatTrig2 = ScopeMax(StartSearch) ' start searching from first ON-SCREEN sample

        ' Counts are clamped to 0..1023 before the And &H3FF mask, so 1500 becomes 1023 rather
        ' than wrapping to 476 (1500 And 1023). The same clamp-then-mask pattern is used for every
        ' conversion in this routine.
        If WhatTrig2 > 1023 Then
            WhatTrig2 = 1023
        End If
        If WhatTrig2 < 0 Then
            WhatTrig2 = 0
        End If
        PrevScreenPointMaxA = PixelGivenADCCount(CLng(WhatTrig2) And &H3FF, Channel, CShort(WaveGraphControl(Waveline).ActualHeight), SavedVariable.NumberOfDiv, True)

        WhatTrig2 = ScopeMin(StartSearch) ' start searching from first ON-SCREEN sample

        If WhatTrig2 > 1023 Then
            WhatTrig2 = 1023
        End If
        If WhatTrig2 < 0 Then
            WhatTrig2 = 0
        End If
        PrevScreenPointMin = PixelGivenADCCount(CLng(WhatTrig2) And &H3FF, Channel, CShort(WaveGraphControl(Waveline).ActualHeight), SavedVariable.NumberOfDiv, True)

        ' The figure is neither filled nor closed, so it stays an open polyline starting at x 0 at
        ' the first sample's high value.
        bnContext.BeginFigure(New Point(0, PrevScreenPointMaxA), False, False) 'start drawing with first maxA value

        PrevScreenPointMax = PrevScreenPointMaxA

        WhereTrig2 = 1
        WhereTrig2 = StartSearch + CountTime

        ScreenPointMin = PixelGivenADCCount(ScopeMin(StartSearch) And 1023, Channel, CShort(WaveGraphControl(Waveline).ActualHeight), SavedVariable.NumberOfDiv, True)

        PrevScreenPointMaxB = ScreenPointMin

        OldX = CShort(StartSearch)

        WhatTrig2 = ScopeMin(StartSearch)   ' start searching from first ON-SCREEN sample

        If WhatTrig2 > 1023 Then
            WhatTrig2 = 1023
        End If
        If WhatTrig2 < 0 Then
            WhatTrig2 = 0
        End If
        PrevScreenPointMax = PixelGivenADCCount(CLng(WhatTrig2) And &H3FF, Channel, CShort(WaveGraphControl(Waveline).ActualHeight), SavedVariable.NumberOfDiv, True)
        ' isStroked is False here, so the pen only moves to the first on-screen column, and
        ' nothing is drawn across the empty columns to its left.
        bnContext.LineTo(New Point(OldX, PrevScreenPointMax), False, True) 'draw line from x1 to x2

        ' One pass per pixel column; the Double loop variable is used directly as the x
        ' coordinate, and both the low and high counts are converted to y for each column.
        For WhereTrig As Double = StartSearch To EndSearch
            If WhereTrig >= 0 Then
                WhatTrig2 = ScopeMin(CInt(WhereTrig))  'search for MINIMUM ADC value within time range on other side of screen
                If WhatTrig2 > 1023 Then
                    WhatTrig2 = 1023
                End If
                If WhatTrig2 < 0 Then
                    WhatTrig2 = 0
                End If
                ScreenPointMin = PixelGivenADCCount(CLng(WhatTrig2) And &H3FF, Channel, CShort(WaveGraphControl(Waveline).ActualHeight), SavedVariable.NumberOfDiv, True)

                WhatTrig2 = ScopeMax(CInt(WhereTrig)) 'search for MAXIMUM ADC value within time range on other side of screen
                If WhatTrig2 > 1023 Then
                    WhatTrig2 = 1023
                End If
                If WhatTrig2 < 0 Then
                    WhatTrig2 = 0
                End If
                ScreenPointMaxA = PixelGivenADCCount(CLng(WhatTrig2) And &H3FF, Channel, CShort(WaveGraphControl(Waveline).ActualHeight), SavedVariable.NumberOfDiv, True)
            End If
            '
            If ScreenPointMin < 0 Then
                Count = 123
            End If
            ' Results are kept between 1 and height − 1. For a 200-pixel panel, a y of 250 becomes
            ' 199 and −5 becomes 1; a value exactly equal to the height passes unchanged.
            If ScreenPointMin > WaveGraphControl(Waveline).ActualHeight Then
                ScreenPointMin = CInt(WaveGraphControl(Waveline).ActualHeight - 1)
            End If
            If ScreenPointMaxA < 1 Then
                ScreenPointMaxA = 1
            End If
            If ScreenPointMaxA > WaveGraphControl(Waveline).ActualHeight Then
                ScreenPointMaxA = CInt(WaveGraphControl(Waveline).ActualHeight - 1)
            End If
            If ScreenPointMin < 1 Then
                ScreenPointMin = 1
            End If


            ' TScale is samples per pixel (UpdateOverview computes samples on screen as width ×
            ' TScale), so below 1 each column holds at most one sample and only the low value is
            ' plotted.
            If SavedVariable.TScale < 1 Then 'ie zoomed in so we can display individual samples
                If WhereTrig >= 0 Then
                    ' 1024 is one above the 10-bit range. This tests the raw ScopeMin entry, not
                    ' the clamped one, and a column holding it adds no point at all.
                    If ScopeMin(CInt(WhereTrig)) <> &H400% Then   ' avoid undefined value

                        ' In vector mode each sample is joined to the previous drawn point, so a
                        ' skipped column is bridged by a straight segment.
                        If Form1.VectorsMenu.IsChecked Then 'See if we have to draw vectors (dot to dot) or raster sampled
                            bnContext.LineTo(New Point(WhereTrig, ScreenPointMin), True, True) 'draw line from x1 to x2
                            OldX = CShort(WhereTrig)
                            PrevScreenPointMax = ScreenPointMin

                        Else
                            ' In raster mode the pen moves unstroked to the sample and then draws
                            ' a horizontal stub WAVE_DRAW_WIDTH long, so samples appear as
                            ' separate dashes and skipped columns stay blank.
                            bnContext.LineTo(New Point(WhereTrig, ScreenPointMin), False, True) 'draw line from x1 to x2
                            bnContext.LineTo(New Point(WhereTrig + WAVE_DRAW_WIDTH, ScreenPointMin), True, True) 'draw line from x1 to x2
                            OldX = CShort(WhereTrig)
                            PrevScreenPointMax = ScreenPointMin
                        End If
                    End If
                End If


            Else
                ' Zoomed out, each column appends a stroked segment to its low y and then to its
                ' high y, covering the column's full span; the next column then connects from this
                ' column's high y. All three branches append these same two segments and differ
                ' only in what they store in PrevScreenPointMax.
                If ScreenPointMin > PrevScreenPointMaxA Then
                    bnContext.LineTo(New Point(WhereTrig, ScreenPointMin), True, True) 'draw line from x1 to x2
                    bnContext.LineTo(New Point(WhereTrig, ScreenPointMaxA), True, True) 'draw line from x1 to x2
                    OldX = CShort(WhereTrig)
                    PrevScreenPointMax = ScreenPointMaxA
                Else
                    If ScreenPointMaxA > PrevScreenPointMin Then
                        bnContext.LineTo(New Point(WhereTrig, ScreenPointMin), True, True) 'draw line from x1 to x2
                        bnContext.LineTo(New Point(WhereTrig, ScreenPointMaxA), True, True) 'draw line from x1 to x2
                        OldX = CShort(WhereTrig)
                        PrevScreenPointMax = ScreenPointMin
                        ' to stop flutter when signal spans considerable dy over a few points
                        ' so stop switching between min and max
                    Else
                        bnContext.LineTo(New Point(WhereTrig, ScreenPointMin), True, True) 'draw line from x1 to x2
                        bnContext.LineTo(New Point(WhereTrig, ScreenPointMaxA), True, True) 'draw line from x1 to x2
                        OldX = CShort(WhereTrig)
                        PrevScreenPointMax = ScreenPointMin
                    End If
                End If
            End If
            '
            PrevScreenPointMaxA = ScreenPointMaxA
            ' These carry the current column's y values into the next column's comparisons.
            PrevScreenPointMin = ScreenPointMin

        Next WhereTrig


        ' The context must be closed before the geometry is frozen or assigned to a Path; freezing
        ' makes it read-only.
        bnContext.Close()

        bn.Freeze()

        myLine = New Path
        myLine.Stroke = myStrokeBrush
        myLine.StrokeThickness = WAVE_DRAW_WIDTH
        myLine.SnapsToDevicePixels = True
        myLine.StrokeLineJoin = PenLineJoin.Miter
        myLine.StrokeEndLineCap = PenLineCap.Square
        myLine.StrokeStartLineCap = PenLineCap.Square
        myLine.Data = bn
        ' The caller's effect is applied to this trace only and may be Nothing.
        myLine.Effect = tEffect

        WaveGraphControl(Waveline).SnapsToDevicePixels = True

        ' Each call adds another Path to the panel.
        WaveGraphControl(Waveline).Children.Add(myLine)

    End Sub
    ''' <summary>
    ''' Plots, on panel Waveline, the values of field GraphFieldName found in packets whose protocol
    ''' matches GraphProtocolName. It stores one value per pixel column and scales the line to the
    ''' panel height between the smallest and largest value on screen.
    ''' </summary>
    Public Sub DrawGraph(ByRef Waveline As Integer)

        Dim myStrokeBrush As SolidColorBrush


        Const ZERO_TEXT_OFFSET As Integer = 4 ' draw letter a little higher

        Dim tNumberOfDivisions As Integer
        Dim MaxValueString As String
        Dim MinValueString As String
        Dim ZeroValueString As String
        Dim LineDash As Integer

        Dim NameLength As Integer

        Dim GraphZero As Double 'Bottom of graph, where zero length
        Dim GraphPixelPerDivision As Double
        Dim GraphMaxValue As Double 'Top of graph
        Dim GraphMinValue As Double 'bottom of graph

        Dim GraphInitialValue As Double


        Dim LookingForFirstTime As Boolean 'used to determine if we are looking for the first pixel to display

        Dim PacketSplit() As String 'array to hold string of one packet split into its parts
        Dim NumberOfFields As Integer ' 2 for packet number,time, plus 2 for bus, function, plus 2 for any data
        Dim SelectedField As Integer

        Dim i As Integer
        Dim PacketNumber As Integer
        Dim SearchField As Integer

        Dim CurrentTestSample As Int64
        Dim Count As Integer
        Dim NewPacketY As Integer
        Dim TextToDisplay As String
        Dim StartSearch As Integer
        Dim LastTime As Int64
        Dim EndSearch As Integer
        Dim FieldContains As Integer

        Dim NewValue As Single

        Dim gn As New StreamGeometry
        Dim gnContext As StreamGeometryContext = gn.Open 'needed to draw in geometry


        ' The stroke colour is derived from the field name by CalcUniqueColor.
        myStrokeBrush = CalcUniqueColor(SavedVariable.GraphFieldName(Waveline))

        gnContext.BeginFigure(New Point(0, 0), False, False)

        ' The figure starts at the corner with a zero-length unstroked move, so the first real
        ' point can also be reached unstroked and nothing is drawn from (0,0).
        gnContext.LineTo(New Point(0, 0), False, True)

        'First blank all the data for this field
        GraphInitialValue = -1000000000000.0# 'make sure we are higher than any possible pixel value

        ' The sentinel marks columns with no value; all 4096 columns are reset whatever the panel
        ' width.
        For i = 0 To 4095
            GraphValue(Waveline, i) = GraphInitialValue
        Next i


        LastTime = 0
        For PacketNumber = 0 To TotalNumberOfPackets - 1
            ' After splitting, field 0 is the protocol name and field 1 the sample time; from
            ' index 2 the fields alternate name, value. Name comparisons ignore case.
            PacketSplit = PacketStrings(PacketNumber).Split(New Char() {CChar(",")})

            'Split up the line, so we can put info in the correct fields, ONLY if packet is the correct BusName

            If PacketSplit(0).ToUpper = SavedVariable.GraphProtocolName(Waveline).ToUpper Then

                ' Val reads leading numeric text and yields 0 when there is none; 3 is added
                ' before the time is mapped to a pixel.
                CurrentTestSample = CLng(Val(PacketSplit(1)) + 3)

                ' LastTime holds the first sample of the column after the last one filled. Later
                ' packets that still map to an already filled column are therefore skipped, and
                ' the first value in each column is kept. For instance, if a packet fills column
                ' 10 and SampleGivenPixel(11) is 550, a packet at 530 is ignored.
                If CurrentTestSample >= LastTime Then
                    SelectedField = PixelGivenSample(CurrentTestSample) 'Calculate pixel given start time

                    ' The whole scan stops at the first packet past the right edge, so packets
                    ' after it in PacketStrings are never examined.
                    If SelectedField >= Form1.PaintGrid.ActualWidth Then 'if pixel off right of screen then just exit, we are all done
                        Exit For
                    End If

                    ' Packets left of the screen produce negative pixels and are skipped, but
                    ' scanning continues.
                    If SelectedField >= 0 And SelectedField < Form1.PaintGrid.ActualWidth Then 'only draw if instring on screen

                        For SearchField = 2 To PacketSplit.Count - 1 Step 2 ' search for field name
                            If PacketSplit(SearchField).ToUpper = SavedVariable.GraphFieldName(Waveline).ToUpper Then ' I.e. if searching for a "data", reject if we are looking for a "channel"
                                ' When ASCII is 16 the value is read as hex: "1F" becomes
                                ' Val("&H01F") = 31. Otherwise it is read as decimal.
                                If SavedVariable.ASCII(Waveline) = 16 Then
                                    NewValue = CSng(Val("&H0" & PacketSplit(SearchField + 1)))
                                Else
                                    NewValue = CSng(Val(PacketSplit(SearchField + 1)))
                                End If
                                GraphValue(Waveline, SelectedField) = NewValue
                                'Now see if we have to advance anything
                                i = SelectedField + 1 ' see if we have to overwrite current pixel
                                ' i is reused from the reset loop as the next column, whose
                                ' starting sample becomes the new LastTime.
                                LastTime = CLng(SampleGivenPixel(i))
                            End If
                        Next SearchField
                    End If
                End If
            End If
        Next PacketNumber


        'now find maximum and minimum of data

        GraphMinValue = 1000000000.0#
        ' Only visible columns holding a real value take part; sentinel columns are excluded.
        GraphMaxValue = -1000000000.0# 'make sure we get one
        For SelectedField = 0 To CInt(Form1.PaintGrid.ActualWidth - 1)
            If GraphValue(Waveline, SelectedField) <> GraphInitialValue Then 'ie valid value
                If GraphValue(Waveline, SelectedField) > GraphMaxValue Then
                    GraphMaxValue = GraphValue(Waveline, SelectedField)
                End If
                If GraphValue(Waveline, SelectedField) < GraphMinValue Then
                    GraphMinValue = GraphValue(Waveline, SelectedField)
                End If
            End If
        Next SelectedField

        'Put in some delta
        GraphMaxValue = GraphMaxValue + 1
        ' Widening the range by 1 on each side keeps the divisor nonzero when all values match:
        ' values all 7 give a range of 6..8 and a divisor of 2. With no valid column, max stays
        ' below min, but then no point is plotted, so the division is never reached.
        GraphMinValue = GraphMinValue - 1


        'OK now we write it all to the screen

        tNumberOfDivisions = 4 ' force 4 graph divisions - hex graph just looks messy

        GraphZero = WaveGraphControl(Waveline).ActualHeight

        Dim NewPos As Single
        Dim LineDone As Boolean

        LookingForFirstTime = True
        For SelectedField = 0 To CInt(Form1.PaintGrid.ActualWidth - 1)
            If GraphValue(Waveline, SelectedField) <> GraphInitialValue Then 'ie valid value
                ' Maps min to GraphZero − 4 and max to 4, with tNumberOfDivisions acting as a
                ' 4-pixel inset. For a height of 100 and data from 10 to 20, min is 9 and max is
                ' 21, so 15 gives 6 × (−92) / 12 + 96 = 50.
                NewPos = CSng((GraphValue(Waveline, SelectedField) - GraphMinValue) * (tNumberOfDivisions - (GraphZero - tNumberOfDivisions)) / (GraphMaxValue - GraphMinValue) + (GraphZero - tNumberOfDivisions))
                GraphPixel(Waveline, SelectedField) = CInt(NewPos)
                ' The first valid column is reached by an unstroked move and later ones by stroked
                ' lines, so columns without a value are bridged by a straight line between their
                ' neighbours.
                If LookingForFirstTime = True Then
                    gnContext.LineTo(New Point(SelectedField, NewPos), False, True) 'draw line from x1 to x2
                    LookingForFirstTime = False
                Else
                    gnContext.LineTo(New Point(SelectedField, NewPos), True, True) 'draw line from x1 to x2
                End If
            End If
        Next SelectedField


        gnContext.Close()

        gn.Freeze()

        Dim myLine As Path
        myLine = New Path
        myLine.Stroke = myStrokeBrush
        myLine.StrokeThickness = WAVE_DRAW_WIDTH
        myLine.SnapsToDevicePixels = True
        myLine.StrokeLineJoin = PenLineJoin.Miter
        myLine.StrokeEndLineCap = PenLineCap.Square
        myLine.StrokeStartLineCap = PenLineCap.Square
        myLine.Data = gn
        ' Hit testing is off, so mouse input passes through the graph to whatever lies beneath it.
        myLine.IsHitTestVisible = False

        WaveGraphControl(Waveline).SnapsToDevicePixels = True

        WaveGraphControl(Waveline).Children.Add(myLine)

    End Sub
    ''' <summary>
    ''' Draws the overview strip: a grey rectangle marking the part of the capture shown on the main
    ''' screen, plus vertical lines for the trigger and both cursors. Each item's x is its sample
    ''' divided by ActualNumberOfSamples, times the strip width.
    ''' </summary>
    Public Sub UpdateOverview()
        ' Update the overview window

        If SavedVariable.ActualNumberOfSamples = 0 Then Exit Sub

        ' The early exit above keeps every division by ActualNumberOfSamples below from dividing
        ' by zero.
        StartDrawing()

        Dim Position As Single

        Dim SamplesInScreen As Double
        Dim RectangleWindow As Double
        Dim RectangleXPosition As Double
        Dim OCursorPosition As Double
        Dim XCursorPosition As Double
        Dim TriggerPosition As Double

        ' Example: 10000 samples, a 500-pixel strip, an 800-pixel screen with TScale 5 and
        ' TStartingSample 2000 give 4000 samples on screen. The rectangle then starts at x 100 and
        ' is 200 pixels wide.
        SamplesInScreen = Form1.PaintGrid.ActualWidth * SavedVariable.TScale
        RectangleXPosition = SavedVariable.TStartingSample / SavedVariable.ActualNumberOfSamples * (Form1.Overview.ActualWidth)
        RectangleWindow = SamplesInScreen / SavedVariable.ActualNumberOfSamples * Form1.Overview.ActualWidth

        TriggerPosition = SavedVariable.TTrigger / SavedVariable.ActualNumberOfSamples * (Form1.Overview.ActualWidth)
        OCursorPosition = SavedVariable.TOCursor / SavedVariable.ActualNumberOfSamples * (Form1.Overview.ActualWidth)
        XCursorPosition = SavedVariable.TXCursor / SavedVariable.ActualNumberOfSamples * (Form1.Overview.ActualWidth)
        SetBrushes(Brushes.Gray, Brushes.Gray, 1)
        ' The rectangle is given by two corners, left/top and right/bottom, spanning the strip's
        ' full height.
        DrawRectangle(CSng(RectangleXPosition), 0.0, CSng(RectangleXPosition + RectangleWindow), CSng(Form1.Overview.ActualHeight))

        ' These are one third and two thirds of the strip height less 5, used as the lengths of
        ' the shorter overlay lines below.
        Position = CSng((Form1.Overview.ActualHeight - 5) / 3)
        Dim Position2 As Single
        Position2 = CSng((Form1.Overview.ActualHeight - 5) * 2 / 3)

        ' Each SetBrushes call sets the colour and width for the DrawLine that follows; trigger, O
        ' and X lines are first drawn full height.
        SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), CursorWidth)
        DrawLine(CSng(TriggerPosition), 0.0, CSng(TriggerPosition), CSng(Form1.Overview.ActualHeight))
        SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), CursorWidth)
        DrawLine(CSng(OCursorPosition), 0.0, CSng(OCursorPosition), CSng(Form1.Overview.ActualHeight))
        SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor)), CursorWidth)
        DrawLine(CSng(XCursorPosition), 0.0, CSng(XCursorPosition), CSng(Form1.Overview.ActualHeight))

        ' The O cursor and then the trigger are drawn again from the top down to two thirds and
        ' one third, so where lines overlap the upper part shows these colours over the X cursor.
        SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), CursorWidth)
        DrawLine(CSng(OCursorPosition), 0.0, CSng(OCursorPosition), Position2)
        SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), CursorWidth)
        DrawLine(CSng(TriggerPosition), 0.0, CSng(TriggerPosition), Position)


        ' Everything drawn since StartDrawing is handed to the overview's children.
        FinishDrawing(Form1.Overview.Children, 0.7, Nothing)
    End Sub
    ''' <summary>
    ''' Draws the cursor labels on the X window, then the cursor lines on every wave panel that is
    ''' in use.
    ''' </summary>
    Public Sub DrawCursors()
        'Draws the cursors on the overview and screen windows


        Dim Position As Integer
        Dim TextColour As SolidColorBrush

        Dim ScreenText As DropShadowEffect

        StartDrawing()

        DrawText("Cursors", 5, 0, 12, Brushes.Black, FontWeights.Bold)

        ' Labels are shifted left of their line, 8 pixels for the two-character cursor labels and
        ' 3 for "T". Only the right edge is tested, so labels left of the screen are still drawn.
        ' TOCursor is labelled X2 and TXCursor X1.
        Position = PixelGivenSample(SavedVariable.TOCursor) - 8
        If Position < Form1.PaintGrid.ActualWidth Then
            DrawText("X2", Position, 0, 12, New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), FontWeights.Bold)
        End If
        Position = PixelGivenSample(SavedVariable.TXCursor) - 8
        If Position < Form1.PaintGrid.ActualWidth Then
            DrawText("X1", Position, 0, 12, New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor)), FontWeights.Bold)
        End If
        Position = PixelGivenSample(SavedVariable.TTrigger) - 3

        If Position < Form1.PaintGrid.ActualWidth Then
            DrawText("T", Position, 0, 12, New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), FontWeights.Bold)
        End If

        ' A zero-depth white blur gives the label text a halo rather than an offset shadow.
        ScreenText = New DropShadowEffect
        ScreenText.ShadowDepth = 0
        ScreenText.BlurRadius = 4
        ScreenText.Color = Colors.White
        ScreenText.Freeze()

        FinishDrawing(Form1.XWindow.Children, 1, ScreenText)

        ScreenText = Nothing

        Dim Wave As Integer
        ' Covers wave slots 0 to 31; slots not in use, or with BusType 100, get no cursor lines.
        For Wave = 0 To 31
            If SavedVariable.WaveInUse(Wave) = False Then Continue For
            If SavedVariable.BusType(Wave) <> 100 Then
                DrawCursorsWave(Wave)
            End If

        Next Wave


    End Sub
    ''' <summary>
    ''' Draws vertical cursor lines over one wave panel; each line is a coloured line at CursorWidth
    ''' overlaid with a 1-pixel white dotted line.
    ''' </summary>
    Public Sub DrawCursorsWave(ByVal Wave As Integer)
        'Draws the cursors on the overview and screen windows

        Dim dWave As Integer

        Dim Position As Double

        Dim OCursorPen As Pen
        Dim XCursorPen As Pen
        Dim TriggerPen As Pen
        Dim CurrentCursorPen As Pen

        dWave = Wave

        ' DrawCursors already filters on WaveInUse, but this check keeps direct callers from
        ' drawing on an unused panel.
        If SavedVariable.WaveInUse(dWave) = False Then Exit Sub

        StartDrawingWave(dWave)

        Const DOTTED_LINE_SIZE As Double = 10
        Const DASHED_LINE_SIZE As Double = 20

        ' XCursorsOn governs the O cursor, X cursor and trigger lines together.
        If SavedVariable.XCursorsOn Then
            Position = PixelGivenSample(SavedVariable.TOCursor)
            ' The test is strict, so a cursor exactly at pixel 0 or at the right edge is not
            ' drawn.
            If (Position > 0) And (Position < Form1.PaintGrid.ActualWidth) Then
                SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor)), CursorWidth)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
                ' The dotted white line is drawn over the coloured one with 0.5 passed as the last
                ' argument, so the cursor stays visible on dark and light traces.
                SetBrushesDashOpacity(Brushes.White, Brushes.White, 1, DashStyles.Dot, 0.5)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
            End If
            Position = PixelGivenSample(SavedVariable.TXCursor)
            If (Position > 0) And (Position < Form1.PaintGrid.ActualWidth) Then
                SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor)), CursorWidth)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
                SetBrushesDashOpacity(Brushes.White, Brushes.White, 1, DashStyles.Dot, 0.5)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
            End If
            Position = PixelGivenSample(SavedVariable.TTrigger)
            If (Position > 0) And (Position < Form1.PaintGrid.ActualWidth) Then
                SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor)), CursorWidth)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
                SetBrushesDashOpacity(Brushes.White, Brushes.White, 1, DashStyles.Dot, 0.5)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))

            End If
        End If


        ' The current cursor is drawn whenever CurrentCursorOn is set, independent of XCursorsOn.
        If CurrentCursorOn Then
            Position = PixelGivenSample(CurrentCursor)
            If (Position > 0) And (Position < Form1.PaintGrid.ActualWidth) Then
                SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.CurrentCursorColor)), New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.CurrentCursorColor)), CursorWidth)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
                SetBrushesDashOpacity(Brushes.White, Brushes.White, 1, DashStyles.Dot, 0.5)
                DrawLineWave(dWave, CInt(Position), 0, CInt(Position), CInt(WaveGraphControl(dWave).ActualHeight))
            End If
        End If


        FinishDrawingWaveLeave(dWave, 1, Nothing)
    End Sub
    ''' <summary>
    ''' Returns whether a signal number can be captured at the current sample rate. At 200000000
    ''' only signals up to 7 qualify, at 300000000 and 400000000 only up to 5, and every other rate
    ''' allows any number, negatives included.
    ''' </summary>
    Public Function isSignalPossible(ByVal SignalNumber As Integer) As Boolean
        Select Case GetSampleRate(SavedVariable.Rate_Renamed)
            Case 200000000
                If SignalNumber <= 7 Then
                    isSignalPossible = True
                Else
                    isSignalPossible = False
                End If
            Case 300000000
                If SignalNumber <= 5 Then
                    isSignalPossible = True
                Else
                    isSignalPossible = False
                End If
            Case 400000000
                If SignalNumber <= 5 Then
                    isSignalPossible = True
                Else
                    isSignalPossible = False
                End If
            Case Else
                isSignalPossible = True
        End Select

    End Function

End Module
