' Builds a WPF list of decoded packets for one window slot, chosen by FORMSET, and links clicks in
' that list to the waveform cursors. DrawPackets clears PPStackPanel and refills it with up to
' 1000 rows, taking packets from NextMatch with or without the saved filter. Each row carries a
' PacketInfo in its Tag and routes MouseDown to PacketDown. PacketDown moves a cursor, recenters
' the waves, marks the packet as X1 or X2 and redraws the list. Per-window state lives in
' SavedVariable arrays indexed by FORMSET: Loaded resets it before the first draw, and Unloaded
' clears it after the control goes away.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PPControl
    ''' <summary>
    ''' Index into every per-window SavedVariable array this control reads or writes. It is declared
    ''' without a type, so it is an Object, and the constructor sets it to slot 0.
    ''' </summary>
    Public FORMSET
    Public VScroll2 As Int32

    Sub New()
        FORMSET = &H0

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The row's Tag holds the packet number and the sample captured when the row was built. The
    ''' packet always becomes StartPacket, which gives it the stronger shadow on the next draw.
    ''' </summary>
    Private Sub PacketDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Input.MouseEventArgs)
        Dim Index As Int32
        Dim x As Int32
        Dim tmpPacketInfo As PacketInfo = DirectCast(eventSender.Tag, PacketInfo)
        Index = tmpPacketInfo.Sample
        SavedVariable.StartPacket(FORMSET) = tmpPacketInfo.Packet
        ' LeftButton is a MouseButtonState, where Released is 0 and Pressed is 1, so this test is
        ' true only while the button is down.
        If (eventArgs.LeftButton) Then
            SavedVariable.TXCursor = Index + 2
            Dim evArgs As Int64 = Globals.SavedVariable.TXCursor
            CenterScreenAroundSample(evArgs)
            DrawWaves()
            ' All four X1 slots are cleared before this window's slot is set, so only one window
            ' shows the X1 marker. The value &HFFFFFFFF is Integer -1, meaning no packet.
            For x = 0 To 3
                SavedVariable.PacketX1(x) = &HFFFFFFFF
            Next
            SavedVariable.PacketX1(FORMSET) = tmpPacketInfo.Packet
        ElseIf (eventArgs.RightButton) Then
            ' The right button mirrors the left-button path, using the TO cursor and the X2 marker
            ' instead.
            SavedVariable.TOCursor = Index + 2
            Dim evArgs As Int64 = Globals.SavedVariable.TOCursor
            CenterScreenAroundSample(evArgs)
            DrawWaves()
            For x = 0 To 3
                SavedVariable.PacketX2(x) = &HFFFFFFFF
            Next
            SavedVariable.PacketX2(FORMSET) = tmpPacketInfo.Packet
        End If
        DrawPackets()
    End Sub
    Public Sub DrawPackets()


        If SavedVariable.PPWindowVisible(FORMSET) = False Then
            Exit Sub
        End If

        Dim i As Int32
        Dim j As Int32
        Dim k As Int32
        Dim m As Int32
        Dim x As Int32
        Dim Index As Int32
        Dim w As Int32
        Dim TagX As Int32

        Dim CodeSpeed As Int32

        Dim packetnum As Int32
        Dim currentPacketY As Int32

        Dim lblIndex As Int32

        Dim PacketInformation As Int32

