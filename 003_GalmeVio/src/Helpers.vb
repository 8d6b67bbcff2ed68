Partial Module Utils

#Region "Sample rate and size"
    ' The speed slider's ticks in Msps, slowest first. Up to 100 Msps each rate divides the 100 MHz
    ' base clock exactly (Acquire writes 100 MHz / f - 1 as the divider); 200, 300 and 600 are the
    ' over-clocked rates that Acquire selects by TPos.
    Private ReadOnly SpeedTicksMsps() As Integer = {1, 2, 4, 5, 10, 20, 25, 50, 100, 200, 300, 600}
    ' The size slider's ticks in M (1024 x 1024) samples, up to the pod's 16M-sample memory.
    Private ReadOnly SizeTicksM() As Integer = {1, 2, 4, 8, 16}

    Private Function TickIndex(ByVal Tick As Double, ByVal Ticks() As Integer) As Integer
        TickIndex = CInt(Tick)
        If TickIndex < 0 Then TickIndex = 0
        If TickIndex > UBound(Ticks) Then TickIndex = UBound(Ticks)
    End Function

    ''' <summary>
    ''' The sample rate in Msps shown for a speed slider tick.
    ''' </summary>
    Public Function RateAtSliderTick(ByVal Tick As Double) As Integer
        RateAtSliderTick = SpeedTicksMsps(TickIndex(Tick, SpeedTicksMsps))
    End Function

    ''' <summary>
    ''' The rate index (SavedVariable.Rate_Renamed) for a speed slider tick. A rate index is the rate
    ''' in Msps times 10 plus 7, as RunSpeedTest numbers them: 247 is 24 Msps, 17 is 1 Msps.
    ''' </summary>
    Public Function RateIndexAtSliderTick(ByVal Tick As Double) As Integer
        RateIndexAtSliderTick = RateAtSliderTick(Tick) * 10 + 7
    End Function

    ''' <summary>
    ''' The capture size in M (1024 x 1024) samples for a size slider tick.
    ''' </summary>
    Public Function SizeAtSliderTick(ByVal Tick As Double) As Integer
        SizeAtSliderTick = SizeTicksM(TickIndex(Tick, SizeTicksM))
    End Function

    ''' <summary>
    ''' Samples per second for a rate index: 167 gives 16,000,000 and 2007 gives 200,000,000.
    ''' </summary>
    Public Function GetSampleRate(ByVal RateIndex As Integer) As Double
        GetSampleRate = CDbl((RateIndex - 7) \ 10) * 1000000.0
    End Function

    Public Function SampleRateGivenIndex(ByVal RateIndex As Integer) As Double
        SampleRateGivenIndex = GetSampleRate(RateIndex)
    End Function
#End Region

#Region "Colours"
    Public Function MediaColorFromDrawingColor(ByVal C As System.Drawing.Color) As System.Windows.Media.Color
        MediaColorFromDrawingColor = System.Windows.Media.Color.FromArgb(C.A, C.R, C.G, C.B)
    End Function

    ''' <summary>
    ''' A colour that has a name comes back as that named colour, so Colors.Black gives a value equal
    ''' to System.Drawing.Color.Black, which is what ArrangeScreen compares the backgrounds with.
    ''' </summary>
    Public Function DrawingColorFromMediaColor(ByVal C As System.Windows.Media.Color) As System.Drawing.Color
        Dim Named As System.Drawing.Color
        DrawingColorFromMediaColor = System.Drawing.Color.FromArgb(C.A, C.R, C.G, C.B)
        For Each K As System.Drawing.KnownColor In [Enum].GetValues(GetType(System.Drawing.KnownColor))
            Named = System.Drawing.Color.FromKnownColor(K)
            If Not Named.IsSystemColor And Named.ToArgb() = DrawingColorFromMediaColor.ToArgb() Then Return Named
        Next
    End Function
#End Region

#Region "Files"
    ''' <summary>
    ''' Puts Filename first in the recent-file list (galmevio\Recent, F1 to F5), drops an older entry
    ''' for the same file and the oldest beyond five, and refreshes the File menu.
    ''' </summary>
    Public Sub AddRecentFileToList(ByVal Filename As String)
        Dim Recent As New System.Collections.Generic.List(Of String)
        Dim Entry As String
        Dim i As Integer

        Recent.Add(Filename)
        For i = 1 To 5
            Entry = GetSetting("galmevio", "Recent", "F" & i, "")
            If Entry <> "" And String.Compare(Entry, Filename, True) <> 0 Then Recent.Add(Entry)
        Next
        For i = 1 To 5
            If i <= Recent.Count Then
                SaveSetting("galmevio", "Recent", "F" & i, Recent(i - 1))
            Else
                SaveSetting("galmevio", "Recent", "F" & i, "")
            End If
        Next
        FillRecentFileMenu()
    End Sub

    ''' <summary>
    ''' Reads a .usbeerx capture as WriteData writes it: gzip around the serialized SavedVariable,
    ''' followed by the samples AppendSampleData added.
    ''' </summary>
    Public Sub NewReadData(ByVal Filename As String)
        Dim tmpfilename As String = DefaultDataPath & "TMP021169.BIN"
        Dim Samples As Integer
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim stream As System.IO.FileStream

        AddRecentFileToList(Filename)
        SaveFilename = Filename
        SetTitle()

        Form1.Progress.Visibility = System.Windows.Visibility.Visible
        Form1.Progress.Value = 25
        Form1.Status.Content = "Decompressing File"
        DelayMS(50)
        DecompressFile(Filename, tmpfilename)

        Form1.Status.Content = "Loading Header"
        DelayMS(50)
        ' The buffer that exists is the one the samples go into, whatever size the file recorded.
        Samples = SavedVariable.NumberOfSamples
        stream = New System.IO.FileStream(tmpfilename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
        formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Full
        formatter.Binder = New SavedVariableBinder
        Try
            SavedVariable = DirectCast(formatter.Deserialize(stream), SavedVariableType)
        Finally
            stream.Close()
        End Try
        If SavedVariable.Search_AnalogCompare Is Nothing Then Call Init_Search()
        SavedVariable.NumberOfSamples = Samples

        Form1.Progress.Value = 50
        Form1.Status.Content = "Allocating Buffer"
        DelayMS(50)
        UpdateBuffer()

        Form1.Progress.Value = 75
        Form1.Status.Content = "Reading Sample Data"
        DelayMS(50)
        ExtracTBufferFromFile(tmpfilename, SavedVariable.NumberOfSamples)

        Form1.Progress.Value = 100
        Form1.Status.Content = "Ready"
        DelayMS(50)
        Form1.Progress.Visibility = System.Windows.Visibility.Hidden

        ' The flag saved in the file counts for nothing: only the licence turns the pro features on.
        SavedVariable.ProFeaturesEnabled = ThouShaltNotStealOrAreDamnedToHellSweetDreams()
        Form1.TriggerPositionScroll.Value = SavedVariable.TriggerPositionSetting
        SavedVariable.ActualNumberOfSamples = InitCompression(0, SavedVariable.NumberOfSamplesToCapture)

        EvaluateBusses()
        ArrangeScreen()
        DrawWaves()
        InitRXControlPanelFromGlobals()
    End Sub

    ''' <summary>
    ''' Gives the pattern-search tables of every waveline (32 lines x 32 events) their storage.
    ''' </summary>
    Public Sub Init_Search()
        With SavedVariable
            ReDim .Search_AnalogCompare(32, 32)
            ReDim .Search_AnalogEdge(32, 32)
            ReDim .Search_AnalogEdgeHappens(32, 32)
            ReDim .Search_AnalogSignalNameEdge(32, 32)
            ReDim .Search_AnalogSignalNameRange(32, 32)
            ReDim .Search_BetweenOrigin(32, 32)
            ReDim .Search_BusName(32, 32)
            ReDim .Search_Data1(32, 32)
            ReDim .Search_Data2(32, 32)
            ReDim .Search_Data3(32, 32)
            ReDim .Search_Data4(32, 32)
            ReDim .Search_DigitalEdge(32, 32)
            ReDim .Search_DigitalEdgeHappens(32, 32)
            ReDim .Search_DigitalSignalName(32, 32)
            ReDim .Search_DigitalStateCompare(32, 32)
            ReDim .Search_DigitalStatesFrom(32, 32)
            ReDim .Search_DigitalStatesFromMask(32, 32)
            ReDim .Search_DigitalStatesTo(32, 32)
            ReDim .Search_DigitalStatesToMask(32, 32)
            ReDim .Search_EnabledAnalogEdge(32, 32)
            ReDim .Search_EnabledAnalogRange(32, 32)
            ReDim .Search_EnabledBus(32, 32)
            ReDim .Search_EnabledDigitalEdge(32, 32)
            ReDim .Search_EnabledDigitalRange(32, 32)
            ReDim .Search_EnabledTimeRnage(32, 32)
            ReDim .Search_NotData1(32, 32)
            ReDim .Search_NotData2(32, 32)
            ReDim .Search_NotData3(32, 32)
            ReDim .Search_NotData4(32, 32)
            ReDim .Search_String(32, 32)
            ReDim .Search_TimeFrom(32, 32)
            ReDim .Search_TimeFromUnits(32, 32)
            ReDim .Search_TimeTo(32, 32)
            ReDim .Search_TimeToUnits(32, 32)
            ReDim .Search_VoltageFrom(32, 32)
            ReDim .Search_VoltageThreshold(32, 32)
            ReDim .Search_VoltageTo(32, 32)
        End With
    End Sub
