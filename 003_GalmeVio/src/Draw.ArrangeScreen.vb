' Rebuilds the WPF window's layout from the saved settings each time it is called. It first shows
' or collapses the feature menus according to ThouShaltNotStealOrAreDamnedToHellSweetDreams, sizes
' the outer grid rows and columns, and sizes the sticky-note canvas. It then clears WaveGrid and
' PaintGrid and re-adds a reused set of per-slot controls for every slot with WaveInUse set,
' stacked in WaveOrder sequence with heights taken from the WavelineHeight multipliers. Last, it
' sets the timeline widths and slider brushes, the menu check states from SavedVariable and
' SavedConfig, and the capture labels. Arranging is True while it runs, and the routine returns
' before touching the grids until ControlsInitialized is True.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Math
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Forms.Integration
Imports Microsoft.VisualBasic.PowerPacks


Partial Module Draw

    'allows changes to the sizing of the whole screen
    Sub ArrangeScreen()
        LogTime("ArrangeScreenStart")
        ' Arranging is cleared in two places: on the early return when ControlsInitialized is
        ' False, and at the very end. The jump to Timeline when no row is in use also reaches that
        ' end, so both normal paths leave the flag False.
        Arranging = True

        Dim Spacing As Single
        Dim LineTop As Single
        ' Kept for use inside the row loop. The search buttons, the type 100 trigger button and
        ' the trigger level slider are only placed when this is True.
        Dim CheckLicense As Boolean
        Dim br As System.Windows.Media.LinearGradientBrush

        ' The check's result picks between two mirror lists of the same items. True makes the
        ' navigation buttons, separators and feature menus Visible; False collapses them.
        ' Collapsed, unlike Hidden, gives up layout space, so the toolbar and menus close up
        ' around the missing items.
        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() = True Then
            LogTime("CheckLicenseTrue")
            CheckLicense = True
            Form1.NavigateButtons.Visibility = Windows.Visibility.Visible
            Form1.Separator1.Visibility = Windows.Visibility.Visible
            Form1.Separator2.Visibility = Windows.Visibility.Visible
            Form1.Separator3.Visibility = Windows.Visibility.Visible
            Form1.AnnotationMenu.Visibility = Windows.Visibility.Visible
            Form1.Command24.Visibility = Windows.Visibility.Visible
            Form1.ImportMenu.Visibility = Windows.Visibility.Visible

            Form1.AddSmartMarkerMenu.Visibility = Windows.Visibility.Visible
            Form1.AddSampleMarker.Visibility = Windows.Visibility.Visible
            Form1.AddStickyNoteMenu.Visibility = Windows.Visibility.Visible
            Form1.DeleteStickyNoteMenu.Visibility = Windows.Visibility.Visible
            Form1.AnalogColorWhiteMenu.Visibility = Windows.Visibility.Visible
            Form1.AnalogColorBlackMenu.Visibility = Windows.Visibility.Visible
            Form1.AnalogGridlinesMenu.Visibility = Windows.Visibility.Visible
            Form1.DigitalGridlinesMenu.Visibility = Windows.Visibility.Visible
            Form1.ShowMarkerMenu.Visibility = Windows.Visibility.Visible
            Form1.DeleteMarkerMenu.Visibility = Windows.Visibility.Visible
            Form1.SaveBetweenCursorsMenu.Visibility = Windows.Visibility.Visible
            Form1.RelativeMenu.Visibility = Windows.Visibility.Visible
            Form1.AbsoluteMenu.Visibility = Windows.Visibility.Visible
            Form1.WideMenu.Visibility = Windows.Visibility.Visible
            Form1.PersistMenu.Visibility = Windows.Visibility.Visible
            Form1.VectorsMenu.Visibility = Windows.Visibility.Visible
            Form1.NormalMode.Visibility = Windows.Visibility.Visible
            Form1.AutoMode.Visibility = Windows.Visibility.Visible


        Else
            LogTime("CheckLicenseFalse")
            CheckLicense = False
            Form1.NavigateButtons.Visibility = Windows.Visibility.Collapsed
            Form1.Separator1.Visibility = Windows.Visibility.Collapsed
            Form1.Separator2.Visibility = Windows.Visibility.Collapsed
            Form1.Separator3.Visibility = Windows.Visibility.Collapsed

            Form1.AnnotationMenu.Visibility = Windows.Visibility.Collapsed
            Form1.Command24.Visibility = Windows.Visibility.Collapsed
            Form1.ImportMenu.Visibility = Windows.Visibility.Collapsed

            Form1.AddSmartMarkerMenu.Visibility = Windows.Visibility.Collapsed
            Form1.AddSampleMarker.Visibility = Windows.Visibility.Collapsed
            Form1.AddStickyNoteMenu.Visibility = Windows.Visibility.Collapsed
            Form1.DeleteStickyNoteMenu.Visibility = Windows.Visibility.Collapsed
            Form1.AnalogColorWhiteMenu.Visibility = Windows.Visibility.Collapsed
            Form1.AnalogColorBlackMenu.Visibility = Windows.Visibility.Collapsed
            Form1.AnalogGridlinesMenu.Visibility = Windows.Visibility.Collapsed
            Form1.DigitalGridlinesMenu.Visibility = Windows.Visibility.Collapsed
            Form1.ShowMarkerMenu.Visibility = Windows.Visibility.Collapsed
            Form1.DeleteMarkerMenu.Visibility = Windows.Visibility.Collapsed
            Form1.SaveBetweenCursorsMenu.Visibility = Windows.Visibility.Collapsed
            Form1.RelativeMenu.Visibility = Windows.Visibility.Collapsed
            Form1.AbsoluteMenu.Visibility = Windows.Visibility.Collapsed
            Form1.WideMenu.Visibility = Windows.Visibility.Collapsed
            Form1.PersistMenu.Visibility = Windows.Visibility.Collapsed
            Form1.VectorsMenu.Visibility = Windows.Visibility.Collapsed
            Form1.NormalMode.Visibility = Windows.Visibility.Collapsed
            Form1.AutoMode.Visibility = Windows.Visibility.Collapsed
            ' AnalogMenu is handled only in this branch. When the check passes, the True branch
            ' does not touch it, so it keeps whatever visibility it already had.
            Form1.AnalogMenu.Visibility = Windows.Visibility.Collapsed

        End If

        LogTime("UpdateLayout")
        ' UpdateLayout forces a synchronous measure and arrange pass. Because of it, the
        ' ActualHeight and ActualWidth read next already account for the items just shown or
        ' collapsed, rather than the previous layout.
        Form1.UpdateLayout()


        Dim TotalHeight As Integer = Form1.OverallPanel.ActualHeight
        Dim TotalWidth As Integer = Form1.OverallPanel.ActualWidth

        ' Both annotation boxes are reloaded from the saved values on every arrange, so their text
        ' always matches SavedVariable after this call.
        Form1.AnnotationsBottomText.Text = SavedVariable.AnnotationsBottom
        Form1.AnnotationsTopText.Text = SavedVariable.AnnotationsTop

        Dim tog As Integer
        Dim bt As Integer
        Dim ls As Integer
        Dim lss As Integer

        ' Row 0 gets zero height when Proto.HidDev is Nothing and is sized to its content (Auto)
        ' otherwise.
        If Proto.HidDev Is Nothing Then
            Form1.OverallPanel.RowDefinitions(0).Height = New GridLength(0)
        Else
            Form1.OverallPanel.RowDefinitions(0).Height = New GridLength(0, GridUnitType.Auto)
        End If


        ' Rows 1 and 5 are 25 px when annotations are shown and 0 otherwise. Row 3 is a fixed 4 px
        ' and row 4 takes PPHeight from the config. Row 2 is the only star row, so it takes all
        ' that is left. Example: with a 700 px panel, annotations on, row 0 at 0 and PPHeight 100,
        ' row 2 gets 700 - 25 - 4 - 100 - 25 = 546 px.
        If SavedVariable.ShowAnnotation = True Then
            Form1.AnnotationMenu.IsChecked = True
            Form1.OverallPanel.RowDefinitions(1).Height = New GridLength(25)
            Form1.OverallPanel.RowDefinitions(2).Height = New GridLength(25, GridUnitType.Star)
            Form1.OverallPanel.RowDefinitions(3).Height = New GridLength(4)
            Form1.OverallPanel.RowDefinitions(4).Height = New GridLength(SavedConfig.PPHeight)
            Form1.OverallPanel.RowDefinitions(5).Height = New GridLength(25)
        Else
            Form1.AnnotationMenu.IsChecked = False
            Form1.OverallPanel.RowDefinitions(1).Height = New GridLength(0)
            Form1.OverallPanel.RowDefinitions(2).Height = New GridLength(25, GridUnitType.Star)
            Form1.OverallPanel.RowDefinitions(3).Height = New GridLength(4)
            Form1.OverallPanel.RowDefinitions(4).Height = New GridLength(SavedConfig.PPHeight)
            Form1.OverallPanel.RowDefinitions(5).Height = New GridLength(0)
        End If


        ' Column 1 is star-sized and column 3 is fixed at DecoderWidth, so column 1 absorbs any
        ' width that column 3 and the untouched columns do not use.
        Form1.GraphingRow.ColumnDefinitions(1).Width = New GridLength(25, GridUnitType.Star)
        Form1.GraphingRow.ColumnDefinitions(3).Width = New GridLength(SavedConfig.DecoderWidth)

        LogTime("InvalidateVisual")
        Form1.InvalidateVisual()
        ' This second layout pass applies the new row and column sizes at once. WholeThing,
        ' WaveGridScrollViewer and PaintGrid report ActualWidth and ActualHeight below, and those
        ' values would still be stale without it.
        Form1.UpdateLayout()

        ' The canvas is created and added to WholeThing only on the first call, and later calls
        ' reuse the same instance. A second Add of an element that already has a parent would
        ' throw.
        If StickyNoteDisplayCanvas Is Nothing Then
            StickyNoteDisplayCanvas = New Canvas

            Form1.WholeThing.Children.Add(StickyNoteDisplayCanvas)
        End If

        StickyNoteDisplayCanvas.Margin = New Thickness(0, 0, 0, 0)
        ' The canvas is resized on every call to cover all of WholeThing at its current size, with
        ' no margin.
        StickyNoteDisplayCanvas.Width = Form1.WholeThing.ActualWidth
        StickyNoteDisplayCanvas.Height = Form1.WholeThing.ActualHeight

        ' WavelineHeight is a multiplier of the base line height. Bus types 0 and any unlisted
        ' type get 1; 6, 12, 4 and 11 get 2; 100, 300 and 202 get 8. The table
        ' covers 33 entries, while the row loops below only read 0 to 31.
        For lk = 0 To 32
            ' Resetting to 1 before the type chain means a multiplier from an earlier call never
            ' survives after a slot's bus type changes.
            WavelineHeight(lk) = 1

            If SavedVariable.BusType(lk) = 0 Then
                WavelineHeight(lk) = 1
            ElseIf SavedVariable.BusType(lk) = 100 Then

                WavelineHeight(lk) = 8
            ElseIf SavedVariable.BusType(lk) = 300 Then
                WavelineHeight(lk) = 8

            ElseIf SavedVariable.BusType(lk) = 6 Then
                WavelineHeight(lk) = 2
            ElseIf SavedVariable.BusType(lk) = 12 Then
                WavelineHeight(lk) = 2
            ElseIf SavedVariable.BusType(lk) = 4 Then
                WavelineHeight(lk) = 2
            ElseIf SavedVariable.BusType(lk) = 11 Then
                WavelineHeight(lk) = 2
            ElseIf SavedVariable.BusType(lk) = 202 Then
                WavelineHeight(lk) = 8
            End If

        Next

        ' LineOffset holds each slot's top y inside WaveGrid and PaintGrid. It is indexed by slot,
        ' not by display position. It is a fresh zero-filled Integer array on each call, so the
        ' Single spacings assigned to it are rounded.
        Dim LineOffset(32) As Integer

        ' Everything above runs even before the per-slot controls exist. Everything below uses the
        ' control arrays, so the routine leaves here, with Arranging cleared, until
        ' ControlsInitialized is set.
        If ControlsInitialized = False Then
            Arranging = False
            Exit Sub
        Else
            LogTime("ControlsInitialized")
        End If


        Dim calclinetop As Integer
        Dim TotalLineCount As Integer
        Dim NameMenuWidth As Integer
        Dim CalcLineHeight As Single
        Dim NumInUse As Integer
        Dim MaxLineHeight As Integer
        Dim LineWidth As Integer


        ' get size available for each waveline
        'If a height of less than 20 then need to scroll something, but keep wavelines at proper height

        Dim NumWavelinesInUse As Integer = 0

        Dim LineHeight As Single
        Dim BaseX As Integer

        BaseX = Form1.WaveGrid.ActualWidth - 0 - 200

        NumWavelinesInUse = 0
        ' The count is in height units, not rows: it is the sum of WavelineHeight over the in-use
        ' slots 0 to 31. Example: in-use slots of types 0, 6 and 100 give 1 + 2 + 8 = 11.
        For cc = 0 To 31
            If SavedVariable.WaveInUse(cc) = True Then
                NumWavelinesInUse = NumWavelinesInUse + WavelineHeight(cc)
            End If
        Next
        LogTime("Children.Clear")
        ' Both grids are emptied before the rebuild because the same control objects are added to
        ' them again below. WPF throws when a child is added to a panel while it still has a
        ' parent, so without this clear every call after the first would fail.
        Form1.WaveGrid.Children.Clear()
        Form1.PaintGrid.Children.Clear()

        ' A total of zero units would divide by zero in the row layout below. With no row in use
        ' the old rows are gone by now, and only the layout is skipped: the controls are still set.
        If NumWavelinesInUse = 0 Then GoTo Timeline

        ' The base row height is the viewer height shared evenly across all units. Example: a 400
        ' px viewer and 11 units give 400 / 11 ≈ 36.36 px, so an 8-unit type 100 row is about 291
        ' px tall.
        LineHeight = (Form1.WaveGridScrollViewer.ActualHeight - 0 - 0 - NumWavelinesInUse * 0)

        LineHeight = LineHeight / NumWavelinesInUse

        Dim MinLineHeight As Integer = 20

        ' With the 20 px floor in effect, the grids are made taller than the viewer and the
        ' ScrollViewer scrolls. Example: a 150 px viewer and 11 units give 13.6, which is raised
        ' to 20, so the grids become 220 px tall.
        If LineHeight < MinLineHeight Then
            LineHeight = MinLineHeight
        End If

        Dim InnerGlowDepth As Integer = LineHeight * OUTER_GLOW_DEFAULT

        ' Both grids get the same total height, so a slot's LineOffset gives the same y in each.
        Form1.WaveGrid.Height = LineHeight * NumWavelinesInUse
        Form1.PaintGrid.Height = LineHeight * NumWavelinesInUse

        Spacing = 0

        'compute line tops for doing the overlay stuff
        Dim rr As Integer

        ' For each display position 0 to 31, the inner loop finds the first in-use slot whose
        ' WaveOrder equals that position. It gives that slot the running Spacing as its top and
        ' advances Spacing by the slot's height, and Exit For stops after one match. Positions
        ' with no match take no space. Example at 36.36 px per unit: order 0 (type 0) gets 0,
        ' order 1 (type 6) gets 36, and order 2 gets round(109.09) = 109. A slot whose WaveOrder
        ' is outside 0 to 31, or is already taken by a lower slot, stays at 0.
        For DisplayRow = 0 To 31
            For cc = 0 To 31
                If SavedVariable.WaveInUse(cc) = True Then
                    If SavedVariable.WaveOrder(cc) = DisplayRow Then
                        LineOffset(cc) = Spacing
                        Spacing = Spacing + 0 + LineHeight * WavelineHeight(cc)
                        Exit For
                    End If
                End If
            Next
        Next

        LogTime("WavelineSetup")

        Dim SearchTip As String

        Dim SlotIndex As Integer
        Dim WaveSlot As Integer

        ' Slots are visited in slot order, not display order. Each control is positioned only by
        ' its margin from LineOffset, so the visiting order does not move rows on screen. It only
        ' decides which child draws on top where two overlap.
        For SlotIndex = 0 To 31

            LogTime("Waveline " & Str(SlotIndex))
            WaveSlot = SlotIndex

            If SavedVariable.WaveInUse(SlotIndex) = False Then
                Continue For
            End If

            ' For type 201 rows the tooltip is rebuilt from the non-empty entries of search
            ' columns 0 to 31. The entries are joined with "followed by" on a line of its own.
            ' Example: columns "A", "", "B" give three lines: A, followed by, B. If Search_String
            ' is Nothing, the tip is empty.
            If SavedVariable.BusType(WaveSlot) = 201 Then
                SearchTip = ""
                For SearchColumn = 0 To 31
                    If SavedVariable.Search_String Is Nothing Then

                    Else

                        If SavedVariable.Search_String(WaveSlot, SearchColumn) <> "" Then
                            If SearchTip = "" Then
                                SearchTip = SavedVariable.Search_String(WaveSlot, SearchColumn)
                            Else
                                SearchTip = SearchTip & vbCrLf & "followed by " & vbCrLf & SavedVariable.Search_String(WaveSlot, SearchColumn)
                            End If
                        End If
                    End If
                Next

                ' The tip is stored per slot so the graph strip further down can use it as its
                ' ToolTip.
                WaveSearchToolTip(WaveSlot) = SearchTip
            End If

            ' Each row's controls are one pixel taller than its share of the stack. This covers
            ' the sub-pixel gaps that rounding LineOffset to Integer can leave between rows.
            ' Example: a 2-unit row at 36.36 px is 36.36 × 2 + 1 = 73.73 px.
            Dim LineHeightCurrent As Single = LineHeight * WavelineHeight(WaveSlot) + 1

            LogTime("BACKDROP")
            WaveBackdropControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            ' The backdrop is a fixed 190 px strip starting at x 10, with its left corners rounded
            ' by 10.
            WaveBackdropControl(WaveSlot).Width = 190
            WaveBackdropControl(WaveSlot).Height = LineHeightCurrent + 0
            WaveBackdropControl(WaveSlot).CornerRadius = New System.Windows.CornerRadius(10, 0, 0, 10)

            ' The gradient runs left to right across the 190 px. It is DimGray for the first 15 %
            ' (about 28 px), then steps straight to black, because two stops share offset 0.15.
            ' The slot colour follows from 17 % to 32 % (about 32 to 61 px), then fades to black
            ' at the right edge.
            br = New System.Windows.Media.LinearGradientBrush
            br.StartPoint = New Windows.Point(0, 0)
            br.EndPoint = New Windows.Point(1, 0)

            br.GradientStops.Clear()

            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.DimGray, 0.0))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.DimGray, 0.15))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 0.15))

            Dim aTopGradientHeight As Single = 0.17
            Dim aThinGradientHeight As Single = 0.15

            Dim GradColor As System.Windows.Media.Color
            Dim DefaultGradColor As System.Windows.Media.Color = System.Windows.Media.Colors.DarkCyan

            ' Backdrop colour rules. A type 0 row with more than one of signals 0 to 17 uses
            ' DarkCyan; a single-signal row uses SigColor for the signal in WaveSignals. Type -1
            ' is transparent. Type 202 takes the colour CalcUniqueColor returns for "Layer " plus
            ' the protocol name. Every other type uses DarkCyan.
            If SavedVariable.BusType(WaveSlot) = 0 Then

                Dim ff As Integer = 0

                ' The same count over signals 0 to 17 is repeated for the label, the name and the
                ' trigger button. All four decide bus versus single-signal rows the same way, so
                ' change them together.
                For tt = 0 To 17
                    If SavedVariable.SignalsInWave(WaveSlot, tt) = True Then
                        ff = ff + 1
                    End If
                Next

                If ff > 1 Then

                    GradColor = DefaultGradColor
                Else
                    GradColor = MediaColorFromDrawingColor(SavedVariable.SigColor(SavedVariable.WaveSignals(WaveSlot)))

                End If


            ElseIf SavedVariable.BusType(WaveSlot) = 100 Then
                ' On Integers, VB's And is bitwise, and a non-zero result converts to True. This
                ' tests the value-1 bit and uses SigColor(16); the value-2 bit and SigColor(17)
                ' are looked at only when the first bit is clear.
                If SavedVariable.WaveSignals(WaveSlot) And 1 Then
                    GradColor = MediaColorFromDrawingColor(SavedVariable.SigColor(16))
                ElseIf SavedVariable.WaveSignals(WaveSlot) And 2 Then
                    GradColor = MediaColorFromDrawingColor(SavedVariable.SigColor(17))
                End If

            ElseIf SavedVariable.BusType(WaveSlot) = -1 Then
                GradColor = System.Windows.Media.Colors.Transparent
            ElseIf SavedVariable.BusType(WaveSlot) = 202 Then
                Dim ser As SolidColorBrush
                ser = CalcUniqueColor("Layer " & SavedVariable.GraphProtocolName(WaveSlot))
                GradColor = ser.Color
            Else
                GradColor = DefaultGradColor
            End If

            br.GradientStops.Add(New System.Windows.Media.GradientStop(GradColor, aTopGradientHeight))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(GradColor, aTopGradientHeight + aThinGradientHeight))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 1.0))

            ' Freezing makes the brush read-only, so WPF need not track it for changes. Each slot
            ' gets its own brush because br is replaced with a new instance rather than edited.
            br.Freeze()

            WaveBackdropControl(WaveSlot).Background = br

            Dim glo As New System.Windows.Media.Effects.DropShadowEffect
            glo.ShadowDepth = 0
            glo.BlurRadius = -7

            glo.Opacity = OUTER_GLOW_DEFAULT
            glo.Color = System.Windows.Media.Colors.White

            glo.Freeze()

            If CurrentWaveline = SavedVariable.WaveOrder(WaveSlot) Then
                WaveBackdropControl(WaveSlot).Effect = Nothing

            Else
                WaveBackdropControl(WaveSlot).Effect = Nothing

            End If

            ' Every control of the row uses LineOffset as its top margin, with its own left
            ' margin, so the whole row moves together when offsets change.
            WaveBackdropControl(WaveSlot).Margin = New Thickness(10, LineOffset(WaveSlot), 0, 0)
            Form1.WaveGrid.Children.Add(WaveBackdropControl(WaveSlot))
            WaveBackdropControl(WaveSlot).Visibility = 0   'visible

            '################ BACKDROP HIGHLIGHT
            LogTime("BACKDROP HIGHLIGHT")
            ' The highlight is a second 190 px strip over the same area as the backdrop. It is
            ' added after the backdrop, so it draws over it among equal-ZIndex children.
            WaveBackdropHighlightControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            WaveBackdropHighlightControl(WaveSlot).Width = 190
            WaveBackdropHighlightControl(WaveSlot).Height = LineHeightCurrent + 0
            WaveBackdropHighlightControl(WaveSlot).CornerRadius = New System.Windows.CornerRadius(10, 0, 0, 10)

            ' This brush runs top to bottom. It is black at the top 5 %, clear, then has thin
            ' white lines peaking at 40 % and 72 %, and turns black again by 95 %. The whole brush
            ' is at 40 % opacity, so the slot colour shows through the clear bands.
            br = New System.Windows.Media.LinearGradientBrush
            br.StartPoint = New System.Windows.Point(0.5, 0)
            br.EndPoint = New System.Windows.Point(0.5, 1)

            br.GradientStops.Clear()
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 0.0))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 0.05))

            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Transparent, 0.3))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.White, 0.4))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Transparent, 0.5))


            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Transparent, 0.7))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.White, 0.72))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Transparent, 0.74))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 0.95))
            br.Opacity = 0.4

            br.Freeze()
            WaveBackdropHighlightControl(WaveSlot).Background = br

            WaveBackdropHighlightControl(WaveSlot).Margin = New Thickness(10, LineOffset(WaveSlot), 0, 0)
            Form1.WaveGrid.Children.Add(WaveBackdropHighlightControl(WaveSlot))
            WaveBackdropHighlightControl(WaveSlot).Visibility = Windows.Visibility.Visible

            '################ LABEL
            LogTime("LABEL")
            WaveLabelControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            ' The label occupies a 40 px column at x 12, spanning the full row height, with its
            ' text vertically centred.
            WaveLabelControl(WaveSlot).Width = 40
            WaveLabelControl(WaveSlot).Height = LineHeightCurrent + 0
            WaveLabelControl(WaveSlot).Margin = New Thickness(12, LineOffset(WaveSlot) + 0, 0, 0)
            WaveLabelControl(WaveSlot).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Left

            WaveLabelControl(WaveSlot).VerticalContentAlignment = VerticalAlignment.Center
            WaveLabelControl(WaveSlot).Padding = New Thickness(0)

            If CurrentWaveline = SavedVariable.WaveOrder(WaveSlot) Then
                WaveLabelControl(WaveSlot).Foreground = System.Windows.Media.Brushes.White
            Else
                WaveLabelControl(WaveSlot).Foreground = System.Windows.Media.Brushes.White
            End If

            Dim nf As Double
            ' The font is the base unit height divided by 2.5 and capped at FONT_MAX, so rows of
            ' several units use the same size as single rows. Example: 36.36 / 2.5 ≈ 14.5. At the
            ' 20 px floor it is 8.
            nf = LineHeight / 2.5

            If nf > FONT_MAX Then nf = FONT_MAX

            WaveLabelControl(WaveSlot).FontSize = nf

            WaveLabelControl(WaveSlot).FontFamily = New System.Windows.Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")

            ' Label text by bus type. Type 0 shows "Bus" when more than one signal is set, and the
            ' signal's SignalNameOnPod otherwise. The listed protocol types show short tags, and
            ' 200 and 201 show nothing. A type not listed here keeps whatever Content the reused
            ' control already had.
            If SavedVariable.BusType(WaveSlot) = 0 Then
                Dim ff As Integer = 0

                For tt = 0 To 17
                    If SavedVariable.SignalsInWave(WaveSlot, tt) = True Then
                        ff = ff + 1
                    End If
                Next

                If ff > 1 Then
                    WaveLabelControl(WaveSlot).Content = "Bus"
                Else
                    WaveLabelControl(WaveSlot).Content = SavedVariable.SignalNameOnPod(SavedVariable.WaveSignals(WaveSlot))
                End If

            ElseIf SavedVariable.BusType(WaveSlot) = 100 Then
                WaveLabelControl(WaveSlot).Content = "~"
            ElseIf SavedVariable.BusType(WaveSlot) = 3 Then
                WaveLabelControl(WaveSlot).Content = "I2C"
            ElseIf SavedVariable.BusType(WaveSlot) = 6 Then
                WaveLabelControl(WaveSlot).Content = "SPI"
            ElseIf SavedVariable.BusType(WaveSlot) = 12 Then
                WaveLabelControl(WaveSlot).Content = "SDIO"
            ElseIf SavedVariable.BusType(WaveSlot) = 4 Then
                WaveLabelControl(WaveSlot).Content = "UART"
            ElseIf SavedVariable.BusType(WaveSlot) = 5 Then
                WaveLabelControl(WaveSlot).Content = "ONE"
            ElseIf SavedVariable.BusType(WaveSlot) = 8 Then
                WaveLabelControl(WaveSlot).Content = "I2S"
            ElseIf SavedVariable.BusType(WaveSlot) = 11 Then
                WaveLabelControl(WaveSlot).Content = "PS2"
            ElseIf SavedVariable.BusType(WaveSlot) = 1 Then
                WaveLabelControl(WaveSlot).Content = "USB"
            ElseIf SavedVariable.BusType(WaveSlot) = 2 Then
                WaveLabelControl(WaveSlot).Content = "CAN"

            ElseIf SavedVariable.BusType(WaveSlot) = 9 Then
                WaveLabelControl(WaveSlot).Content = "SER"


            ElseIf SavedVariable.BusType(WaveSlot) = 10 Then
                WaveLabelControl(WaveSlot).Content = "PAR"
            ElseIf SavedVariable.BusType(WaveSlot) = 7 Then
                WaveLabelControl(WaveSlot).Content = "SM"
            ElseIf SavedVariable.BusType(WaveSlot) = 200 Then
                WaveLabelControl(WaveSlot).Content = ""
            ElseIf SavedVariable.BusType(WaveSlot) = 202 Then
                WaveLabelControl(WaveSlot).Content = "GRA"
            ElseIf SavedVariable.BusType(WaveSlot) = 201 Then
                WaveLabelControl(WaveSlot).Content = ""
            End If


            Dim outerglow As New System.Windows.Media.Effects.DropShadowEffect
            outerglow.ShadowDepth = 0
            outerglow.BlurRadius = 8

            outerglow.Opacity = 1.0
            outerglow.Color = System.Windows.Media.Colors.Black

            outerglow.Freeze()

            WaveLabelControl(WaveSlot).Effect = Nothing

            Form1.WaveGrid.Children.Add(WaveLabelControl(WaveSlot))
            WaveLabelControl(WaveSlot).Visibility = 0   'visible


            '##################################ADD BUTTON
            LogTime("ADD")

            WaveAddControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            WaveAddControl(WaveSlot).Width = 12
            WaveAddControl(WaveSlot).Height = 12
            ' Write P for WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE and h for
            ' LineHeightCurrent. The 12 × 12 "+" button sits at x 160 with top = offset + h - (P·h
            ' + 12), which puts its bottom edge P·h above the row's bottom.
            WaveAddControl(WaveSlot).Margin = New Thickness(160, LineOffset(WaveSlot) + LineHeightCurrent - (WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE * LineHeightCurrent + 12), 0, 0)
            WaveAddControl(WaveSlot).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            WaveAddControl(WaveSlot).VerticalContentAlignment = System.Windows.VerticalAlignment.Top
            WaveAddControl(WaveSlot).Opacity = 1.0
            WaveAddControl(WaveSlot).Padding = New Thickness(0)
            WaveAddControl(WaveSlot).FontSize = 10
            WaveAddControl(WaveSlot).FontFamily = New System.Windows.Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
            WaveAddControl(WaveSlot).FontWeight = FontWeights.Bold
            WaveAddControl(WaveSlot).Content = "+"
            WaveAddControl(WaveSlot).Background = Brushes.Transparent
            WaveAddControl(WaveSlot).BorderThickness = New Thickness(0)

            WaveAddControl(WaveSlot).Foreground = Brushes.White

            Dim outerglow2 As New System.Windows.Media.Effects.DropShadowEffect
            outerglow2.ShadowDepth = 0

            outerglow2.BlurRadius = 5

            outerglow2.Opacity = 1

            outerglow2.Color = System.Windows.Media.Colors.Black
            outerglow2.Freeze()

            WaveAddControl(WaveSlot).Effect = Nothing


            Form1.WaveGrid.Children.Add(WaveAddControl(WaveSlot))


            WaveAddControl(WaveSlot).Visibility = 0 'visible

            '##################################DELETE BUTTON
            LogTime("DELETE")

            WaveDeleteControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            WaveDeleteControl(WaveSlot).Width = 12
            WaveDeleteControl(WaveSlot).Height = 12
            ' The "x" button shares x 160 with the "+" button. Its top is offset + P·h - 2, near
            ' the row's top edge, so the two buttons move apart as the row grows.
            WaveDeleteControl(WaveSlot).Margin = New Thickness(160, LineOffset(WaveSlot) - 2 + WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE * LineHeightCurrent, 0, 0)
            WaveDeleteControl(WaveSlot).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            WaveDeleteControl(WaveSlot).VerticalContentAlignment = VerticalAlignment.Bottom
            WaveDeleteControl(WaveSlot).Opacity = 1.0
            WaveDeleteControl(WaveSlot).Padding = New Thickness(0)
            WaveDeleteControl(WaveSlot).FontSize = 8
            WaveDeleteControl(WaveSlot).FontFamily = New System.Windows.Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
            WaveDeleteControl(WaveSlot).FontWeight = FontWeights.Bold
            WaveDeleteControl(WaveSlot).Content = "x"
            WaveDeleteControl(WaveSlot).Background = Brushes.Transparent
            WaveDeleteControl(WaveSlot).BorderThickness = New Thickness(0)

            WaveDeleteControl(WaveSlot).Foreground = Brushes.White

            Dim outerglow4 As New System.Windows.Media.Effects.DropShadowEffect
            outerglow4.ShadowDepth = 0

            outerglow4.BlurRadius = 5

            outerglow4.Opacity = 1

            outerglow4.Color = System.Windows.Media.Colors.Black
            outerglow4.Freeze()

            WaveDeleteControl(WaveSlot).Effect = Nothing

            Form1.WaveGrid.Children.Add(WaveDeleteControl(WaveSlot))
            WaveDeleteControl(WaveSlot).Visibility = Windows.Visibility.Visible

            '################ NAME
            LogTime("NAME")
            WaveNameControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            ' The name box is 100 px wide at x 58, just right of the label column, which ends at
            ' 12 + 40 = 52. Its top is pushed down by P·h, the same inset the delete button uses.
            WaveNameControl(WaveSlot).Width = 100
            WaveNameControl(WaveSlot).Height = LineHeightCurrent + 0
            WaveNameControl(WaveSlot).Margin = New Thickness(58, LineOffset(WaveSlot) + LineHeightCurrent * WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE, 0, 0)
            Dim outerglow3 As New System.Windows.Media.Effects.DropShadowEffect
            outerglow3.ShadowDepth = 0

            outerglow3.BlurRadius = 8

            outerglow3.Opacity = 1

            outerglow3.Color = System.Windows.Media.Colors.Black
            outerglow3.Freeze()

            WaveNameControl(WaveSlot).Effect = Nothing

            WaveNameControl(WaveSlot).HorizontalContentAlignment = Windows.HorizontalAlignment.Center
            WaveNameControl(WaveSlot).VerticalContentAlignment = VerticalAlignment.Top
            WaveNameControl(WaveSlot).BorderThickness = New Thickness(0)

            WaveNameControl(WaveSlot).Foreground = Brushes.White
            WaveNameControl(WaveSlot).Background = Brushes.Transparent
            WaveNameControl(WaveSlot).Opacity = 1
            ' The name font is the base height over 2, capped at FONT_MAX, then rounded by CInt,
            ' which rounds halves to even. Example: 36.36 / 2 = 18.18 gives 18.
            nf = LineHeight / 2
            If nf > FONT_MAX Then nf = FONT_MAX
            WaveNameControl(WaveSlot).FontSize = CInt(nf)

            ' A single-signal type 0 row shows SignalNameOnScreen for its signal. Every other case
            ' shows the row's WaveName, including multi-signal rows and type 100, whose branch
            ' matches the Else branch.
            If SavedVariable.BusType(WaveSlot) = 0 Then
                Dim ff As Integer = 0

                For tt = 0 To 17
                    If SavedVariable.SignalsInWave(WaveSlot, tt) = True Then
                        ff = ff + 1
                    End If
                Next

                If ff > 1 Then
                    WaveNameControl(WaveSlot).Text = SavedVariable.WaveName(WaveSlot)
                Else
                    WaveNameControl(WaveSlot).Text = SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(WaveSlot))
                End If
            ElseIf SavedVariable.BusType(WaveSlot) = 100 Then
                WaveNameControl(WaveSlot).Text = SavedVariable.WaveName(WaveSlot)
            Else
                WaveNameControl(WaveSlot).Text = SavedVariable.WaveName(WaveSlot)
            End If

            WaveNameControl(WaveSlot).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center

            Form1.WaveGrid.Children.Add(WaveNameControl(WaveSlot))
            WaveNameControl(WaveSlot).Visibility = 0   'visible

            '######################################### Trigger

            LogTime("SEARCH LEFT BUTTON")
            ' The search buttons are placed only when licensed and only on protocol rows (not type
            ' 0 or 100). They sit side by side at x 174 and 187, 13 px each,
            ' vertically centred. For example, with a 41 px row the top is offset + 10.5.
            If CheckLicense = True Then
                If SavedVariable.BusType(WaveSlot) <> 0 And SavedVariable.BusType(WaveSlot) <> 100 Then
                    WaveSearchLeftControl(WaveSlot).Visibility = Windows.Visibility.Hidden

                    WaveSearchLeftControl(WaveSlot).Width = 13
                    WaveSearchLeftControl(WaveSlot).Height = 20
                    WaveSearchLeftControl(WaveSlot).Margin = New Thickness(174, LineOffset(WaveSlot) + (LineHeightCurrent - 20) / 2, 0, 0)
                    WaveSearchLeftControl(WaveSlot).Content = "<"
                    WaveSearchLeftControl(WaveSlot).Padding = New Thickness(0)
                    WaveSearchLeftControl(WaveSlot).Visibility = 0
                    Form1.WaveGrid.Children.Add(WaveSearchLeftControl(WaveSlot))
                End If


                LogTime("SEARCH Right BUTTON")

                If SavedVariable.BusType(WaveSlot) <> 0 And SavedVariable.BusType(WaveSlot) <> 100 Then


                    WaveSearchRightControl(WaveSlot).Visibility = Windows.Visibility.Hidden

                    WaveSearchRightControl(WaveSlot).Width = 13
                    WaveSearchRightControl(WaveSlot).Height = 20
                    WaveSearchRightControl(WaveSlot).Margin = New Thickness(187, LineOffset(WaveSlot) + (LineHeightCurrent - 20) / 2, 0, 0)
                    WaveSearchRightControl(WaveSlot).Content = ">"
                    WaveSearchRightControl(WaveSlot).Padding = New Thickness(0)
                    WaveSearchRightControl(WaveSlot).Visibility = 0
                    Form1.WaveGrid.Children.Add(WaveSearchRightControl(WaveSlot))
                End If
            End If

            LogTime("TRIGGER")
            WaveTriggerControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            ' The trigger button is 20 × 20 at x 174 and centred vertically: top = offset + (h -
            ' 20) / 2. Example: a 73.73 px row puts it 26.9 px below the row top.
            WaveTriggerControl(WaveSlot).Width = 20
            WaveTriggerControl(WaveSlot).Height = 20
            WaveTriggerControl(WaveSlot).Margin = New Thickness(174, LineOffset(WaveSlot) + (LineHeightCurrent - 20) / 2, 0, 0)

            ' All four stops are white, so the brush is a flat white at opacity
            ' OUTER_GLOW_DEFAULT.
            br = New System.Windows.Media.LinearGradientBrush
            br.StartPoint = New System.Windows.Point(0.5, 0)
            br.EndPoint = New System.Windows.Point(0.5, 1)

            br.GradientStops.Clear()
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.White, 0.0))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.White, 0.2))

            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.White, OUTER_GLOW_DEFAULT))
            br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.White, 1))

            br.Opacity = OUTER_GLOW_DEFAULT
            br.Freeze()

            WaveTriggerControl(WaveSlot).Background = br


            ' The edge glyph is drawn on its own 13 × 13 canvas, which becomes the button's
            ' content. The x values run from 13·P through MidX 6.5 to 11.7 (90 %), and the y
            ' values from 13·P to 11.7. Despite its name, RightY is used as an x coordinate.
            Dim buttoncanvas As New System.Windows.Controls.Canvas

            buttoncanvas.Width = 13
            buttoncanvas.Height = 13


            Dim LeftX As Double = buttoncanvas.Width * WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE
            Dim MidX As Double = buttoncanvas.Width / 2
            Dim RightY As Double = buttoncanvas.Width * 0.9

            Dim TopY As Double = buttoncanvas.Height * WAVELINE_INSIDE_LABEL_HORIZONTAL_MARGIN_PERCENTAGE

            Dim MidY As Double = buttoncanvas.Height / 2
            Dim BotY As Double = buttoncanvas.Height * 0.9

            StartDrawing()

            ' The default pen is the colour of the signal in WaveSignals, at width 2. Settings 2
            ' to 5 replace it with green or red before drawing.
            SetBrushes(New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(SavedVariable.WaveSignals(WaveSlot)))), New SolidColorBrush(MediaColorFromDrawingColor(SavedVariable.SigColor(SavedVariable.WaveSignals(WaveSlot)))), 2)

            ' TriggerSetting picks the glyph. WPF y grows downward, so 0, 2 and 4 draw low, then
            ' up, then high (a rising step), and 1, 3 and 5 draw high, then down, then low (a
            ' falling step). Settings 0 and 1 use the signal colour, 2 and 3 green, 4 and 5 red.
            ' For -1 or any other value no line is drawn.
            If SavedVariable.TriggerSetting(WaveSlot) = 0 Then
                DrawLine(LeftX, BotY, MidX, BotY)
                DrawLine(MidX, BotY, MidX, TopY)
                DrawLine(MidX, TopY, RightY, TopY)
            ElseIf SavedVariable.TriggerSetting(WaveSlot) = 1 Then
                DrawLine(LeftX, TopY, MidX, TopY)
                DrawLine(MidX, TopY, MidX, BotY)
                DrawLine(MidX, BotY, RightY, BotY)
            ElseIf SavedVariable.TriggerSetting(WaveSlot) = 2 Then
                SetBrushes(Brushes.Green, Brushes.Green, 2)
                DrawLine(LeftX, BotY, MidX, BotY)
                DrawLine(MidX, BotY, MidX, TopY)
                DrawLine(MidX, TopY, RightY, TopY)
            ElseIf SavedVariable.TriggerSetting(WaveSlot) = 3 Then
                SetBrushes(Brushes.Green, Brushes.Green, 2)
                DrawLine(LeftX, TopY, MidX, TopY)
                DrawLine(MidX, TopY, MidX, BotY)
                DrawLine(MidX, BotY, RightY, BotY)
            ElseIf SavedVariable.TriggerSetting(WaveSlot) = 4 Then
                SetBrushes(Brushes.Red, Brushes.Red, 2)
                DrawLine(LeftX, BotY, MidX, BotY)
                DrawLine(MidX, BotY, MidX, TopY)
                DrawLine(MidX, TopY, RightY, TopY)
            ElseIf SavedVariable.TriggerSetting(WaveSlot) = 5 Then
                SetBrushes(Brushes.Red, Brushes.Red, 2)
                DrawLine(LeftX, TopY, MidX, TopY)
                DrawLine(MidX, TopY, MidX, BotY)
                DrawLine(MidX, BotY, RightY, BotY)

            ElseIf SavedVariable.TriggerSetting(WaveSlot) = -1 Then
            End If

            Dim ftextshadow As New System.Windows.Media.Effects.DropShadowEffect
            ftextshadow.ShadowDepth = 0
            ftextshadow.Color = System.Windows.Media.Colors.Black
            ftextshadow.BlurRadius = 1

            ' FinishDrawing is given the canvas's Children, opacity 1 and a black shadow with no
            ' offset and a 1 px blur.
            FinishDrawing(buttoncanvas.Children, 1.0, ftextshadow)

            WaveTriggerControl(WaveSlot).Content = buttoncanvas
            WaveTriggerControl(WaveSlot).Padding = New Thickness(0)
            ' The button is added for every row, and the block below only decides its visibility.
            ' A Hidden element still takes part in layout.
            Form1.WaveGrid.Children.Add(WaveTriggerControl(WaveSlot))

            ' The trigger button shows on single-signal type 0 rows, and on type 100
            ' rows only when licensed, where it moves to 5 px below the row top. Every other case
            ' keeps the Hidden set above.
            If SavedVariable.BusType(WaveSlot) = 0 Then
                Dim ff As Integer = 0

                For tt = 0 To 17
                    If SavedVariable.SignalsInWave(WaveSlot, tt) = True Then
                        ff = ff + 1
                    End If
                Next

                If ff > 1 Then
                    WaveTriggerControl(WaveSlot).Visibility = Windows.Visibility.Hidden
                Else
                    WaveTriggerControl(WaveSlot).Visibility = Windows.Visibility.Visible
                End If
            ElseIf SavedVariable.BusType(WaveSlot) = 100 Then
                If CheckLicense = True Then

                    WaveTriggerControl(WaveSlot).Visibility = Windows.Visibility.Visible
                    WaveTriggerControl(WaveSlot).Margin = New Thickness(174, LineOffset(WaveSlot) + 5, 0, 0)


                End If


            Else
                WaveTriggerControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            End If

            '################ GRAPH
            LogTime("GRAPH")
            WaveGraphControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            ' The graph strip lives in PaintGrid rather than WaveGrid. It spans PaintGrid's whole
            ' measured width and the row's height, at the same LineOffset as the row's labels.
            WaveGraphControl(WaveSlot).Width = Form1.PaintGrid.ActualWidth
            WaveGraphControl(WaveSlot).Height = LineHeightCurrent + 0

            br = New System.Windows.Media.LinearGradientBrush
            br.StartPoint = New Windows.Point(0, 0)
            br.EndPoint = New Windows.Point(0, 1)

            br.GradientStops.Clear()

            Dim GradColor2 As System.Windows.Media.Color

            ' The background starts as the analog colour and switches to the digital colour if any
            ' of signals 0 to 15 belongs to the row. A row with none of them, such as a plain type
            ' 100 row, keeps AnalogBackground.
            GradColor = MediaColorFromDrawingColor(SavedConfig.AnalogBackground)


            For SignalIndex = 0 To 15
                If SavedVariable.SignalsInWave(WaveSlot, SignalIndex) = True Then
                    GradColor = MediaColorFromDrawingColor(SavedConfig.DigitalBackground)
                End If
            Next

            ' The partner colour contrasts with the background: a white background pairs with
            ' black, and any other background pairs with white.
            If GradColor = System.Windows.Media.Colors.White Then
                GradColor2 = System.Windows.Media.Colors.Black
                br.GradientStops.Add(New System.Windows.Media.GradientStop(GradColor, 0.0))
                br.GradientStops.Add(New System.Windows.Media.GradientStop(GradColor2, 8))


            Else
                GradColor2 = System.Windows.Media.Colors.White
                br.GradientStops.Add(New System.Windows.Media.GradientStop(GradColor2, -7))
                br.GradientStops.Add(New System.Windows.Media.GradientStop(GradColor, 1.0))

            End If



            br.Opacity = 1
            br.Freeze()

            WaveGraphControl(WaveSlot).Background = New System.Windows.Media.SolidColorBrush(GradColor)

            WaveGraphControl(WaveSlot).Background = br
            WaveGraphControl(WaveSlot).Opacity = 1
            WaveGraphControl(WaveSlot).ClipToBounds = False
            WaveGraphControl(WaveSlot).Margin = New Thickness(0, LineOffset(WaveSlot) + 0, 0, 0)
            ' Both the strip and PaintGrid get ZIndex 0, so the strips stack in the order they are
            ' added.
            WaveGraphControl(WaveSlot).SetValue(Panel.ZIndexProperty, 0)
            Form1.PaintGrid.Children.Add(WaveGraphControl(WaveSlot))
            Form1.PaintGrid.SetValue(Panel.ZIndexProperty, 0)

            ' Only type 201 strips carry the search chain as a tooltip. Every other row clears it,
            ' so a reused control whose type changed does not keep an old tip.
            If SavedVariable.BusType(WaveSlot) = 201 Then
                WaveGraphControl(WaveSlot).ToolTip = WaveSearchToolTip(WaveSlot)

            Else
                WaveGraphControl(WaveSlot).ToolTip = Nothing
            End If

            WaveGraphControl(WaveSlot).Visibility = 0   'visible

            LogTime("Analog Volts Per Division slider")
            WaveVoltsPerDivControl(WaveSlot).Visibility = Windows.Visibility.Hidden

            ' For type 100 rows, the value-1 bit of WaveSignals adds the CH1 knobs and the value-2
            ' bit adds the CH2 knobs. Each volts knob is at x 40 and each offset knob at x 106.5,
            ' both 66.5 wide, so they touch and end at 173, just left of the 174 column. CH1 spans
            ' h/5 to h/5 + h/3 and CH2 spans 3h/5 to 3h/5 + h/3. Example: h = 291.9 gives 58.4 to
            ' 155.7 and 175.1 to 272.4.
            If SavedVariable.BusType(WaveSlot) = 100 Then

                Dim analog_grid As Primitives.UniformGrid


                analog_grid = New Primitives.UniformGrid
                analog_grid.Rows = 2
                analog_grid.Margin = New Thickness(43, LineOffset(WaveSlot), 174, LineOffset(WaveSlot) + LineHeightCurrent)


                If SavedVariable.WaveSignals(WaveSlot) And 1 Then

                    WaveVoltsPerDivCH1Knob(WaveSlot).Width = 66.5
                    WaveVoltsPerDivCH1Knob(WaveSlot).Height = LineHeightCurrent / 3
                    WaveVoltsPerDivCH1Knob(WaveSlot).Padding = New Thickness(1, 1, 1, 1)
                    WaveVoltsPerDivCH1Knob(WaveSlot).Margin = New Thickness(40, LineOffset(WaveSlot) + LineHeightCurrent / 5, 0, 0)

                    Form1.WaveGrid.Children.Add(WaveVoltsPerDivCH1Knob(WaveSlot))


                    WaveOffsetCH1Knob(WaveSlot).Width = 66.5
                    WaveOffsetCH1Knob(WaveSlot).Height = LineHeightCurrent / 3
                    WaveOffsetCH1Knob(WaveSlot).Padding = New Thickness(1, 1, 1, 1)
                    WaveOffsetCH1Knob(WaveSlot).Margin = New Thickness(106.5, LineOffset(WaveSlot) + LineHeightCurrent / 5, 0, 0)


                    Form1.WaveGrid.Children.Add(WaveOffsetCH1Knob(WaveSlot))
                End If

                If SavedVariable.WaveSignals(WaveSlot) And 2 Then

                    WaveVoltsPerDivCH2Knob(WaveSlot).Width = 66.5
                    WaveVoltsPerDivCH2Knob(WaveSlot).Height = LineHeightCurrent / 3
                    WaveVoltsPerDivCH2Knob(WaveSlot).Padding = New Thickness(1, 1, 1, 1)
                    WaveVoltsPerDivCH2Knob(WaveSlot).Margin = New Thickness(40, LineOffset(WaveSlot) + LineHeightCurrent * 3 / 5, 0, 0)

                    Form1.WaveGrid.Children.Add(WaveVoltsPerDivCH2Knob(WaveSlot))


                    WaveOffsetCH2Knob(WaveSlot).Width = 66.5
                    WaveOffsetCH2Knob(WaveSlot).Height = LineHeightCurrent / 3
                    WaveOffsetCH2Knob(WaveSlot).Padding = New Thickness(1, 1, 1, 1)
                    WaveOffsetCH2Knob(WaveSlot).Margin = New Thickness(106.5, LineOffset(WaveSlot) + LineHeightCurrent * 3 / 5, 0, 0)


                    Form1.WaveGrid.Children.Add(WaveOffsetCH2Knob(WaveSlot))
                End If

                ' The slider covers 0 to 12 in steps of 1 and snaps to ticks. It is reset to 3 on
                ' every arrange, replacing any earlier position, and sits at x 58, halfway down
                ' the row.
                WaveVoltsPerDivControl(WaveSlot).Maximum = 12
                WaveVoltsPerDivControl(WaveSlot).Minimum = 0
                WaveVoltsPerDivControl(WaveSlot).Width = 100
                WaveVoltsPerDivControl(WaveSlot).Value = 3
                WaveVoltsPerDivControl(WaveSlot).VerticalAlignment = Windows.VerticalAlignment.Stretch

                WaveVoltsPerDivControl(WaveSlot).SmallChange = 1
                WaveVoltsPerDivControl(WaveSlot).IsSnapToTickEnabled = True

                WaveVoltsPerDivControl(WaveSlot).TickPlacement = Windows.Controls.Primitives.TickPlacement.BottomRight

                WaveVoltsPerDivControl(WaveSlot).Orientation = System.Windows.Controls.Orientation.Horizontal
                WaveVoltsPerDivControl(WaveSlot).Width = 100
                WaveVoltsPerDivControl(WaveSlot).Margin = New Thickness(58, LineOffset(WaveSlot) + LineHeightCurrent / 2, 0, 0)


                Dim outerglow5 As New System.Windows.Media.Effects.DropShadowEffect
                outerglow5.ShadowDepth = 0

                outerglow5.BlurRadius = 5

                outerglow5.Opacity = 1

                outerglow5.Color = System.Windows.Media.Colors.Black
                outerglow5.Freeze()

                WaveVoltsPerDivControl(WaveSlot).Effect = Nothing

                WaveVoltsPerDivControl(WaveSlot).UpdateLayout()


                ' The gradient axis runs from y -1 to y 2, so offset 0.5 lands at mid-height and
                ' 0.6 at about 80 % of the height. The top half is clear, the bottom fifth is
                ' black, and the band between blends from one to the other.
                br = New System.Windows.Media.LinearGradientBrush
                br.StartPoint = New System.Windows.Point(0.45, -1)
                br.EndPoint = New System.Windows.Point(0.55, 2)

                br.GradientStops.Clear()
                br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Transparent, 0.0))
                br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Transparent, 0.5))
                br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 0.6))
                br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Black, 1.0))

                br.Opacity = 1

                br.Freeze()

                WaveVoltsPerDivControl(WaveSlot).Background = br

                WaveVoltsPerDivControl(WaveSlot).Visibility = 0   'visible




            Else

                WaveVoltsPerDivControl(WaveSlot).Visibility = Windows.Visibility.Hidden
            End If

            LogTime("Analog Volts Trigger Offset slider")

            WaveVoltsOffsetControl(WaveSlot).Visibility = Windows.Visibility.Hidden
            ' The trigger level slider is set up only when licensed, is added to every row, and is
            ' shown only on type 100 rows. It is h/2 tall starting at h/4, so it is
            ' centred on the row. Unlicensed, it stays Hidden and is not added.
            If CheckLicense = True Then


                ' The level covers -10 to 10. With both step and tick frequency at 0.01 and
                ' snapping on, any value is rounded to the nearest hundredth. Every row starts
                ' from the same GlobalTriggerLevel.
                WaveVoltsOffsetControl(WaveSlot).Maximum = 10
                WaveVoltsOffsetControl(WaveSlot).Minimum = -10
                WaveVoltsOffsetControl(WaveSlot).Value = GlobalTriggerLevel
                WaveVoltsOffsetControl(WaveSlot).Height = LineHeightCurrent / 2
                WaveVoltsOffsetControl(WaveSlot).VerticalAlignment = Windows.VerticalAlignment.Stretch

                WaveVoltsOffsetControl(WaveSlot).SmallChange = 0.01
                WaveVoltsOffsetControl(WaveSlot).TickFrequency = 0.01


                WaveVoltsOffsetControl(WaveSlot).IsSnapToTickEnabled = True


                WaveVoltsOffsetControl(WaveSlot).Orientation = System.Windows.Controls.Orientation.Vertical
                WaveVoltsOffsetControl(WaveSlot).Width = 20
                WaveVoltsOffsetControl(WaveSlot).Margin = New Thickness(174, LineOffset(WaveSlot) + LineHeightCurrent / 4, 0, 0)

                Dim outerglow6 As New System.Windows.Media.Effects.DropShadowEffect
                outerglow6.ShadowDepth = 0

                outerglow6.BlurRadius = 5

                outerglow6.Opacity = 1

                outerglow6.Color = System.Windows.Media.Colors.Black
                outerglow6.Freeze()

                WaveVoltsOffsetControl(WaveSlot).Effect = Nothing

                Form1.WaveGrid.Children.Add(WaveVoltsOffsetControl(WaveSlot))

                If SavedVariable.BusType(WaveSlot) = 100 Then
                    WaveVoltsOffsetControl(WaveSlot).Visibility = Windows.Visibility.Visible

                Else
                    WaveVoltsOffsetControl(WaveSlot).Visibility = Windows.Visibility.Hidden
                End If
            End If

            ' This runs inside the loop, once per in-use slot. When no slot is in use, the jump to
            ' Timeline skips it and YWindowBorder keeps its previous visibility.
            Form1.YWindowBorder.Visibility = Windows.Visibility.Collapsed

            '################ SPECTRUM
            LogTime("Spectrum  sliders")

            ' Type 300 rows get the same two knob positions as analog CH1. Below them comes a
            ' block of mode buttons, starting at offset + h/5 + h/3, which is the knobs' bottom
            ' edge.
            If SavedVariable.BusType(WaveSlot) = 300 Then

                Dim analog_grid As Primitives.UniformGrid


                analog_grid = New Primitives.UniformGrid
                analog_grid.Rows = 2
                analog_grid.Margin = New Thickness(43, LineOffset(WaveSlot), 174, LineOffset(WaveSlot) + LineHeightCurrent)

                WaveScaleSpectrumKnob(WaveSlot).Width = 66.5
                WaveScaleSpectrumKnob(WaveSlot).Height = LineHeightCurrent / 3
                WaveScaleSpectrumKnob(WaveSlot).Padding = New Thickness(1, 1, 1, 1)
                WaveScaleSpectrumKnob(WaveSlot).Margin = New Thickness(40, LineOffset(WaveSlot) + LineHeightCurrent / 5, 0, 0)

                Form1.WaveGrid.Children.Add(WaveScaleSpectrumKnob(WaveSlot))


                WaveOffsetSpectrumKnob(WaveSlot).Width = 66.5
                WaveOffsetSpectrumKnob(WaveSlot).Height = LineHeightCurrent / 3
                WaveOffsetSpectrumKnob(WaveSlot).Padding = New Thickness(1, 1, 1, 1)
                WaveOffsetSpectrumKnob(WaveSlot).Margin = New Thickness(106.5, LineOffset(WaveSlot) + LineHeightCurrent / 5, 0, 0)


                Form1.WaveGrid.Children.Add(WaveOffsetSpectrumKnob(WaveSlot))

                Dim tspaceGap As Integer
                Dim tspaceLeft As Integer
                Dim tspaceWide As Integer
                Dim tspaceCenter As Double
                Dim tspaceRight As Double
                Dim tspaceHeight As Integer
                Dim tspaceVertical As Integer
                Dim tstartVerticalButtons As Single

                ' Let W be ANALOG_CONTROL_WIDTH. The block's left edge is 40 + 10 = 50 and Auto
                ' spans W - 20. The two columns below are each (W - 30) / 2 wide with a 10 px gap,
                ' so together they take (W - 30) + 10 = W - 20, exactly Auto's width. Buttons are
                ' 15 px tall with 3 px between them, a pitch of 18.
                tspaceGap = 10
                tspaceLeft = 40 + tspaceGap
                tspaceWide = ANALOG_CONTROL_WIDTH - tspaceGap - tspaceGap
                tspaceCenter = (ANALOG_CONTROL_WIDTH - tspaceGap - tspaceGap - tspaceGap) / 2
                tspaceRight = 106.5

                tspaceHeight = 15
                tspaceVertical = 3

                tstartVerticalButtons = LineOffset(WaveSlot) + LineHeightCurrent / 5 + LineHeightCurrent / 3

                ' Auto fills the first line. Normal, Average and Peak then stack in the left
                ' column, each one pitch below the last.
                WaveSpectrumAuto(WaveSlot).Content = "Auto"

                WaveSpectrumAuto(WaveSlot).Width = tspaceWide
                WaveSpectrumAuto(WaveSlot).FontSize = 10


                WaveSpectrumAuto(WaveSlot).Height = tspaceHeight
                WaveSpectrumAuto(WaveSlot).Padding = New Thickness(1, 0, 1, 0)
                WaveSpectrumAuto(WaveSlot).Margin = New Thickness(tspaceLeft, tstartVerticalButtons, 0, 0)

                Form1.WaveGrid.Children.Add(WaveSpectrumAuto(WaveSlot))
                tstartVerticalButtons += tspaceHeight + tspaceVertical

                WaveSpectrumNormal(WaveSlot).Content = "Normal"

                WaveSpectrumNormal(WaveSlot).Width = tspaceCenter
                WaveSpectrumNormal(WaveSlot).FontSize = 10


                WaveSpectrumNormal(WaveSlot).Height = tspaceHeight
                WaveSpectrumNormal(WaveSlot).Padding = New Thickness(1, 0, 1, 0)
                WaveSpectrumNormal(WaveSlot).Margin = New Thickness(tspaceLeft, tstartVerticalButtons, 0, 0)

                Form1.WaveGrid.Children.Add(WaveSpectrumNormal(WaveSlot))
                tstartVerticalButtons += tspaceHeight + tspaceVertical

                WaveSpectrumAverage(WaveSlot).Content = "Average"

                WaveSpectrumAverage(WaveSlot).Width = tspaceCenter
                WaveSpectrumAverage(WaveSlot).FontSize = 10


                WaveSpectrumAverage(WaveSlot).Height = tspaceHeight
                WaveSpectrumAverage(WaveSlot).Padding = New Thickness(1, 0, 1, 0)
                WaveSpectrumAverage(WaveSlot).Margin = New Thickness(tspaceLeft, tstartVerticalButtons, 0, 0)

                Form1.WaveGrid.Children.Add(WaveSpectrumAverage(WaveSlot))
                tstartVerticalButtons += tspaceHeight + tspaceVertical

                WaveSpectrumPeak(WaveSlot).Content = "Peak"

                WaveSpectrumPeak(WaveSlot).Width = tspaceCenter
                WaveSpectrumPeak(WaveSlot).FontSize = 10


                WaveSpectrumPeak(WaveSlot).Height = tspaceHeight
                WaveSpectrumPeak(WaveSlot).Padding = New Thickness(1, 0, 1, 0)
                WaveSpectrumPeak(WaveSlot).Margin = New Thickness(tspaceLeft, tstartVerticalButtons, 0, 0)

                Form1.WaveGrid.Children.Add(WaveSpectrumPeak(WaveSlot))

                ' The right column restarts two pitches (15 + 15 + 3 + 3 = 36) below the block
                ' top, level with Average. It moves right by one column plus the gap; tspaceLeft
                ' is Integer, so that sum is rounded. Example: h = 291.9 gives lines at offset +
                ' 155.7, 173.7, 191.7 and 209.7, with Volts beside Average and dB beside Peak.
                tstartVerticalButtons = LineOffset(WaveSlot) + LineHeightCurrent / 5 + LineHeightCurrent / 3 + tspaceHeight + tspaceHeight + tspaceVertical + tspaceVertical

                tspaceLeft += tspaceCenter + tspaceGap

                WaveSpectrumVolts(WaveSlot).Content = "Volts"

                WaveSpectrumVolts(WaveSlot).Width = tspaceCenter
                WaveSpectrumVolts(WaveSlot).FontSize = 10


                WaveSpectrumVolts(WaveSlot).Height = tspaceHeight
                WaveSpectrumVolts(WaveSlot).Padding = New Thickness(1, 0, 1, 0)
                WaveSpectrumVolts(WaveSlot).Margin = New Thickness(tspaceLeft, tstartVerticalButtons, 0, 0)

                Form1.WaveGrid.Children.Add(WaveSpectrumVolts(WaveSlot))
                tstartVerticalButtons += tspaceHeight + tspaceVertical

                WaveSpectrumdB(WaveSlot).Content = "dB"

                WaveSpectrumdB(WaveSlot).Width = tspaceCenter
                WaveSpectrumdB(WaveSlot).FontSize = 10


                WaveSpectrumdB(WaveSlot).Height = tspaceHeight
                WaveSpectrumdB(WaveSlot).Padding = New Thickness(1, 0, 1, 0)
                WaveSpectrumdB(WaveSlot).Margin = New Thickness(tspaceLeft, tstartVerticalButtons, 0, 0)

                Form1.WaveGrid.Children.Add(WaveSpectrumdB(WaveSlot))

            Else

            End If

        Next


