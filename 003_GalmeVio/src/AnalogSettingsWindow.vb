''' <summary>
''' Edits two channels' units, scale slope and scale offset, held in SavedVariable, and lets the
''' user apply, keep or discard the edits. Load snapshots the current values into the Original
''' fields and fills the text boxes. Leaving any of the six boxes calls PrintSamples. Command1
''' writes the boxes into SavedVariable without closing, OK writes them and closes, and Cancel
''' restores the snapshot and closes, with each of the three calling DrawWaves.
''' </summary>
Friend Class AnalogSettingsWindow
    Inherits System.Windows.Forms.Form
    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        ' Restoring from the Load snapshot also undoes any values that Command1 already wrote
        ' during this session, not just unsaved text.
        SavedVariable.CH1Units = OriginalCH1Units
        SavedVariable.CH2Units = OriginalCH2Units
        SavedVariable.CH1ScaleSlope = OriginalCH1ScaleSlope
        SavedVariable.CH2ScaleSlope = OriginalCH2ScaleSlope
        SavedVariable.CH1ScaleOffset = OriginalCH1ScaleOffset
        SavedVariable.CH2ScaleOffset = OriginalCH2ScaleOffset
        Dispose()
        ' DrawWaves runs after Dispose, so the redraw reflects the restored values once the dialog
        ' is gone.
        DrawWaves()
    End Sub

    Private Sub CH1OffsetText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CH1OffsetText.Leave
        ' Each Leave handler only calls PrintSamples; nothing is written to SavedVariable until
        ' Command1 or OK.
        PrintSamples()

    End Sub

    Private Sub CH1ScaleText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CH1ScaleText.Leave
        PrintSamples()

    End Sub

    Private Sub CH1UnitsText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CH1UnitsText.Leave
        PrintSamples()

    End Sub

    Private Sub CH2OffsetText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CH2OffsetText.Leave
        PrintSamples()

    End Sub

    Private Sub CH2ScaleText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CH2ScaleText.Leave
        PrintSamples()

    End Sub

    Private Sub CH2UnitsText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CH2UnitsText.Leave
        PrintSamples()

    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        SavedVariable.CH1Units = CH1UnitsText.Text
        SavedVariable.CH2Units = CH2UnitsText.Text
        ' Val reads the leading numeric part of the text, so "2.5V" gives 2.5 and "abc" or an
        ' empty box gives 0.
        SavedVariable.CH1ScaleSlope = Val(CH1ScaleText.Text)
        SavedVariable.CH2ScaleSlope = Val(CH2ScaleText.Text)
        SavedVariable.CH1ScaleOffset = Val(CH1OffsetText.Text)
        SavedVariable.CH2ScaleOffset = Val(CH2OffsetText.Text)
        DrawWaves()

    End Sub

    Private Sub Dialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' This snapshot must be taken before any edit, since Cancel relies on it to roll back.
        OriginalCH1Units = SavedVariable.CH1Units
        OriginalCH2Units = SavedVariable.CH2Units
        OriginalCH1ScaleSlope = SavedVariable.CH1ScaleSlope
        OriginalCH2ScaleSlope = SavedVariable.CH2ScaleSlope
        OriginalCH1ScaleOffset = SavedVariable.CH1ScaleOffset
        OriginalCH2ScaleOffset = SavedVariable.CH2ScaleOffset

        CH1UnitsText.Text = SavedVariable.CH1Units
        CH2UnitsText.Text = SavedVariable.CH2Units
        ' Str puts a leading space before non-negative numbers, so 2.5 shows as " 2.5"; Val
        ' ignores that space when reading it back.
        CH1ScaleText.Text = Str(SavedVariable.CH1ScaleSlope)
        CH2ScaleText.Text = Str(SavedVariable.CH2ScaleSlope)
        CH1OffsetText.Text = Str(SavedVariable.CH1ScaleOffset)
        CH2OffsetText.Text = Str(SavedVariable.CH2ScaleOffset)
        PrintSamples()

    End Sub

    ''' <summary>
    ''' Identical to Command1 apart from closing the dialog before redrawing.
    ''' </summary>
    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        SavedVariable.CH1Units = CH1UnitsText.Text
        SavedVariable.CH2Units = CH2UnitsText.Text
        SavedVariable.CH1ScaleSlope = Val(CH1ScaleText.Text)
        SavedVariable.CH2ScaleSlope = Val(CH2ScaleText.Text)
        SavedVariable.CH1ScaleOffset = Val(CH1OffsetText.Text)
        SavedVariable.CH2ScaleOffset = Val(CH2OffsetText.Text)
        Dispose()
        DrawWaves()

    End Sub
End Class