#End Region

#Region "Binary export"
    ' The binary exports write samples First to Last as the pod library stores them in a capture
    ' file, with no header.
    Private Sub ExportBinary(ByVal First As Long, ByVal Last As Long)
        Dim dlg As New System.Windows.Forms.SaveFileDialog

        dlg.CheckPathExists = True
        dlg.Filter = "All Files (*.*)|*.*|Binary Files (*.bin)|*.bin"
        dlg.FilterIndex = 2
        If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        If First < 0 Then First = 0
        If Last > SavedVariable.ActualNumberOfSamples - 1 Then Last = SavedVariable.ActualNumberOfSamples - 1
        If Last < First Then Exit Sub
        WaitCursor()
        If System.IO.File.Exists(dlg.FileName) Then System.IO.File.Delete(dlg.FileName)
        AppendBetweenSampleData(dlg.FileName, First, Last - First + 1, 1)
        NoWaitCursor()
    End Sub

    Public Sub ExportAllBinaryRoutine()
        ExportBinary(0, SavedVariable.ActualNumberOfSamples - 1)
    End Sub

    Public Sub ExportCursorsBinaryRoutine()
        ExportBinary(Math.Min(SavedVariable.TXCursor, SavedVariable.TOCursor), Math.Max(SavedVariable.TXCursor, SavedVariable.TOCursor))
    End Sub

    ''' <summary>
    ''' The samples from pixel 0 to the right edge of the grid, as the screen text export takes them.
    ''' </summary>
    Public Sub ExportScreenBinaryRoutine()
        Dim i As Integer = 0
        Dim TempStart As Long = SampleGivenPixel(i)
        i = Form1.PaintGrid.ActualWidth
        Dim TempEnd As Long = SampleGivenPixel(i)
        ExportBinary(Math.Min(TempStart, TempEnd), Math.Max(TempStart, TempEnd))
    End Sub
#End Region

#Region "Screenshots and printing"
    Public printDialog As New System.Windows.Controls.PrintDialog
    ' The overlay the region screenshot is dragged on, and where the drag started.
    Public CropCanvas As System.Windows.Controls.Canvas
    Private CropStart As System.Windows.Point
    Private Cropping As Boolean

    Private Function RenderWindow() As System.Windows.Media.Imaging.RenderTargetBitmap
        Dim Shot As New System.Windows.Media.Imaging.RenderTargetBitmap(CInt(Form1.WholeThing.ActualWidth), CInt(Form1.WholeThing.ActualHeight), 96, 96, System.Windows.Media.PixelFormats.Pbgra32)
        Shot.Render(Form1.WholeThing)
        RenderWindow = Shot
    End Function

    ''' <summary>
    ''' Asks for a file name and saves the picture there as JPEG, PNG or BMP, after its extension.
    ''' </summary>
    Private Sub SavePicture(ByVal Picture As System.Windows.Media.Imaging.BitmapSource)
        Dim dlg As New System.Windows.Forms.SaveFileDialog
        Dim Encoder As System.Windows.Media.Imaging.BitmapEncoder
        Dim fs As System.IO.FileStream

        dlg.CheckPathExists = True
        dlg.Filter = "JPEG Files (*.jpg)|*.jpg|PNG Files (*.png)|*.png|Bitmap Files (*.bmp)|*.bmp"
        dlg.FilterIndex = 1
        If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        Select Case LCase(System.IO.Path.GetExtension(dlg.FileName))
            Case ".png"
                Encoder = New System.Windows.Media.Imaging.PngBitmapEncoder
            Case ".bmp"
                Encoder = New System.Windows.Media.Imaging.BmpBitmapEncoder
            Case Else
                Encoder = New System.Windows.Media.Imaging.JpegBitmapEncoder
        End Select
        Encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(Picture))
        fs = New System.IO.FileStream(dlg.FileName, System.IO.FileMode.Create)
        Encoder.Save(fs)
        fs.Close()
    End Sub

    Public Sub SaveScreenshotMenuRoutine()
        SavePicture(RenderWindow())
    End Sub

    Public Sub crobPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        CropStart = e.GetPosition(Form1.WholeThing)
        Cropping = True
        CropCanvas.CaptureMouse()
    End Sub

    ''' <summary>
    ''' Outlines the region dragged so far over the darkened window.
    ''' </summary>
    Public Sub crobPictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim P As System.Windows.Point
        If Not Cropping Then Exit Sub
        P = e.GetPosition(Form1.WholeThing)
        StartDrawing()
        SetBrushes(System.Windows.Media.Brushes.Black, System.Windows.Media.Brushes.Black, 1)
        DrawRectangle(0, 0, CropCanvas.Width, CropCanvas.ActualHeight)
        SetBrushes(System.Windows.Media.Brushes.White, System.Windows.Media.Brushes.Transparent, 2)
        DrawRectangle(CropStart.X, CropStart.Y, P.X, P.Y)
        FinishDrawing(CropCanvas.Children, 0.5, Nothing)
    End Sub

    ''' <summary>
    ''' Ends the drag: the overlay goes, and the region dragged over is saved as a picture.
    ''' </summary>
    Public Sub crobPictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim P As System.Windows.Point
        Dim Shot As System.Windows.Media.Imaging.RenderTargetBitmap
        Dim X1, Y1, X2, Y2 As Integer

        If Not Cropping Then Exit Sub
        Cropping = False
        P = e.GetPosition(Form1.WholeThing)
        CropCanvas.ReleaseMouseCapture()
        Form1.WholeThing.Children.Remove(CropCanvas)
        Form1.WholeThing.UpdateLayout()

        Shot = RenderWindow()
        X1 = Math.Max(0, CInt(Math.Min(CropStart.X, P.X)))
        Y1 = Math.Max(0, CInt(Math.Min(CropStart.Y, P.Y)))
        X2 = Math.Min(Shot.PixelWidth, CInt(Math.Max(CropStart.X, P.X)))
        Y2 = Math.Min(Shot.PixelHeight, CInt(Math.Max(CropStart.Y, P.Y)))
        If X2 <= X1 Or Y2 <= Y1 Then Exit Sub
        SavePicture(New System.Windows.Media.Imaging.CroppedBitmap(Shot, New System.Windows.Int32Rect(X1, Y1, X2 - X1, Y2 - Y1)))
    End Sub

    ''' <summary>
    ''' Prints the window on one page in the given orientation, scaled to fit the printable area of
    ''' the printer chosen in printDialog.
    ''' </summary>
    Public Sub cmdPrintForm_Click(ByVal Orientation As System.Printing.PageOrientation)
        Dim Page As New System.Windows.Media.DrawingVisual
        Dim Scale As Double
        Dim W As Double = Form1.WholeThing.ActualWidth
        Dim H As Double = Form1.WholeThing.ActualHeight

        printDialog.PrintTicket.PageOrientation = Orientation
        Scale = Math.Min(printDialog.PrintableAreaWidth / W, printDialog.PrintableAreaHeight / H)
        Using dc As System.Windows.Media.DrawingContext = Page.RenderOpen()
            dc.DrawRectangle(New System.Windows.Media.VisualBrush(Form1.WholeThing), Nothing, New System.Windows.Rect(0, 0, W * Scale, H * Scale))
        End Using
        printDialog.PrintVisual(Page, Form1.Title)
    End Sub
