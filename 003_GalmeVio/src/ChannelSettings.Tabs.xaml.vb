' Code-behind for the channel settings window. Each bus selector's GotFocus handler switches the
' PPOn, PPDefFile, PPBrowse and PPEdit controls on or off together, so those four IsEnabled flags
' are state every handler writes. PPBrowse fills PPDefFile with a file path, and PPEdit passes
' that path to Globals.ShellExecuteAny to open it. ConvertSearchGuiToString reads one
' SearchControl out of ChannelView.SearchStack and turns its enabled conditions into an English
' sentence. Unloading the window stops UpdateTimer.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' These handlers run when a bus selector gets keyboard or mouse focus, not when its value
    ''' changes. The Async, CAN, I2C, I2S, OneWire, Parallel, PS2, Serial, SMBus, SPI and USB
    ''' selectors enable the four PP controls; Custom, Search and NoBus disable them. The last
    ''' selector focused decides the state.
    ''' </summary>
    Private Sub AsyncBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles AsyncBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub CANBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles CANBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub CustomBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles CustomBus.GotFocus
        PPOn.IsEnabled = False
        PPDefFile.IsEnabled = False
        PPBrowse.IsEnabled = False
        PPEdit.IsEnabled = False
    End Sub

    ''' <summary>
    ''' The name says PatternSearch, but the Handles clause ties it to SearchBus, so it runs when
    ''' SearchBus gets focus.
    ''' </summary>
    Private Sub PatternSearch_GotFocus(sender As Object, e As RoutedEventArgs) Handles SearchBus.GotFocus
        PPOn.IsEnabled = False
        PPDefFile.IsEnabled = False
        PPBrowse.IsEnabled = False
        PPEdit.IsEnabled = False
    End Sub

    Private Sub I2CBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles I2CBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub I2SBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles I2SBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub


    ''' <summary>
    ''' NoBus turns off the same four controls as CustomBus and SearchBus, so they can't be used
    ''' while no bus is picked.
    ''' </summary>
    Private Sub NoBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles NoBus.GotFocus
        PPOn.IsEnabled = False
        PPDefFile.IsEnabled = False
        PPBrowse.IsEnabled = False
        PPEdit.IsEnabled = False
    End Sub

    Private Sub OneWireBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles OneWireBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub ParallelBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles ParallelBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub PS2Bus_GotFocus(sender As Object, e As RoutedEventArgs) Handles PS2Bus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub SerialBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub SMBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles SMBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub SPIBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles SPIBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    Private Sub USBBus_GotFocus(sender As Object, e As RoutedEventArgs) Handles USBBus.GotFocus
        PPOn.IsEnabled = True
        PPDefFile.IsEnabled = True
        PPBrowse.IsEnabled = True
        PPEdit.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Stops UpdateTimer when the window unloads, so its ticks don't go on after the window is
    ''' gone.
    ''' </summary>
    Private Sub ChannelSettings_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        UpdateTimer.Stop()

    End Sub

    Private Sub PPOn_Checked(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub PPBrowse_Click(sender As Object, e As RoutedEventArgs) Handles PPBrowse.Click
        ' Any run-time error from here on, such as the dialog failing to open, jumps to
        ' ErrorHandler, which shows a message box and leaves PPDefFile unchanged.
        On Error GoTo ErrorHandler

        Dim filters As String = "All Files (*.*)|*.*|PacketPresenter Definition Files (*.txt)|*.txt"

        ' A Windows Forms dialog is used from this WPF window, so ShowDialog returns a Forms
        ' DialogResult rather than a nullable Boolean.
        Dim fBrowser As New System.Windows.Forms.OpenFileDialog

        fBrowser.CheckPathExists = True
        fBrowser.Filter = filters
        ' FilterIndex counts from 1, so 2 selects the second pair in the filter string, the *.txt
        ' entry, when the dialog opens.
        fBrowser.FilterIndex = 2

        ' PPDefFile changes only when the user confirms with OK. Cancelling keeps the earlier
        ' path.
        If (fBrowser.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Dim pathText As String = fBrowser.FileName
            PPDefFile.Text = pathText

        End If

        ' Leaves before the ErrorHandler label so a good run doesn't fall through to the error
        ' message.
        Exit Sub

ErrorHandler:
        MsgBox("Cant Get the filename for some reason")
        Exit Sub

    End Sub

    Private Sub PPEdit_Click(sender As Object, e As RoutedEventArgs) Handles PPEdit.Click
        Dim tResult As Integer
        Dim tHandle As IntPtr
        Dim tHwndSource As System.Windows.Interop.HwndSource

        ' Gets the Win32 handle of Form1 and wraps it in an HwndSource. Its handle is then used as
        ' the owner window for the shell call, and its composition background is set to
        ' transparent first.
        Dim tHelper As New System.Windows.Interop.WindowInteropHelper(Form1)
        tHandle = tHelper.Handle
        tHwndSource = System.Windows.Interop.HwndSource.FromHwnd(tHandle)
        tHwndSource.CompositionTarget.BackgroundColor = System.Windows.Media.Colors.Transparent
        ' Whatever text PPDefFile holds, whether browsed or typed, is passed with the "open" verb,
        ' so the shell opens the file in the program linked to its type. tResult holds the return
        ' code.
        tResult = Globals.ShellExecuteAny(tHwndSource.Handle.ToInt32, "open", PPDefFile.Text, 0, 0, 1)


    End Sub

    ''' <summary>
    ''' Saving is handed entirely to SaveChannelSettings. This handler adds no checks of its own.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs)
        SaveChannelSettings()

    End Sub

    ''' <summary>
    ''' Builds a sentence from the search at position tIndex, which counts from 1. Clauses come in a
    ''' fixed order: digital edge, analog edge, bus value, digital states, analog range, time range.
    ''' The First flag makes the first active clause start with "If " and the later ones start with
    ''' a joining word. If no clause is active, the result is an empty string.
    ''' </summary>
    Function ConvertSearchGuiToString(tIndex As Integer) As String

        Dim tSearchControl As SearchControl
        ' The function name serves as the result variable. Starting from "" lets each later step
        ' append to it.
        ConvertSearchGuiToString = ""
        ' SearchStack keeps other elements between the search controls, so only even child
        ' positions are read: tIndex 1 gives Children(0), and tIndex 3 gives Children(4). The
        ' child is converted to SearchControl without a check.
        tSearchControl = ChannelView.SearchStack.Children(((tIndex - 1) * 2))  'get search index pair store (only do every other entry in stack)
        Dim First As Boolean
        Dim plurality As String
        Dim plurality2 As String

        First = True

        ' The clause is added only when its checkbox is ticked and the signal list shows a real
        ' name rather than the "pick one" placeholder.
        If (tSearchControl.DigitalEdgeEnable.IsChecked = True) And (tSearchControl.DigitalSignalName.SelectedItem.Content <> "pick one") Then

            If First = False Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & ", and" & vbCrLf & "   "
            Else
                ConvertSearchGuiToString = ConvertSearchGuiToString & "If "
            End If

            First = False
            ConvertSearchGuiToString += tSearchControl.DigitalSignalName.SelectedItem.Content
            ConvertSearchGuiToString = ConvertSearchGuiToString & " has "

            plurality = ""
            ' Val turns the count text into a number. For "3", Str gives " 3" and the plural "s",
            ' giving "3 rising edges". Blank or "0" gives "no ... edges", and "1" gives "a ...
            ' edge". Fractions below 1 and negative values match none of these branches, so no
            ' count word is written.
            If Val(tSearchControl.DigitalEdgeHappens.Text) > 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & Str(Val(tSearchControl.DigitalEdgeHappens.Text))
                plurality = "s"
            ElseIf Val(tSearchControl.DigitalEdgeHappens.Text) = 0 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "no"
                plurality = "s"
            ElseIf Val(tSearchControl.DigitalEdgeHappens.Text) = 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "a"
                plurality = ""
            End If

            ' Index 0 means rising, 1 falling and 2 either. Any other index adds no edge wording.
            If tSearchControl.DigitalEdge.SelectedIndex = 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & " falling edge" & plurality
            ElseIf tSearchControl.DigitalEdge.SelectedIndex = 0 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & " rising edge" & plurality
            ElseIf tSearchControl.DigitalEdge.SelectedIndex = 2 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & " rising or falling edge" & plurality
            End If
        End If

        ' An analog edge after a digital edge is joined with ", or", so the two edges read as
        ' alternatives. The threshold text is copied exactly as typed and followed by "V ".
        If (tSearchControl.AnalogEdgeEnable.IsChecked = True) And (tSearchControl.AnalogSignalNameEdge.SelectedItem.Content <> "pick one") Then

            If First = False Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & ", or" & vbCrLf & "   "
            Else
                ConvertSearchGuiToString = ConvertSearchGuiToString & "If "
            End If
            First = False

            ConvertSearchGuiToString += tSearchControl.AnalogSignalNameEdge.SelectedItem.Content
            ConvertSearchGuiToString = ConvertSearchGuiToString & " has "
            plurality2 = ""
            If Val(tSearchControl.AnalogEdgeHappens.Text) > 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & Str(Val(tSearchControl.AnalogEdgeHappens.Text))
                plurality2 = "s"
            ElseIf Val(tSearchControl.AnalogEdgeHappens.Text) = 0 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "no"
                plurality2 = "s"
            ElseIf Val(tSearchControl.AnalogEdgeHappens.Text) = 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "a"
                plurality2 = ""
            End If

            If tSearchControl.AnalogEdge.SelectedIndex = 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & " falling edge" & plurality2
            ElseIf tSearchControl.AnalogEdge.SelectedIndex = 0 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & " rising edge" & plurality2
            ElseIf tSearchControl.AnalogEdge.SelectedIndex = 2 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & " rising or falling edge" & plurality2
            End If
            ConvertSearchGuiToString = ConvertSearchGuiToString & " at voltage threshold "
            ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.VoltageThreshold.Text
            ConvertSearchGuiToString = ConvertSearchGuiToString & "V "
        End If

        ' The bus clause is joined with ", while", so it reads as a condition that holds during
        ' the edge.
        If (tSearchControl.BusEnable.IsChecked = True) And (tSearchControl.BusName.SelectedItem.Content <> "pick one") Then

            If First = False Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & ", while" & vbCrLf & "   "

            Else
                ConvertSearchGuiToString = ConvertSearchGuiToString & "If "
            End If

            First = False
            ConvertSearchGuiToString += tSearchControl.BusName.SelectedItem.Content
            ConvertSearchGuiToString = ConvertSearchGuiToString & " decoded bus data value "
            ' NotData1 index 0 accepts any value, 1 is an equality test and 2 is its negation. If
            ' Data2 is blank after Trim, only Data1 is shown. Otherwise a range is shown: for
            ' example, index 1 with Data1 "10" and Data2 "20" gives "is from 10 to 20".
            If tSearchControl.NotData1.SelectedIndex = 0 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "is anything "
            ElseIf tSearchControl.NotData1.SelectedIndex = 2 Then

                If Trim(tSearchControl.Data2.Text) = "" Then
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "is not "
                    ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.Data1.Text
                Else
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "is not from "
                    ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.Data1.Text
                    ConvertSearchGuiToString = ConvertSearchGuiToString & " to "
                    ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.Data2.Text
                End If
            ElseIf tSearchControl.NotData1.SelectedIndex = 1 Then
                If Trim(tSearchControl.Data2.Text) = "" Then
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "is "
                    ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.Data1.Text
                Else
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "is from "
                    ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.Data1.Text
                    ConvertSearchGuiToString = ConvertSearchGuiToString & " to "
                    ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.Data2.Text
                End If
            End If
        End If

        ' The state clause appears only when ConvertStringToMaskFrom gives a non-zero mask for
        ' this control, so a From pattern with no bits selected adds nothing.
        If (tSearchControl.DigitalStatesEnable.IsChecked = True) And (ConvertStringToMaskFrom(tSearchControl) <> 0) Then
            If First = False Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & ", while" & vbCrLf & "   "
            Else
                ConvertSearchGuiToString = ConvertSearchGuiToString & "If "
            End If

            First = False
            ConvertSearchGuiToString = ConvertSearchGuiToString & "digital signals "
            ' A non-zero To mask means a change from one pattern to another, so both label rows
            ' are printed with " to " between them. Otherwise only the From row is printed.
            ' DigitalStateCompare index 0 gives "are", and any other index gives "are not".
            If ConvertStringToMaskTo(tSearchControl) <> 0 Then
                If tSearchControl.DigitalStateCompare.SelectedIndex = 0 Then
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "are "
                Else
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "are not "
                End If

                ' The label contents are joined from bit 15 down to bit 00, so the highest signal
                ' comes first in the text.
                ConvertSearchGuiToString += tSearchControl.From15.Content & tSearchControl.From14.Content & tSearchControl.From13.Content & tSearchControl.From12.Content & tSearchControl.From11.Content & tSearchControl.From10.Content & tSearchControl.From09.Content & tSearchControl.From08.Content & tSearchControl.From07.Content & tSearchControl.From06.Content & tSearchControl.From05.Content & tSearchControl.From04.Content & tSearchControl.From03.Content & tSearchControl.From02.Content & tSearchControl.From01.Content & tSearchControl.From00.Content & " to " & tSearchControl.To15.Content & tSearchControl.To14.Content & tSearchControl.To13.Content & tSearchControl.To12.Content & tSearchControl.To11.Content & tSearchControl.To10.Content & tSearchControl.To09.Content & tSearchControl.To08.Content & tSearchControl.To07.Content & tSearchControl.To06.Content & tSearchControl.To05.Content & tSearchControl.To04.Content & tSearchControl.To03.Content & tSearchControl.To02.Content & tSearchControl.To01.Content & tSearchControl.To00.Content
            Else
                If tSearchControl.DigitalStateCompare.SelectedIndex = 0 Then
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "are "
                Else
                    ConvertSearchGuiToString = ConvertSearchGuiToString & "are not "
                End If
                ConvertSearchGuiToString += tSearchControl.From15.Content & tSearchControl.From14.Content & tSearchControl.From13.Content & tSearchControl.From12.Content & tSearchControl.From11.Content & tSearchControl.From10.Content & tSearchControl.From09.Content & tSearchControl.From08.Content & tSearchControl.From07.Content & tSearchControl.From06.Content & tSearchControl.From05.Content & tSearchControl.From04.Content & tSearchControl.From03.Content & tSearchControl.From02.Content & tSearchControl.From01.Content & tSearchControl.From00.Content
            End If
        End If


        ' Unlike the clauses above, there is no check for the "pick one" placeholder here, so
        ' whatever the signal list shows is printed. Compare index 0 gives "is between" and 1
        ' gives "is not between". Any other index prints the two voltages with no verb.
        If tSearchControl.AnalogRangeEnable.IsChecked = True Then
            If First = False Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & ", while" & vbCrLf & "   "
            Else
                ConvertSearchGuiToString = ConvertSearchGuiToString & "If "
            End If

            First = False
            ConvertSearchGuiToString += tSearchControl.AnalogSignalNameRange.SelectedItem.Content
            ConvertSearchGuiToString = ConvertSearchGuiToString & " voltage "
            If tSearchControl.AnalogCompare.SelectedIndex = 0 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "is between "
            End If

            If tSearchControl.AnalogCompare.SelectedIndex = 1 Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "is not between "
            End If

            ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.VoltageFrom.Text
            ConvertSearchGuiToString = ConvertSearchGuiToString & "V and "
            ConvertSearchGuiToString = ConvertSearchGuiToString & tSearchControl.VoltageTo.Text
            ConvertSearchGuiToString = ConvertSearchGuiToString & "V"
        End If

        ' A time range with no other active clause gives just "Anything.", with no times.
        ' Otherwise it adds ", and happens between" with the start and end text, each followed by
        ' its unit from the lists.
        If tSearchControl.TimeRangeEnable.IsChecked = True Then
            If First = True Then
                ConvertSearchGuiToString = ConvertSearchGuiToString & "Anything."
            Else
                ConvertSearchGuiToString = ConvertSearchGuiToString & ", and" & vbCrLf & "   "

                ConvertSearchGuiToString = ConvertSearchGuiToString & "happens between "

                ConvertSearchGuiToString += (tSearchControl.TimeFrom.Text & " ") & tSearchControl.TimeUnitsFrom.SelectedItem.Content

                ConvertSearchGuiToString += (" and " & tSearchControl.TimeTo.Text & " ") & tSearchControl.TimeUnitsTo.SelectedItem.Content

                'time reference
                If tIndex > 1 Then

                    ' A time reference is added only for searches after the first. BetweenOrigin
                    ' index 1 ends the sentence with ".", and any other index adds " from the
                    ' previous event.". The first search gets neither, so its sentence has no
                    ' closing full stop.
                    If tSearchControl.BetweenOrigin.SelectedIndex = 1 Then
                        ConvertSearchGuiToString = ConvertSearchGuiToString & "."
                    Else
                        ConvertSearchGuiToString = ConvertSearchGuiToString & " from the previous event."
                    End If
                End If
            End If
        End If

    End Function

End Class