buildpackets:
        ' Guards against re-entry through the shared DrawInProgress flag. This exit comes before
        ' the Try, so a skipped call does not clear the flag that the running draw still owns.
        If DrawInProgress = True Then
            m = 10
            Exit Sub
        End If
        DrawInProgress = True
        Try


        CRCInit()
        CodeSpeed = 50

        j = 2000000000
        k = 1000
        currentPacketY = 20 * VScroll2 / 12
        x = 2 * VScroll2 / 12
        ' NextMatch searches from the packet after the one it is given, so -1 starts at packet 0.
        packetnum = -1
        TagX = -1
        Index = PacketInformation

        Index = GetTickCount
        w = 0

        PPStackPanel.Children.Clear()

        ' Caps the list at k = 1000 rows. With the filter off, NextMatch gets empty labels and
        ' zero operators.
        For i = 0 To k - 1

            If (SavedVariable.FilterOn(FORMSET) = True) Then
                packetnum = NextMatch(FORMSET, packetnum, SavedVariable.FilterLabel1(FORMSET), SavedVariable.FilterValue1(FORMSET), SavedVariable.FilterOp1(FORMSET), SavedVariable.FilterLabel2(FORMSET), SavedVariable.FilterValue2(FORMSET), SavedVariable.FilterOp2(FORMSET), SavedVariable.FilterLabel3(FORMSET), SavedVariable.FilterValue3(FORMSET), SavedVariable.FilterOp3(FORMSET), SavedVariable.FilterLabel4(FORMSET), SavedVariable.FilterValue4(FORMSET), SavedVariable.FilterOp4(FORMSET), SavedVariable.FilterOperator(FORMSET))
            Else
                packetnum = NextMatch(FORMSET, packetnum, "", "", 0, "", "", 0, "", "", 0, "", "", 0, 0)
            End If


            ' NextMatch signals that no further packet matches by returning -1 (&HFFFFFFFF).
            If (packetnum = &HFFFFFFFF) Then
                Exit For
            End If

            'Draw X1
            If (SavedVariable.PacketX1(FORMSET) = packetnum) Then
                ' Puts a small X1 tag in the list just above the row of the packet that PacketDown
                ' marked, coloured with the configured X cursor colour.
                Dim lblX1 As New Label
                lblX1.Content = "X1"
                lblX1.Background = New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.XCursorColor))
                lblX1.Foreground = Brushes.White
                lblX1.Padding = New Thickness(0)
                lblX1.Margin = New Thickness(0)
                lblX1.FontSize = 6
                PPStackPanel.Children.Add(lblX1)
            End If

            'Draw X2
            If (SavedVariable.PacketX2(FORMSET) = packetnum) Then
                ' Does the same for the X2 marker, using the O cursor colour.
                Dim lblX1 As New Label
                lblX1.Content = "X2"
                lblX1.Background = New SolidColorBrush(MediaColorFromDrawingColor(SavedConfig.OCursorColor))
                lblX1.Foreground = Brushes.White
                lblX1.Padding = New Thickness(0)
                lblX1.Margin = New Thickness(0)
                lblX1.FontSize = 6

                PPStackPanel.Children.Add(lblX1)
            End If

            ' A value of 3 flags the most recently clicked packet so that its cells get a darker,
            ' deeper shadow below.
            If (SavedVariable.StartPacket(FORMSET) = packetnum) Then
                PacketInformation = 3
            Else
                PacketInformation = 0
            End If

            ' Each packet row is a horizontal panel of field cells. Its Tag and MouseDown handler
            ' are how PacketDown learns which packet was clicked.
            Dim stpn = New StackPanel
            stpn.Orientation = Orientation.Horizontal
            stpn.Margin = New Thickness(4)
            stpn.Visibility = Visibility.Visible
            PPStackPanel.Children.Add(stpn)
            Dim objPacketInfo As New PacketInfo
            ' Reads PacketSample as it stands right after this packet's NextMatch call. PacketDown
            ' later uses this value to place the cursor.
            objPacketInfo.Sample = SavedVariable.PacketSample
            objPacketInfo.Packet = packetnum
            stpn.Tag = objPacketInfo
            AddHandler stpn.MouseDown, AddressOf PacketDown

            ' Shows fields 0 through NumberOfFields - 3, so the last two fields are left out. For
            ' example, if NumberOfFields is 5, fields 0, 1 and 2 appear; if it is below 3, the row
            ' has no cells.
            For lblIndex = 0 To NumberOfFields - 3
                ' The control is to be placed.
                m = 0

                Dim stp = New StackPanel
                stp.Orientation = Orientation.Vertical
                stp.Margin = New Thickness(2)
                stp.Visibility = Visibility.Visible
                stpn.Children.Add(stp)

                Dim label = New TextBlock
                label.Text = FieldLabel(lblIndex)
                label.TextAlignment = TextAlignment.Center
                ' WPF uses the first font in this comma list that is installed, which keeps the
                ' columns monospaced.
                label.FontFamily = New FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
                Dim txt = New TextBlock
                txt.Text = FieldValue(lblIndex)
                txt.TextWrapping = TextWrapping.Wrap
                txt.MaxWidth = 400
                txt.TextAlignment = TextAlignment.Center
                txt.FontFamily = New FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
                ' A value of a single space leaves the cell plain. Any other value gets a label
                ' background computed from the label text, plus black-on-white value text.
                If (FieldValue(lblIndex) = " ") Then
                    label.Foreground = Brushes.Black
                Else
                    label.Background = Utils.CalcUniqueColor(FieldLabel(lblIndex))
                    label.Foreground = Brushes.White
                    txt.Background = Brushes.White
                    txt.Foreground = Brushes.Black
                End If

                Dim myDropShadow = New Media.Effects.DropShadowEffect()
                If PacketInformation <> 0 Then
                    myDropShadow.Opacity = 1
                    myDropShadow.ShadowDepth = 5
                    myDropShadow.BlurRadius = 3
                Else
                    myDropShadow.Opacity = 0.5
                    myDropShadow.ShadowDepth = 3
                    myDropShadow.BlurRadius = 3
                End If
                ' Freezing the shadow makes it read-only, which lets WPF use it without tracking
                ' changes.
                myDropShadow.Freeze()

                stp.Effect = myDropShadow
                stp.Effect.Freeze()

                label.Padding = New Thickness(1)
                txt.Padding = New Thickness(1)

                label.Margin = New Thickness(0)
                txt.Margin = New Thickness(0)
                ' The cell shows FieldValue wrapped to 400 pixels, while the tooltip carries
                ' FullFieldValue.
                txt.ToolTip = FullFieldValue(lblIndex)


                stp.Children.Add(label)
                stp.Children.Add(txt)

                w = w + 1

            Next lblIndex

            j = SavedVariable.PacketSample

            packetnum = packetnum + 1

        Next

        Index = GetTickCount
        Finally
            ' Runs even when drawing throws, so a failed draw does not block every later
            ' DrawPackets call.
            DrawInProgress = False
        End Try

    End Sub
    ''' <summary>
    ''' Runs on GotFocus. It reloads the Filter and Search windows if they exist, then recenters the
    ''' waves when this window's highlighted sample range lies completely off screen.
    ''' </summary>
    Private Sub ProtocolDecoderWPFWindow_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        Dim FORMSET0 As Int32
        Dim GetFirst As Int32
        Dim StartWave As Int32
        Dim EndWave As Int32
        Dim Half As Int32
        Dim btn1 As Int32
        FORMSET0 = FORMSET


        If Filter_Renamed Is Nothing Then
            btn1 = 10
        Else
            Filter_Renamed.Filter_Load(Nothing, Nothing)
        End If


        If Search Is Nothing Then
        Else
            Search.SearchWindow_Load(Nothing, Nothing)
        End If


        ' Converts the start and end samples to pixel offsets. With TStartingSample 1000, TScale
        ' 10 and HWaveStart 500, Half is (500 - 1000) / 10 = -50, which is left of the view. When
        ' TScale is 0 or less, both values stay 0 and no recentering happens.
        StartWave = SavedVariable.HWaveStart(FORMSET0) - SavedVariable.TStartingSample
        If SavedVariable.TScale > 0 Then
            Half = StartWave / SavedVariable.TScale
        End If

        EndWave = SavedVariable.HWaveEnd(FORMSET0) - SavedVariable.TStartingSample
        If SavedVariable.TScale > 0 Then
            GetFirst = EndWave / SavedVariable.TScale
        End If

        ' Recenters only when both ends are off the same side: both before the left edge here, or
        ' both beyond the PaintGrid width in the next test.
        If (Half < 0) And (GetFirst < 0) Then
            Dim evArgs = SavedVariable.HWaveStart(FORMSET0)
            CenterScreenAroundSample(evArgs)
            DrawWaves()
        End If

        If (Half > Form1.PaintGrid.ActualWidth) And (GetFirst > Form1.PaintGrid.ActualWidth) Then
            Dim evArgs = SavedVariable.HWaveStart(FORMSET0)
            CenterScreenAroundSample(evArgs)
            DrawWaves()
        End If
        

        If (Half < 0) And (GetFirst > 0) And (GetFirst < Form1.PaintGrid.ActualWidth) Then
        End If
        If (Half > 0) And (Half < Form1.PaintGrid.ActualWidth) Then
        End If
        If (Half > 0) And (Half < Form1.PaintGrid.ActualWidth) And (GetFirst > Form1.PaintGrid.ActualWidth) Then
        End If

    End Sub
    ''' <summary>
    ''' Runs on Unloaded. It marks the window hidden and sets its sample range to -1 before
    ''' DrawWaves repaints. Any exception from UnLoadPackets is caught and dropped, so unloading
    ''' still finishes.
    ''' </summary>
    Private Sub ProtocolDecoderWPFWindow_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Unloaded

        SavedVariable.PPWindowVisible(FORMSET) = False
        SavedVariable.HWaveStart(FORMSET) = -1
        SavedVariable.HWaveEnd(FORMSET) = -1
        SavedVariable.PPWindowVisible(FORMSET) = False

        DrawWaves()
        Try
            UnLoadPackets(FORMSET)
        Catch ex As Exception

        End Try


    End Sub
    Private Sub ProtocolDecoderWPFWindow_Deactivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LostFocus
    End Sub

    ''' <summary>
    ''' Turns the filter off and clears both markers to -1 before the first draw, so the list starts
    ''' unfiltered and unmarked.
    ''' </summary>
    Private Sub ProtocolDecoderWPFWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SavedVariable.FilterOn(FORMSET) = False
        SavedVariable.PacketX1(FORMSET) = &HFFFFFFFF
        SavedVariable.PacketX2(FORMSET) = &HFFFFFFFF

        DrawPackets()
    End Sub

    ''' <summary>
    ''' Payload stored in each row's Tag: the sample recorded when the row was built and its packet
    ''' number.
    ''' </summary>
    Public Class PacketInfo
        Public Sample As Int32
        Public Packet As Int32
    End Class
End Class
