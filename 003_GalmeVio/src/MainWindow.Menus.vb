' Handles mouse input on the waveform and overview areas and the main window's menu commands. A
' pointer's X pixel becomes a sample position as TStartingSample + TScale * x, passed through
' Utils.Snap and stored in a shared cursor in SavedVariable. The overview strip maps its width
' onto the whole capture and recenters the view there, shifting TriggerOffset by however far
' TStartingSample moved. Most menu handlers either forward to Utils, Init or Draw routines, or
' change SavedConfig and then call Draw.ArrangeScreen before Draw.DrawWaves. Each handler changes
' shared state first and redraws last, so the redraw always sees the new values.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System
Imports System.Xaml
Imports System.IO
Imports System.Reflection
Imports System.Windows.Media.Effects
Imports System.Runtime.InteropServices
Imports System.Windows.Interop

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Hardware and Interrupt Based Event Handlers"
#End Region

#Region "GUI and Data Events"
    ''' <summary>
    ''' A left press sets the X cursor and a right press sets the O cursor. For example,
    ''' TStartingSample 1000, TScale 2 and a click at x = 50 give 1100 before snapping. The handler
    ''' then highlights and scrolls to the decoded packet that starts at or before the chosen
    ''' cursor.
    ''' </summary>
    Private Sub XWindow_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles XWindow.MouseDown
        Dim ptargs() As String
        Dim screenpoint As Windows.Point
        ' tempXscale stays 0 when neither the left nor the right button is down, so the packet
        ' search below then compares against sample 0.
        Dim tempXscale, tempxscaleO As Long
        Dim XT1, YT1 As Double

        screenpoint = e.GetPosition(XWindow)
        YT1 = screenpoint.Y
        XT1 = screenpoint.X

        If e.LeftButton = MouseButtonState.Pressed Then
            SavedVariable.TXCursor = SavedVariable.TStartingSample + SavedVariable.TScale * XT1
            SavedVariable.TXCursor = Utils.Snap(SavedVariable.TXCursor)
            ' The snapped cursor, not the raw pixel position, is what the packet search compares
            ' against.
            tempXscale = SavedVariable.TXCursor
        ElseIf e.RightButton = MouseButtonState.Pressed Then
            SavedVariable.TOCursor = SavedVariable.TStartingSample + SavedVariable.TScale * XT1
            SavedVariable.TOCursor = Utils.Snap(SavedVariable.TOCursor)
            tempXscale = SavedVariable.TOCursor
        ElseIf e.MiddleButton = MouseButtonState.Pressed Then
        End If

        ' XCursorsOn is set even for a middle press, so any press makes the cursors visible.
        SavedVariable.XCursorsOn = True
        Draw.PlaceCursorsOnDecodeList()

        ' Starting at TotalNumberOfPackets means that if no packet starts after the cursor, the
        ' decrement below selects the last packet.
        Decode.HighlightedPacket = Decode.TotalNumberOfPackets
        ' XT1 is reused here as the packet index, because the mouse position is no longer needed.
        For XT1 = 0 To Decode.TotalNumberOfPackets - 1
            ' Each packet string must contain at least one comma, because the second
            ' comma-separated field is read as the packet's start sample.
            ptargs = Decode.PacketStrings(XT1).Split(",")
            ' Val returns 0 for text that does not begin with a number, so such a packet never
            ' counts as starting after the cursor.
            If Val(ptargs(1)) > tempXscale Then
                Decode.HighlightedPacket = XT1
                Exit For
            End If
        Next XT1
        ' Stepping back one gives the last packet starting at or before the cursor. With starts
        ' 100, 200 and 300 and a cursor at 250, the loop stops at index 2 and this line gives 1. A
        ' cursor at 50 gives -1, which the next lines clamp to the scrollbar minimum.
        Decode.HighlightedPacket -= 1
        ' Clamping to the scrollbar range keeps PPScroll.Value valid when there are no packets or
        ' the cursor lies before the first one.
        If Decode.HighlightedPacket > PPScroll.Maximum Then Decode.HighlightedPacket = PPScroll.Maximum
        If Decode.HighlightedPacket < PPScroll.Minimum Then Decode.HighlightedPacket = PPScroll.Minimum
        PPScroll.Value = Decode.HighlightedPacket

        Draw.DrawWaves()

    End Sub

    ''' <summary>
    ''' While a button is held, the matching cursor follows the pointer just as in MouseDown. In
    ''' every case the hover position is tracked in CurrentCursor, using the same pixel-to-sample
    ''' mapping.
    ''' </summary>
    Private Sub XWindow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles XWindow.MouseMove
        Dim screenpoint As Windows.Point
        Dim tempXscale As Long
        Dim XT1, YT1 As Double
        screenpoint = e.GetPosition(XWindow)
        YT1 = screenpoint.Y
        XT1 = screenpoint.X

        If e.LeftButton = MouseButtonState.Pressed Then
            SavedVariable.TXCursor = SavedVariable.TStartingSample + SavedVariable.TScale * XT1
            SavedVariable.TXCursor = Utils.Snap(SavedVariable.TXCursor)
            SavedVariable.XCursorsOn = True
            Draw.PlaceCursorsOnDecodeList()
            Draw.DrawWaves()
        ElseIf e.RightButton = MouseButtonState.Pressed Then
            SavedVariable.TOCursor = SavedVariable.TStartingSample + SavedVariable.TScale * XT1
            SavedVariable.TOCursor = Utils.Snap(SavedVariable.TOCursor)
            SavedVariable.XCursorsOn = True
            Draw.PlaceCursorsOnDecodeList()
            Draw.DrawWaves()
        ElseIf e.MiddleButton = MouseButtonState.Pressed Then
        End If

        ' The hover cursor is updated on every move, even when no button is pressed.
        CurrentCursor = SavedVariable.TStartingSample + SavedVariable.TScale * XT1
        CurrentCursor = Utils.Snap(CurrentCursor)
        CurrentCursorOn = True

        ' A redraw happens only when the rounded X differs from the last stored X, which limits
        ' redraws during sub-pixel movement.
        If CInt(XT1) <> OldCursorX Then
            Draw.PlaceCursorsOnDecodeList()
            Draw.DrawWaves()
        End If

        OldCursorX = XT1
    End Sub
    ''' <summary>
    ''' Clicking the trigger value resets TriggerOffset to zero and centers the view on the trigger
    ''' sample. It then records the new view with Utils.AddNavigationPoint.
    ''' </summary>
    Private Sub TValue_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles TValue.MouseDown
        SavedVariable.TriggerOffset = 0
        Draw.CenterScreenAroundSample(SavedVariable.TTrigger)
        Draw.DrawWaves()
        Utils.AddNavigationPoint()
    End Sub
    Private Sub OValue_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles OValue.MouseDown
        ' TriggerOffset becomes the distance from the O cursor back to the trigger. For example,
        ' trigger 5000 and O cursor 5300 give -300.
        SavedVariable.TriggerOffset = -SavedVariable.TOCursor + SavedVariable.TTrigger
        Draw.CenterScreenAroundSample(SavedVariable.TOCursor)
        Draw.DrawWaves()
        Utils.AddNavigationPoint()
    End Sub
    Private Sub XValue_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles XValue.MouseDown
        ' This works the same way as the O value handler, but measures from the X cursor.
        SavedVariable.TriggerOffset = -SavedVariable.TXCursor + SavedVariable.TTrigger
        Draw.CenterScreenAroundSample(SavedVariable.TXCursor)
        Draw.DrawWaves()
        Utils.AddNavigationPoint()
    End Sub
    ''' <summary>
    ''' A click on the overview jumps the main view to the matching part of the whole capture and
    ''' starts a drag that MouseMove continues.
    ''' </summary>
    Private Sub Overview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Overview.MouseDown
        Dim screenpoint As Windows.Point
        Dim XT1, YT1, tempdT, tempdT2, tempdT3 As Double
        screenpoint = e.GetPosition(Overview)
        YT1 = screenpoint.Y
        XT1 = screenpoint.X
        tempdT = SavedVariable.TStartingSample
        ' The click's fraction of the overview width scales the total sample count. For example,
        ' 1,000,000 samples, width 500 and x = 125 center on sample 250,000.
        Draw.CenterScreenAroundSample(SavedVariable.ActualNumberOfSamples * (XT1 / Overview.ActualWidth))
        tempdT2 = SavedVariable.TStartingSample
        ' TriggerOffset moves by the opposite of the change in starting sample. For example, a
        ' start moving from 10,000 to 240,000 lowers the offset by 230,000.
        SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (tempdT - tempdT2)
        Draw.DrawWaves()
        OverviewScrolling = True
        WaveButton = 0
        ' The pressed button is recorded as 1, 2 or 4 so that MouseMove keeps scrolling only while
        ' that same button stays down.
        If e.LeftButton = MouseButtonState.Pressed Then
            SavedVariable.OverviewButton = 1
        ElseIf e.RightButton = MouseButtonState.Pressed Then
            SavedVariable.OverviewButton = 2
        ElseIf e.MiddleButton = MouseButtonState.Pressed Then
            SavedVariable.OverviewButton = 4
        End If
        Utils.AddNavigationPoint()
    End Sub
    ''' <summary>
    ''' Keeps the overview drag going while the pointer stays inside the overview and the same
    ''' button is held. Once OverviewScrolling is cleared, only a new MouseDown sets it again.
    ''' </summary>
    Private Sub Overview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Overview.MouseMove
        Dim XTEMP, YTEMP, tempdT, tempdT2, tempdT3 As Double
        Dim screenpoint As Windows.Point
        Dim YT1, XT1 As Double
        screenpoint = e.GetPosition(Overview)
        YT1 = screenpoint.Y
        XT1 = screenpoint.X

        Dim button As Integer

        ' Leaving the overview horizontally or vertically ends the drag for good, even if the
        ' pointer comes back while the button is still down.
        If XT1 < 0 Or XT1 > Overview.ActualWidth Then
            OverviewScrolling = False
        End If

        If YT1 < 0 Or YT1 > Overview.ActualHeight Then
            OverviewScrolling = False
        End If

        ' When no button is pressed, button stays 0 and never matches a recorded code, so the drag
        ' ends.
        If e.LeftButton = MouseButtonState.Pressed Then
            button = 1
        ElseIf e.RightButton = MouseButtonState.Pressed Then
            button = 2
        ElseIf e.MiddleButton = MouseButtonState.Pressed Then
            button = 4
        End If
        If button <> SavedVariable.OverviewButton Then
            OverviewScrolling = False
        End If

        ' This recenters exactly as MouseDown does, including the TriggerOffset correction.
        If OverviewScrolling Then
            tempdT = SavedVariable.TStartingSample
            Draw.CenterScreenAroundSample((SavedVariable.ActualNumberOfSamples) * (XT1 / Overview.ActualWidth))
            tempdT2 = SavedVariable.TStartingSample
            SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (tempdT - tempdT2)
            Draw.DrawWaves()
        End If
    End Sub
    Private Sub Overview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Overview.MouseUp

        OverviewScrolling = False

    End Sub

    ''' <summary>
    ''' The wheel zooms around the middle of PaintGrid and then recenters on the sample under the
    ''' pointer in the overview.
    ''' </summary>
    Private Sub Overview_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles Overview.MouseWheel
        Dim screenpoint As Windows.Point
        Dim XT1, YT1 As Double
        screenpoint = e.GetPosition(Overview)
        YT1 = screenpoint.Y
        XT1 = screenpoint.X

        If e.Delta > 0 Then
            ' The loop runs once per 125 of delta plus once more. A delta of 120 runs only i = 0
            ' and gives one step, while 240 runs i = 0 and 125 and gives two.
            For i = 0 To e.Delta Step 125
                TurnDownElements = True
                Draw.ZoomIn(Form1.PaintGrid.ActualWidth / 2, TimerScrollScaleValue)
            Next i
        Else
            ' A delta of 0 also comes here, and because 0 To 0 runs once, it zooms out one step.
            For i = 0 To e.Delta Step -125
                TurnDownElements = True
                Draw.ZoomOut(Form1.PaintGrid.ActualWidth / 2, TimerScrollScaleValue)
            Next i
        End If
        Dim tempdT1, tempdT2 As Double
        tempdT1 = SavedVariable.TStartingSample
        ' Recentering after the zoom uses the same fraction-of-width mapping and TriggerOffset
        ' correction as a click on the overview.
        Draw.CenterScreenAroundSample((SavedVariable.ActualNumberOfSamples) * (XT1 / Overview.ActualWidth))
        tempdT2 = SavedVariable.TStartingSample
        SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (tempdT1 - tempdT2)
        Draw.DrawWaves()
    End Sub

    Private Sub X1ColorMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles X1ColorMenu.Click
        Dim MyDialog As New System.Windows.Forms.ColorDialog

        ' The dialog opens with the current cursor color, copied channel by channel into a
        ' System.Drawing color.
        MyDialog.Color = System.Drawing.Color.FromArgb(SavedConfig.XCursorColor.A, SavedConfig.XCursorColor.R, SavedConfig.XCursorColor.G, SavedConfig.XCursorColor.B)

        ' The dialog result is not checked, so a cancel stores the color the dialog was opened
        ' with.
        MyDialog.ShowDialog()
        SavedConfig.XCursorColor = MyDialog.Color

        ' ArrangeScreen runs before DrawWaves so the layout is rebuilt with the new color before
        ' the waves are redrawn.
        Draw.ArrangeScreen()
        Draw.DrawWaves()

    End Sub

    ''' <summary>
    ''' This does the same as the X1 color handler for the O cursor color.
    ''' </summary>
    Private Sub X2ColorMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles X2ColorMenu.Click
        Dim MyDialog As New System.Windows.Forms.ColorDialog

        MyDialog.Color = System.Drawing.Color.FromArgb(SavedConfig.OCursorColor.A, SavedConfig.OCursorColor.R, SavedConfig.OCursorColor.G, SavedConfig.OCursorColor.B)

        MyDialog.ShowDialog()
        SavedConfig.OCursorColor = MyDialog.Color

        Draw.ArrangeScreen()
        Draw.DrawWaves()
    End Sub

    ''' <summary>
    ''' This does the same as the X1 color handler for the trigger marker color.
    ''' </summary>
    Private Sub TriggerColorMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles TriggerColorMenu.Click
        Dim MyDialog As New System.Windows.Forms.ColorDialog
        MyDialog.Color = System.Drawing.Color.FromArgb(SavedConfig.TriggerColor.A, SavedConfig.TriggerColor.R, SavedConfig.TriggerColor.G, SavedConfig.TriggerColor.B)

        MyDialog.ShowDialog()
        SavedConfig.TriggerColor = MyDialog.Color

        Draw.ArrangeScreen()
        Draw.DrawWaves()
    End Sub


#End Region

#Region "Menu Item Event Handlers"
    Private Sub SaveAsMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles SaveAsMenu.Click

        Utils.SaveAsMenuRoutine()

    End Sub

    Private Sub SaveMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles SaveMenu.Click

        Utils.SaveMenuRoutine()


    End Sub

    ''' <summary>
    ''' A hidden WebBrowser loads the download page, with message pumping until the load completes.
    ''' The handler then searches the raw body HTML for the product marker text and compares the tag
    ''' that follows it against this assembly's version.
    ''' </summary>
    Private Sub UpdateMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles UpdateMenu.Click
        Dim VersionTag1, VersionTag2, str1, StringToMatch, TempString, TempString2, TempString3 As String
        Dim StartPosition1 As Integer
        Dim MyWebBrowser As System.Windows.Forms.WebBrowser = New System.Windows.Forms.WebBrowser()
        MyWebBrowser.Navigate(New System.Uri("http://www.fenvavik.example/download.htm")) ' navigates to the specified website

        While MyWebBrowser.IsBusy = False   ' Stalls code until the page starts loading
            System.Windows.Forms.Application.DoEvents()
        End While

        While MyWebBrowser.IsBusy = True          ' stalls the code until the page is loaded.
            System.Windows.Forms.Application.DoEvents()
        End While

        ' DomDocument is read late-bound, and the body's HTML markup is taken as one string.
        TempString = CStr(MyWebBrowser.Document.DomDocument.body.innerHTML)
        ' The browser is disposed as soon as the HTML has been copied out.
        MyWebBrowser.Dispose()

        ' The marker contains the &nbsp; entity because the search runs on raw HTML, not on
        ' rendered text.
        StringToMatch = "FenvaVik RX Suite" & "&nbsp;" & "version "
        ' InStr is 1-based and returns 0 when the marker is absent, so the If below is false only
        ' in that case.
        StartPosition1 = InStr(TempString, StringToMatch)
        If StartPosition1 Then
            ' The published tag is the six characters right after the marker, or fewer if the HTML
            ' ends sooner.
            VersionTag2 = Mid(TempString, StartPosition1 + Len(StringToMatch), 6)
            ' The installed version is built as Major.Minor.Revision, leaving out Build. It counts
            ' as current when the six-character published tag starts with it and no further digit
            ' follows.
            VersionTag1 = (System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision)
            StartPosition1 = InStr(VersionTag2, VersionTag1)
            ' With 2.1.4 installed, the tags "2.1.4" and "2.1.4<" count as current. The tag
            ' "2.1.45" does not, because a digit follows. The length test keeps Chars from reading
            ' past the end of the tag.
            If StartPosition1 = 1 AndAlso (Len(VersionTag2) = Len(VersionTag1) OrElse Not Char.IsDigit(VersionTag2.Chars(Len(VersionTag1)))) Then
                ' Year(Today) puts the current year into the notice.
                str1 = "GalmeVio user interface design is Copyright " & Year(Today) & ", TORSALOR, Inc." & vbCrLf & _
                "FenvaVik and PacketPresenter are registered trademarks of TORSALOR, Inc." & vbCrLf & vbCrLf & _
                "Key components of this hardware/software system hold US Patent 7,911,970 with other patents pending." & _
                vbCrLf & vbCrLf & "You are licensed to use this software only on unmodified hardware provided by TORSALOR, Inc. which is enforceable by USA and International laws. Violators will be prosecuted." & vbCrLf & vbCrLf & _
                "www.fenvavik.example" & vbCrLf & "support@fenvavik.example" & vbCrLf & vbCrLf & "You have the most recent version." & vbCrLf & _
                "You have version " & VersionTag1 & " installed."
                MessageBox.Show(str1, "Version Updates", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
            Else
                str1 = "GalmeVio user interface design is Copyright " & Year(Today) & ", TORSALOR, Inc." & vbCrLf & _
                "FenvaVik and PacketPresenter are registered trademarks of TORSALOR, Inc." & vbCrLf & vbCrLf & _
                "Key components of this hardware/software system hold US Patent 7,911,970 with other patents pending." & _
                vbCrLf & vbCrLf & "You are licensed to use this software only on unmodified hardware provided by TORSALOR, Inc. which is enforceable by USA and International laws. Violators will be prosecuted." & vbCrLf & vbCrLf & _
                "www.fenvavik.example" & vbCrLf & "support@fenvavik.example" & vbCrLf & vbCrLf & "A new version is available." & vbCrLf & _
                "You have version " & VersionTag1 & " installed." & vbCrLf & "Downloadable version " & VersionTag2 & _
                " available at www.fenvavik.example."

                ' The exclamation icon marks the update-available case, while the up-to-date case
                ' uses the information icon.
                MessageBox.Show(str1, "Version Updates", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
            End If
        Else
            ' When the marker is not found, only the installed version is reported, built in the
            ' same Major.Minor.Revision form.
            VersionTag1 = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision
            str1 = "You have version " & VersionTag1 & _
               " installed." & vbCrLf & "Could not determine downloadable version at www.fenvavik.example."
            MessageBox.Show(str1, "Version Updates", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
        End If
        ' The waves are redrawn once the message box has closed.
        Draw.DrawWaves()

    End Sub

    ''' <summary>
    ''' This has no Handles clause, so it runs only if the handler is attached elsewhere.
    ''' DefaultDataPath is joined directly to the file name, so it must already end with a path
    ''' separator.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
        Utils.WriteData(DefaultDataPath & "Data.out")
    End Sub

    ''' <summary>
    ''' This reads back the same file that Button2_Click writes, with the same path rule.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
        Utils.ReadData(DefaultDataPath & "Data.out")
    End Sub

#End Region

    ''' <summary>
    ''' Deletes the saved configuration file, then rebuilds the configuration, the glass effect, the
    ''' layout and the waves, in that order.
    ''' </summary>
    Private Sub DefaultColorMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles DefaultColorMenu.Click
        If System.IO.File.Exists(DefaultDataPath & "configRX.bin") Then
            System.IO.File.Delete(DefaultDataPath & "configRX.bin")
        End If
        Init.InitConfig()
        Draw.MakeGlassOnForm1()
        Draw.ArrangeScreen()
        Draw.DrawWaves()
    End Sub

    Private Sub OpenMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles OpenMenu.Click
        Utils.OpenFileMenuRoutine()
    End Sub

    Private Sub ExitMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExitMenu.Click
        Init.EndProgram()
    End Sub

    ''' <summary>
    ''' Although named Checked, this handles Click. It toggles SavedConfig.GlassOn and sets the menu
    ''' check mark to match, so the two never disagree, and then reapplies the glass effect.
    ''' </summary>
    Private Sub GlassMenu_Checked(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles GlassMenu.Click
        If SavedConfig.GlassOn Then
            SavedConfig.GlassOn = False
            Form1.GlassMenu.IsChecked = False
        Else
            SavedConfig.GlassOn = True
            Form1.GlassMenu.IsChecked = True
        End If
        Draw.MakeGlassOnForm1()

    End Sub
    ''' <summary>
    ''' Has no Handles clause and passes a fixed message string to the e-mail routine.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
        SendEmailToTORSALORInc("This is the message")
    End Sub

    ''' <summary>
    ''' Calls Init.LAReInit with 0.
    ''' </summary>
    Private Sub NewMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles NewMenu.Click
        Init.LAReInit(0)
    End Sub

    Private Sub ExportMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportMenu.Click
        Utils.SaveAsMenuRoutineCursorsText()
    End Sub

    Private Sub ExportBussesMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportBussesMenu.Click
        Utils.SaveAsMenuRoutineBusCursorsText()
    End Sub

    Private Sub HelpMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles HelpMenu.Click
    End Sub

    ''' <summary>
    ''' Gets the window's native handle through WindowInteropHelper and HwndSource and passes it as
    ''' the owner to ShellExecuteAny, which opens the manual PDF from the application directory.
    ''' </summary>
    Private Sub ManualMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ManualMenu.Click
        Dim WPFwindowsource As HwndSource
        Dim output As Integer
        Dim tempHandleX As IntPtr
        Dim iWndHandle As New WindowInteropHelper(Form1)
        tempHandleX = iWndHandle.Handle
        WPFwindowsource = HwndSource.FromHwnd(tempHandleX)
        ' This also makes the window's composition background transparent each time the menu runs.
        WPFwindowsource.CompositionTarget.BackgroundColor = Colors.Transparent
        Dim h1 As System.IntPtr = WPFwindowsource.Handle

        ' Retrieve the WPF Wrapper window handle value.
        Dim nHwnd As Integer
        ' ToInt32 throws OverflowException if the handle value does not fit in 32 bits.
        nHwnd = h1.ToInt32()

        Dim verb As String
        verb = "open"
        Dim filename As String
        filename = My.Application.Info.DirectoryPath & "\usbeerxsuitemanual.pdf"
        Dim arguments As String
        ' The Integer 0 is converted implicitly to the string "0".
        arguments = 0

        Dim params As String
        params = 0

        output = ShellExecuteAny(nHwnd, verb, filename, arguments, params, 1)
    End Sub
    Private Sub ScreenshotMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ScreenshotMenu.Click
        Utils.SaveScreenshotMenuRoutine()
    End Sub

    ''' <summary>
    ''' Shows a full-window overlay canvas for choosing a screenshot region. Utils' crop handlers do
    ''' the selection and saving.
    ''' </summary>
    Private Sub ScreenshotRegionMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ScreenshotRegionMenu.Click
        MsgBox("Left Click and drag to select portion of window to save.")
        CropCanvas = New Canvas
        CropCanvas.Width = Form1.Width
        CropCanvas.Height = Form1.ActualHeight
        CropCanvas.Margin = New Thickness(0)
        ' A Transparent background, unlike no background, makes the whole canvas hit-testable, so
        ' drags anywhere over the window reach the crop handlers.
        CropCanvas.Background = Brushes.Transparent
        CropCanvas.Opacity = 1
        AddHandler CropCanvas.MouseDown, AddressOf Utils.crobPictureBox_MouseDown
        AddHandler CropCanvas.MouseMove, AddressOf Utils.crobPictureBox_MouseMove
        ' PreviewMouseUp is a tunneling event, so the release reaches the crop handler before any
        ' child element handles it.
        AddHandler CropCanvas.PreviewMouseUp, AddressOf Utils.crobPictureBox_MouseUp
        WholeThing.Children.Add(CropCanvas)
        CropCanvas.SetValue(Canvas.ZIndexProperty, 0)

        StartDrawing()
        SetBrushes(Brushes.Black, Brushes.Black, 1)
        ' A black rectangle the size of the canvas is drawn with opacity 0.5 to dim the window
        ' while the region is chosen.
        DrawRectangle(0, 0, CropCanvas.Width, CropCanvas.Height)
        FinishDrawing(CropCanvas.Children, 0.5, Nothing)
        CropCanvas.Visibility = Visibility.Visible


    End Sub

    Private Sub AboutMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles AboutMenu.Click
        Dim VersionTag1 As String
        ' The version is built as Major.Minor.Revision, the same form the update check uses.
        VersionTag1 = "GalmeVio Version " & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision
        VersionTag1 = VersionTag1 & vbCrLf & vbCrLf & "GalmeVio user interface design is Copyright " & Year(Today) & ", TORSALOR, Inc." & vbCrLf & _
        "FenvaVik and PacketPresenter are registered trademarks of TORSALOR, Inc." & vbCrLf & vbCrLf & _
        "Key components of this hardware/software system hold US Patent 7,911,970 with other patents pending." & _
        vbCrLf & vbCrLf & "You are licensed to use this software only on unmodified hardware provided by TORSALOR, Inc. which is enforceable by USA and International laws. Violators will be prosecuted." & vbCrLf & vbCrLf & _
        "www.fenvavik.example" & vbCrLf & "support@fenvavik.example"
        MessageBox.Show(VersionTag1, "About GalmeVio", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK, MessageBoxOptions.None)
    End Sub

    ''' <summary>
    ''' Opens the download page with the same window-handle and ShellExecuteAny sequence as
    ''' ManualMenu_Click.
    ''' </summary>
    Private Sub DownloadMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles DownloadMenu.Click
        Dim WPFwindowsource As HwndSource
        Dim output As Integer
        Dim tempHandleX As IntPtr
        Dim iWndHandle As New WindowInteropHelper(Form1)
        tempHandleX = iWndHandle.Handle
        WPFwindowsource = HwndSource.FromHwnd(tempHandleX)
        WPFwindowsource.CompositionTarget.BackgroundColor = Colors.Transparent
        Dim h1 As System.IntPtr = WPFwindowsource.Handle

        ' Retrieve the WPF Wrapper window handle value.
        Dim nHwnd As Integer
        nHwnd = h1.ToInt32()

        Dim verb As String
        verb = "open"
        Dim filename As String
        filename = "http://www.fenvavik.example/download.htm"
        Dim arguments As String
        arguments = 0

        Dim params As String
        params = 0

        output = ShellExecuteAny(nHwnd, verb, filename, arguments, params, 1)
    End Sub

    ''' <summary>
    ''' Opens the support page in the same way as DownloadMenu_Click.
    ''' </summary>
    Private Sub TechSupportMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles TechSupportMenu.Click
        Dim WPFwindowsource As HwndSource
        Dim output As Integer
        Dim tempHandleX As IntPtr
        Dim iWndHandle As New WindowInteropHelper(Form1)
        tempHandleX = iWndHandle.Handle
        WPFwindowsource = HwndSource.FromHwnd(tempHandleX)
        WPFwindowsource.CompositionTarget.BackgroundColor = Colors.Transparent
        Dim h1 As System.IntPtr = WPFwindowsource.Handle

        ' Retrieve the WPF Wrapper window handle value.
        Dim nHwnd As Integer
        nHwnd = h1.ToInt32()

        Dim verb As String
        verb = "open"
        Dim filename As String
        filename = "http://www.fenvavik.example/support.htm"
        Dim arguments As String
        arguments = 0

        Dim params As String
        params = 0

        output = ShellExecuteAny(nHwnd, verb, filename, arguments, params, 1)
    End Sub
    ''' <summary>
    ''' Opens a mailto link in the default mail handler through the same ShellExecuteAny sequence.
    ''' </summary>
    Private Sub FeedbackMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles FeedbackMenu.Click
        Dim WPFwindowsource As HwndSource
        Dim output As Integer
        Dim tempHandleX As IntPtr
        Dim iWndHandle As New WindowInteropHelper(Form1)
        tempHandleX = iWndHandle.Handle
        WPFwindowsource = HwndSource.FromHwnd(tempHandleX)
        WPFwindowsource.CompositionTarget.BackgroundColor = Colors.Transparent
        Dim h1 As System.IntPtr = WPFwindowsource.Handle

        ' Retrieve the WPF Wrapper window handle value.
        Dim nHwnd As Integer
        nHwnd = h1.ToInt32()

        Dim verb As String
        verb = "open"
        Dim filename As String
        filename = "mailto:support@fenvavik.example"
        Dim arguments As String
        arguments = 0

        Dim params As String
        params = 0

        output = ShellExecuteAny(nHwnd, verb, filename, arguments, params, 1)

    End Sub

    ''' <summary>
    ''' The export handlers from here down each forward to one Utils routine and change no state of
    ''' their own.
    ''' </summary>
    Private Sub ExportAllBinaryMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportAllBinaryMenu.Click
        Utils.ExportAllBinaryRoutine()
    End Sub
    Private Sub ExportBinaryMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportBinaryMenu.Click
        Utils.ExportCursorsBinaryRoutine()
    End Sub

    Private Sub ExportBinaryScreenMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportBinaryScreenMenu.Click
        Utils.ExportScreenBinaryRoutine()
    End Sub


    Private Sub ExportAllTextMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportAllTextMenu.Click
        Utils.SaveAsMenuRoutineAllText()
    End Sub

    Private Sub ExportScreenMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportScreenMenu.Click
        Utils.SaveAsMenuRoutineScreenText()
    End Sub

    Private Sub ExportAllBussesMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportAllBussesMenu.Click
        Utils.SaveAsMenuRoutineBusAllText()
    End Sub
    Private Sub ExportBussesScreenMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles ExportBussesScreenMenu.Click
        Utils.SaveAsMenuRoutineBusScreenText()
    End Sub

    Private Sub ViewMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
    End Sub
    ''' <summary>
    ''' The decode list reopens only when it has been collapsed to width 0, and then it comes back
    ''' at 225. A nonzero width is left unchanged and nothing is redrawn.
    ''' </summary>
    Private Sub DecodeListMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles DecodeListMenu.Click
        If SavedConfig.DecoderWidth = 0 Then
            SavedConfig.DecoderWidth = 225
            Draw.ArrangeScreen()
            Draw.DrawWaves()
        End If
    End Sub
    Private Sub DecodeListbox_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

    Private Sub DecodeListbox_MouseRightButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

    Private Sub DecodeExpander_Expanded(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' The new height is PPHeight minus the drag, so dragging up enlarges the panel. For example,
    ''' 300 with a downward drag of 50 gives 250.
    ''' </summary>
    Private Sub GridSplitter2_DragCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles GridSplitter2.DragCompleted
        Dim HeightRX As Integer
        HeightRX = SavedConfig.PPHeight - e.VerticalChange
        If HeightRX < 0 Then HeightRX = 0
        ' The upper bound is checked second, so if the panel is shorter than 200 the negative
        ' bound wins over the zero floor.
        If HeightRX > (Form1.OverallPanel.ActualHeight - 200) Then HeightRX = Form1.OverallPanel.ActualHeight - 200
        SavedConfig.PPHeight = HeightRX
        ClearNext = True
        ' Packets are redrawn with ClearNext set before the screen is rearranged and the waves are
        ' redrawn.
        Draw.DrawAllPackets(Decode.HighlightedPacket)
        Draw.ArrangeScreen()
        Draw.DrawWaves()
    End Sub

    Private Sub GridSplitter1_DragCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles GridSplitter1.DragCompleted
        Dim WidthRX As Integer
        ' The new width is DecoderWidth minus the drag, so dragging left widens the decode list.
        WidthRX = SavedConfig.DecoderWidth - e.HorizontalChange
        If WidthRX < 0 Then WidthRX = 0
        ' At least 200 units are left beyond the wave grid's width. As with the height splitter,
        ' this bound is checked after the zero floor and wins if it is negative.
        If WidthRX > (Form1.OverallPanel.ActualWidth - WaveGrid.ActualWidth - 200) Then WidthRX = Form1.OverallPanel.ActualWidth - WaveGrid.ActualWidth - 200
        SavedConfig.DecoderWidth = WidthRX
        ClearNext = True
        Draw.ArrangeScreen()
        Draw.DrawWaves()
    End Sub

    ''' <summary>
    ''' Each wheel notch scrolls by 100 pixels' worth of samples. For example, TScale 4 moves 400
    ''' samples, and wheel-up moves earlier. Unlike the overview handlers, TriggerOffset is left
    ''' unchanged.
    ''' </summary>
    Private Sub DecodeListBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles DecodeListBox.MouseWheel
        If e.Delta > 0 Then
            SavedVariable.TStartingSample = SavedVariable.TStartingSample - SavedVariable.TScale * 100
            Draw.DrawWaves()
        Else
            SavedVariable.TStartingSample = SavedVariable.TStartingSample + SavedVariable.TScale * 100
            Draw.DrawWaves()
        End If
    End Sub

    Private Sub SetupMenu_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles SetupMenu.Click

    End Sub

End Class