' Reached after the last slot, or straight from the no-rows jump. From here on nothing depends on
' LineHeight or LineOffset.
Timeline:
        '################ TIMELINE
        LogTime("TIMELINE")


        ' The timestamp bar and XWindow follow PaintGrid's measured width, so they line up with
        ' the graph strips above.
        Form1.Timestamp.Width = Form1.PaintGrid.ActualWidth
        Form1.XWindow.Width = Form1.PaintGrid.ActualWidth


        ' One frozen green-to-red brush at 50 % opacity is shared by both sliders. A frozen brush
        ' can be set on several elements at once.
        br = New System.Windows.Media.LinearGradientBrush
        br.StartPoint = New Windows.Point(0, 0)
        br.EndPoint = New Windows.Point(1, 0)

        br.GradientStops.Clear()
        br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Green, 0.0))
        br.GradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.Colors.Red, 1))


        br.Opacity = 0.5

        br.Freeze()
        Form1.SizeScroll.Background = br
        Form1.SpeedScroll.Background = br

        ' This is called after every row control has been re-added, with the same CurrentWaveline
        ' that the loop compared against WaveOrder.
        HighlightWaveline(CurrentWaveline)


        LogTime("color")


        Dim outerglow7 As New System.Windows.Media.Effects.DropShadowEffect
        outerglow7.ShadowDepth = 0

        outerglow7.BlurRadius = 10

        outerglow7.Freeze()

        ' The cursor and trigger colour menus show their current colour from SavedConfig as their
        ' background. The digital and analog colour items below get fixed black or white
        ' backgrounds with contrasting text.
        Form1.X1ColorMenu.Background = New System.Windows.Media.SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor))
        Form1.X1ColorMenu.Effect = Nothing

        Form1.X2ColorMenu.Background = New System.Windows.Media.SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor))
        Form1.X2ColorMenu.Effect = Nothing

        Form1.TriggerColorMenu.Background = New System.Windows.Media.SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.TriggerColor))
        Form1.TriggerColorMenu.Effect = Nothing

        Form1.DigitalColorBlackMenu.Background = Brushes.Black
        Form1.DigitalColorBlackMenu.Foreground = Brushes.White
        Form1.DigitalColorBlackMenu.Effect = Nothing

        Form1.DigitalColorWhiteMenu.Background = Brushes.White
        Form1.DigitalColorWhiteMenu.Foreground = Brushes.Black
        Form1.DigitalColorWhiteMenu.Effect = Nothing

        Form1.AnalogColorBlackMenu.Background = Brushes.Black
        Form1.AnalogColorBlackMenu.Foreground = Brushes.White
        Form1.AnalogColorBlackMenu.Effect = Nothing

        Form1.AnalogColorWhiteMenu.Background = Brushes.White
        Form1.AnalogColorWhiteMenu.Foreground = Brushes.Black
        Form1.AnalogColorWhiteMenu.Effect = Nothing

        LogTime("control")

        ' The slider values are restored before the labels below read them through
        ' RateAtSliderTick and SizeAtSliderTick. In the other order, the labels would describe the
        ' old slider positions.
        Form1.SpeedScroll.Value = SavedVariable.SpeedScrollValue
        Form1.SizeScroll.Value = SavedVariable.SizeScrollValue

        Form1.CompressMenu.IsChecked = SavedVariable.CompressionOn
        Form1.ExternalClockingMenu.IsChecked = SavedVariable.ExternalClockingOn

        ' The saved logic threshold and the signal generator setup are re-applied on every
        ' arrange, not only at start-up.
        Acquire.SetLogicThreshold(SavedVariable.DigitalLogicThreshold)

        RxControlPanel.SetupSigGenAnalog()

        ' Both HF reject items are disabled when the rate for the saved index is above
        ' 100,000,000, and enabled at or below that. Their checked states are still set further
        ' down either way.
        If SampleRateGivenIndex(SavedVariable.Rate_Renamed) > 100000000 Then
            Form1.HFRejectMenu.IsEnabled = False
            Form1.HFRejectDisabledMenu.IsEnabled = False
        Else
            Form1.HFRejectMenu.IsEnabled = True
            Form1.HFRejectDisabledMenu.IsEnabled = True
        End If

        ' Exactly one of the three gate items ends up checked: Off when GateOn is False, otherwise
        ' High or Low according to GateHigh.
        If SavedVariable.GateOn Then
            If SavedVariable.GateHigh Then
                Form1.GateOffMenu.IsChecked = False
                Form1.GateOnHighMenu.IsChecked = True
                Form1.GateOnLowMenu.IsChecked = False
            Else
                Form1.GateOffMenu.IsChecked = False
                Form1.GateOnHighMenu.IsChecked = False
                Form1.GateOnLowMenu.IsChecked = True
            End If
        Else
            Form1.GateOffMenu.IsChecked = True
            Form1.GateOnHighMenu.IsChecked = False
            Form1.GateOnLowMenu.IsChecked = False
        End If
        ' HFReject checks exactly one of its two menu items.
        If SavedVariable.HFReject Then
            Form1.HFRejectMenu.IsChecked = True
            Form1.HFRejectDisabledMenu.IsChecked = False
        Else
            Form1.HFRejectMenu.IsChecked = False
            Form1.HFRejectDisabledMenu.IsChecked = True
        End If


        ' External clocking disables and hides the speed slider, labels the panel "External Clock"
        ' and empties the time menu. Internal clocking enables and shows the slider again.
        If SavedVariable.ExternalClockingOn = True Then
            Form1.ExternalClockingMenu.IsChecked = True
            Form1.InternalClockingMenu.IsChecked = False
            Form1.SpeedScroll.IsEnabled = False

            Form1.SpeedScroll.Visibility = Windows.Visibility.Hidden


            Form1.SpeedPanelLabel.Content = "External Clock"
            Form1.TimeMenu.Content = ""

        Else
            Form1.ExternalClockingMenu.IsChecked = False
            Form1.InternalClockingMenu.IsChecked = True
            Form1.SpeedScroll.IsEnabled = True

            ' Str puts a leading space before a non-negative number, so a rate of 100 gives "
            ' 100Msps".
            Form1.SpeedPanelLabel.Content = Str(RateAtSliderTick(Form1.SpeedScroll.Value)) & "Msps"
            Form1.SpeedScroll.Visibility = Windows.Visibility.Visible

            ' The minimum capture time is the size tick divided by the rate tick using integer
            ' division (\). It is in seconds because millions of samples over millions per second
            ' cancel. Example: 200 and 100 give 2; 50 and 100 give 0.
            Form1.TimeMenu.Content = "Minimum Capture Time: " & _
                    Str(SizeAtSliderTick(Form1.SizeScroll.Value) \ RateAtSliderTick(Form1.SpeedScroll.Value)) & _
                     " seconds"

        End If
        ' The size label's unit depends on compression: "M edges" when it is on, "M samples" when
        ' it is off.
        If SavedVariable.CompressionOn = True Then
            Form1.CompressMenu.IsChecked = True
            Form1.CompressionOffMenu.IsChecked = False
            Form1.SizePanelLabel.Content = Str(SizeAtSliderTick(Form1.SizeScroll.Value)) & "M edges"

        Else
            Form1.CompressMenu.IsChecked = False
            Form1.CompressionOffMenu.IsChecked = True
            Form1.SizePanelLabel.Content = Str(SizeAtSliderTick(Form1.SizeScroll.Value)) & "M samples"
        End If

        ' This is built only after both labels are final. Content is an Object, and + with these
        ' string contents concatenates. Examples: " 200M samples@ 100Msps", or " 200M
        ' samples@External Clock" with an external clock.
        Form1.CaptureSettings.Content = Form1.SizePanelLabel.Content + "@" + Form1.SpeedPanelLabel.Content

        ' A Black background checks the Black item, and any other colour checks the White item.
        ' The analog block below follows the same rule.
        If SavedConfig.DigitalBackground = System.Drawing.Color.Black Then
            Form1.DigitalColorBlackMenu.IsChecked = True
            Form1.DigitalColorWhiteMenu.IsChecked = False
        Else
            Form1.DigitalColorBlackMenu.IsChecked = False
            Form1.DigitalColorWhiteMenu.IsChecked = True
        End If

        If SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
            Form1.AnalogColorBlackMenu.IsChecked = True
            Form1.AnalogColorWhiteMenu.IsChecked = False
        Else
            Form1.AnalogColorBlackMenu.IsChecked = False
            Form1.AnalogColorWhiteMenu.IsChecked = True
        End If

        ' Each remaining block copies one SavedConfig flag into menu check state. NormalMode and
        ' TimestampsRelative each drive a pair of items, so exactly one item of each pair is
        ' checked.
        If SavedConfig.GlassOn = True Then
            Form1.GlassMenu.IsChecked = True

        Else
            Form1.GlassMenu.IsChecked = False
        End If

        If SavedConfig.AnalogGridOn = False Then
            Form1.AnalogGridlinesMenu.IsChecked = False
        Else
            Form1.AnalogGridlinesMenu.IsChecked = True
        End If
        If SavedConfig.DigitalGridOn = False Then
            Form1.DigitalGridlinesMenu.IsChecked = False
        Else
            Form1.DigitalGridlinesMenu.IsChecked = True
        End If

        If SavedConfig.NormalMode = True Then
            Form1.AutoMode.IsChecked = False
            Form1.NormalMode.IsChecked = True
        Else
            Form1.AutoMode.IsChecked = True
            Form1.NormalMode.IsChecked = False
        End If

        If SavedConfig.TimestampsRelative = True Then
            Form1.AbsoluteMenu.IsChecked = False
            Form1.RelativeMenu.IsChecked = True
        Else
            Form1.AbsoluteMenu.IsChecked = True
            Form1.RelativeMenu.IsChecked = False
        End If

        If SavedConfig.Persist = True Then
            Form1.PersistMenu.IsChecked = True
        Else
            Form1.PersistMenu.IsChecked = False
        End If

        If SavedConfig.WideLines = True Then
            Form1.WideMenu.IsChecked = True
        Else
            Form1.WideMenu.IsChecked = False
        End If

        If SavedConfig.Vectors = True Then
            Form1.VectorsMenu.IsChecked = True
        Else
            Form1.VectorsMenu.IsChecked = False
        End If

        ' Cleared here on the normal path, including after the no-rows jump. The only other place
        ' it is cleared is the early return before the grids are touched.
        Arranging = False
        LogTime("ArrangeScreen Done")

    End Sub

End Module