#End Region

#Region "Licence and support"
    ''' <summary>
    ''' True when the pod plugged in is registered: the registration key stored by EnterLicenseKey is
    ''' this pod's, and the licence key stored with it is the one issued for that registration key.
    ''' With no pod (demo mode) or no stored keys it is False.
    ''' </summary>
    Public Function ThouShaltNotStealOrAreDamnedToHellSweetDreams() As Boolean
        Dim RegistrationKey As String
        If DemoMode Then Return False
        RegistrationKey = ConvertPodIDToRegistrationKey(USBeePodID)
        If GetSetting("galmevio", "Startup", "RegistrationKey", "") <> RegistrationKey Then Return False
        Return GetSetting("galmevio", "Startup", "LicenseKey", "No Key") = GatherUserInformationAndSendToTORSALOR(RegistrationKey)
    End Function

    ''' <summary>
    ''' Opens a new mail to support with Message as its text, in the user's mail program.
    ''' </summary>
    Public Sub SendEmailToTORSALORInc(ByVal Message As String)
        System.Diagnostics.Process.Start("mailto:support@fenvavik.example?body=" & Uri.EscapeDataString(Message))
    End Sub
#End Region

End Module

''' <summary>
''' My.Application.Info (the program's folder, version, ...) for this WPF program.
''' </summary>
Partial Class Application
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class

''' <summary>
''' Bus type numbers as SavedVariable.BusType holds them.
''' </summary>
Public Class BusClass
    Public Enum BusTypes
        UART = 4
    End Enum
End Class

Public Enum BusType_TYPES
    BusTypeLogic = 0
End Enum

''' <summary>
''' Extends a window's glass frame into its client area. It throws where the desktop has no glass
''' (no dwmapi, or composition off), and the callers then paint a plain background instead.
''' </summary>
Public Class VistaGlassHelper
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
    Private Structure MARGINS
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer
    End Structure

    <System.Runtime.InteropServices.DllImport("dwmapi.dll", PreserveSig:=False)>
    Private Shared Sub DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef Margins As MARGINS)
    End Sub

    ''' <summary>
    ''' The margins are in pixels; -1 on all four makes the whole window glass.
    ''' </summary>
    Public Shared Sub ExtendGlass(ByVal Win As System.Windows.Window, ByVal Left As Integer, ByVal Right As Integer, ByVal Top As Integer, ByVal Bottom As Integer)
        Dim Hwnd As IntPtr = New System.Windows.Interop.WindowInteropHelper(Win).Handle
        Dim Glass As MARGINS
        Glass.Left = Left
        Glass.Right = Right
        Glass.Top = Top
        Glass.Bottom = Bottom
        DwmExtendFrameIntoClientArea(Hwnd, Glass)
        ' The WPF surface must be transparent for the glass to show through.
        System.Windows.Interop.HwndSource.FromHwnd(Hwnd).CompositionTarget.BackgroundColor = System.Windows.Media.Colors.Transparent
    End Sub
End Class
