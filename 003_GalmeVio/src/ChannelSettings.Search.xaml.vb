' Keeps the 32 search-event editors of the channel settings window in step with their checkboxes,
' and copies what they hold into per-channel saved arrays. A timer tick refreshes each editor's
' expander header and turns each option row on or off to match its enable checkbox.
' SaveGUIToVariablesSearch reads every control of each editor into SavedVariable arrays indexed by
' ChangingChannel and a 0-based event index. Each editor's sixteen From and sixteen To state
' labels are packed into a mask and value pair. ConvertSearchToStringFrom and
' ConvertSearchToStringTo go the other way, painting those labels as "1", "0" or "X" from a mask
' and value. Both loops expect the editors to sit at the even positions of
' ChannelView.SearchStack.Children, with each odd position holding something that is not an
' editor.
Imports CustomGalmeVioDecoderRX

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' Runs on every UpdateTimer tick and rewrites all 32 headers and row states each time, so a
    ''' checkbox change shows up within one timer interval rather than at the moment it is clicked.
    ''' </summary>
    Private Sub UpdateTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick

        Dim SearchIteration As Integer
        Dim SearchElement As SearchControl

        ' Event numbers run from 1 to 32, and (n - 1) * 2 maps them onto the even child slots:
        ' event 1 reads child 0 and event 32 reads child 62. Inserting anything else into
        ' SearchStack would shift this mapping for both this loop and the save loop.
        For SearchIteration = 1 To 32
            SearchElement = ChannelView.SearchStack.Children(((SearchIteration - 1) * 2))
            ' Str puts a leading space before a positive number, so the header reads "Event  3 -
            ' ..." with two spaces. The summary text comes from ConvertSearchGuiToString, which
            ' takes the 1-based event number here.
            SearchElement.Event1Expander.Header = "Event " & Str(SearchIteration) & " - " & Me.ConvertSearchGuiToString(SearchIteration)
            ' Each option row's IsEnabled follows its checkbox's IsChecked, so a row whose
            ' checkbox is cleared stays visible but cannot be edited. Its values remain in the
            ' controls and are still saved.
            SearchElement.DigitalEdgeLine.IsEnabled = SearchElement.DigitalEdgeEnable.IsChecked
            SearchElement.AnalogEdgeLine.IsEnabled = SearchElement.AnalogEdgeEnable.IsChecked
            SearchElement.DigitalStatesLine.IsEnabled = SearchElement.DigitalStatesEnable.IsChecked
            SearchElement.BusLine.IsEnabled = SearchElement.BusEnable.IsChecked
            SearchElement.AnalogRangeLine.IsEnabled = SearchElement.AnalogRangeEnable.IsChecked
            SearchElement.TimeRangeLine.IsEnabled = SearchElement.TimeRangeEnable.IsChecked
        Next
    End Sub

    Public Sub SearchExpanded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub
    Public Sub SearchCollapsed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub
    ''' <summary>
    ''' Copies the editors into the SavedVariable arrays for the channel in ChangingChannel,
    ''' overwriting all 32 event slots of that channel. Other channels are not touched, so a caller
    ''' editing several channels must set ChangingChannel and call this once for each channel.
    ''' </summary>
    Public Sub SaveGUIToVariablesSearch()
        Dim iSearch As Integer
        Dim SearchElement As SearchControl
        ' This loop is 0-based, unlike the timer loop, because the saved arrays are indexed from
        ' 0. iSearch * 2 picks the same even child slots: iSearch 0 reads child 0 and iSearch 31
        ' reads child 62.
        For iSearch = 0 To 31
            SearchElement = ChannelView.SearchStack.Children(iSearch * 2)
            ' ComboBox selections are stored as SelectedIndex, so the meaning of each saved number
            ' depends on the item order in the editor's lists. An empty selection is stored as -1.
            SavedVariable.Search_AnalogCompare(ChangingChannel, iSearch) = SearchElement.AnalogCompare.SelectedIndex
            ' CBool collapses the nullable IsChecked into a plain flag. The six flags are saved
            ' whether or not the matching row's fields below are filled in.
            SavedVariable.Search_EnabledDigitalEdge(ChangingChannel, iSearch) = CBool(SearchElement.DigitalEdgeEnable.IsChecked)
            SavedVariable.Search_EnabledAnalogEdge(ChangingChannel, iSearch) = CBool(SearchElement.AnalogEdgeEnable.IsChecked)
            SavedVariable.Search_EnabledDigitalRange(ChangingChannel, iSearch) = CBool(SearchElement.DigitalStatesEnable.IsChecked)
            SavedVariable.Search_EnabledAnalogRange(ChangingChannel, iSearch) = CBool(SearchElement.AnalogRangeEnable.IsChecked)
            SavedVariable.Search_EnabledBus(ChangingChannel, iSearch) = CBool(SearchElement.BusEnable.IsChecked)
            SavedVariable.Search_EnabledTimeRnage(ChangingChannel, iSearch) = CBool(SearchElement.TimeRangeEnable.IsChecked)

            SavedVariable.Search_AnalogEdge(ChangingChannel, iSearch) = SearchElement.AnalogEdge.SelectedIndex
            ' Val reads only the leading numeric part of the text and gives 0 when there is none.
            ' CInt then rounds to even, so "12abc" saves 12, "abc" saves 0 and "2.5" saves 2.
            SavedVariable.Search_AnalogEdgeHappens(ChangingChannel, iSearch) = CInt(Val(SearchElement.AnalogEdgeHappens.Text))
            SavedVariable.Search_AnalogSignalNameEdge(ChangingChannel, iSearch) = SearchElement.AnalogSignalNameEdge.SelectedIndex
            SavedVariable.Search_AnalogSignalNameRange(ChangingChannel, iSearch) = SearchElement.AnalogSignalNameRange.SelectedIndex
            SavedVariable.Search_BetweenOrigin(ChangingChannel, iSearch) = SearchElement.BetweenOrigin.SelectedIndex
            ' The two data fields are kept as raw text with no parsing, unlike the numeric boxes
            ' around them.
            SavedVariable.Search_Data1(ChangingChannel, iSearch) = SearchElement.Data1.Text
            SavedVariable.Search_Data2(ChangingChannel, iSearch) = SearchElement.Data2.Text
            SavedVariable.Search_DigitalEdge(ChangingChannel, iSearch) = SearchElement.DigitalEdge.SelectedIndex
            SavedVariable.Search_DigitalEdgeHappens(ChangingChannel, iSearch) = CInt(Val(SearchElement.DigitalEdgeHappens.Text))
            SavedVariable.Search_DigitalStateCompare(ChangingChannel, iSearch) = SearchElement.DigitalStateCompare.SelectedIndex
            SavedVariable.Search_NotData1(ChangingChannel, iSearch) = SearchElement.NotData1.SelectedIndex
            ' Val always uses a period as the decimal separator and stops at the first character
            ' it cannot read. "1.5e3" therefore saves 1500, while "1,5" saves 1.
            SavedVariable.Search_TimeFrom(ChangingChannel, iSearch) = CSng(Val(SearchElement.TimeFrom.Text))
            SavedVariable.Search_TimeTo(ChangingChannel, iSearch) = CSng(Val(SearchElement.TimeTo.Text))
            SavedVariable.Search_VoltageFrom(ChangingChannel, iSearch) = CSng(Val(SearchElement.VoltageFrom.Text))
            SavedVariable.Search_VoltageThreshold(ChangingChannel, iSearch) = CSng(Val(SearchElement.VoltageThreshold.Text))
            SavedVariable.Search_VoltageTo(ChangingChannel, iSearch) = CSng(Val(SearchElement.VoltageTo.Text))
            ' The time units are stored as separate indexes, apart from the TimeFrom and TimeTo
            ' numbers. Whatever reads these values must combine each number with its unit index to
            ' get an actual time.
            SavedVariable.Search_TimeFromUnits(ChangingChannel, iSearch) = SearchElement.TimeUnitsFrom.SelectedIndex
            SavedVariable.Search_TimeToUnits(ChangingChannel, iSearch) = SearchElement.TimeUnitsTo.SelectedIndex

            ' Each label group becomes two integers: the mask marks which bits are specified, and
            ' the value holds the bits shown as "1". For example, From00 "1", From01 "0" and
            ' From02 to From15 "X" give a mask of 3 and a value of 1.
            SavedVariable.Search_DigitalStatesFromMask(ChangingChannel, iSearch) = ConvertStringToMaskFrom(SearchElement)
            SavedVariable.Search_DigitalStatesFrom(ChangingChannel, iSearch) = ConvertStringToValueFrom(SearchElement)
            SavedVariable.Search_DigitalStatesToMask(ChangingChannel, iSearch) = ConvertStringToMaskTo(SearchElement)
            SavedVariable.Search_DigitalStatesTo(ChangingChannel, iSearch) = ConvertStringToValueTo(SearchElement)

            ' Both signal and bus names are saved from the selected item's Tag rather than its
            ' index. Each combo box must therefore have a selection here, or reading Tag from
            ' SelectedItem fails.
            SavedVariable.Search_DigitalSignalName(ChangingChannel, iSearch) = SearchElement.DigitalSignalName.SelectedItem.Tag
            SavedVariable.Search_BusName(ChangingChannel, iSearch) = SearchElement.BusName.SelectedItem.Tag
            ' iSearch + 1 passes the same 1-based event number that the timer handler uses for the
            ' header, so the saved string matches the text shown in the expander.
            SavedVariable.Search_String(ChangingChannel, iSearch) = ConvertSearchGuiToString((iSearch + 1))
        Next
    End Sub


    ''' <summary>
    ''' Paints the From00 to From15 labels from a 16-bit mask and value, where bit n goes to label
    ''' FromNN. If the mask bit is clear the label shows "X" whatever the value bit is. Otherwise it
    ''' shows "1" or "0" from the value bit. Bits above 15 are ignored. For example, mask 5 and
    ''' value 4 give From00 "0", From01 "X", From02 "1" and "X" on the rest.
    ''' </summary>
    Public Function ConvertSearchToStringFrom(ByVal tElement As SearchControl, ByVal tMask As Integer, ByVal tValue As Integer) As String
        Dim tMaskFactor As Integer
        Dim label As System.Windows.Controls.Label

        tMaskFactor = 1
        label = tElement.From00
        ' The And result is an Integer and is used directly as the condition, so any non-zero
        ' result counts as True. Only the single bit in tMaskFactor is tested.
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 2
        label = tElement.From01
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 4
        label = tElement.From02
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 8
        label = tElement.From03
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 16
        label = tElement.From04
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 32
        label = tElement.From05
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 64
        label = tElement.From06
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 128
        label = tElement.From07
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 256
        label = tElement.From08
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 512
        label = tElement.From09
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 1024
        label = tElement.From10
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 2048
        label = tElement.From11
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 4096
        label = tElement.From12
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 8192
        label = tElement.From13
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 16384
        label = tElement.From14
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        ' 32768 is bit 15, the highest bit covered. It still fits in a positive Integer, so no
        ' sign handling is needed.
        tMaskFactor = 32768
        label = tElement.From15
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If


        ' The result is always an empty string. The method's real work is the label contents it
        ' has just set.
        Return ""
    End Function

    ''' <summary>
    ''' Works the same way as ConvertSearchToStringFrom but paints To00 to To15. For example, mask
    ''' 65535 and value 0 paint all sixteen To labels "0".
    ''' </summary>
    Public Function ConvertSearchToStringTo(ByVal tElement As SearchControl, ByVal tMask As Integer, ByVal tValue As Integer) As String
        Dim tMaskFactor As Integer
        Dim label As System.Windows.Controls.Label

        tMaskFactor = 1
        label = tElement.To00
        ' Checks the mask first, so a value bit that has no matching mask bit never shows up on a
        ' label.
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 2
        label = tElement.To01
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 4
        label = tElement.To02
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 8
        label = tElement.To03
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 16
        label = tElement.To04
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 32
        label = tElement.To05
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 64
        label = tElement.To06
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 128
        label = tElement.To07
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 256
        label = tElement.To08
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 512
        label = tElement.To09
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 1024
        label = tElement.To10
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 2048
        label = tElement.To11
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 4096
        label = tElement.To12
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 8192
        label = tElement.To13
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 16384
        label = tElement.To14
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If

        tMaskFactor = 32768
        label = tElement.To15
        If ((tMask And tMaskFactor)) Then
            If ((tValue And tMaskFactor)) Then
                label.Content = "1"
            Else
                label.Content = "0"
            End If
        Else
            label.Content = "X"
        End If


        Return ""
    End Function

    ''' <summary>
    ''' Rebuilds the To mask from the labels: bit n is set when label ToNN is anything other than
    ''' exactly "X". After ConvertSearchToStringTo has painted a mask, this returns that mask
    ''' limited to 16 bits. For example, painting mask 70000 returns 70000 And 65535, which is 4464.
    ''' </summary>
    Public Function ConvertStringToMaskTo(ByVal tElement As SearchControl) As Integer
        Dim tXRead As Integer = 0
        Dim tMaskFactor As Integer
        Dim label As System.Windows.Controls.Label

        tMaskFactor = 1
        label = tElement.To00
        ' Content is compared as text, so "0", "1" and any other content all count as a specified
        ' bit. Only an exact "X" leaves the bit clear.
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2
        label = tElement.To01
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4
        label = tElement.To02
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8
        label = tElement.To03
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16
        label = tElement.To04
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32
        label = tElement.To05
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 64
        label = tElement.To06
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 128
        label = tElement.To07
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 256
        label = tElement.To08
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 512
        label = tElement.To09
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 1024
        label = tElement.To10
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2048
        label = tElement.To11
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4096
        label = tElement.To12
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8192
        label = tElement.To13
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16384
        label = tElement.To14
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32768
        label = tElement.To15
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        Return tXRead
    End Function

    ''' <summary>
    ''' Same as ConvertStringToMaskTo, but reads the From00 to From15 labels. Its result goes to
    ''' Search_DigitalStatesFromMask.
    ''' </summary>
    Public Function ConvertStringToMaskFrom(ByVal tElement As SearchControl) As Integer
        Dim tXRead As Integer = 0
        Dim tMaskFactor As Integer
        Dim label As System.Windows.Controls.Label

        tMaskFactor = 1
        label = tElement.From00
        ' Builds the mask by ORing in one bit at a time starting from 0, so the order of these
        ' blocks does not change the result.
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2
        label = tElement.From01
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4
        label = tElement.From02
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8
        label = tElement.From03
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16
        label = tElement.From04
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32
        label = tElement.From05
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 64
        label = tElement.From06
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 128
        label = tElement.From07
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 256
        label = tElement.From08
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 512
        label = tElement.From09
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 1024
        label = tElement.From10
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2048
        label = tElement.From11
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4096
        label = tElement.From12
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8192
        label = tElement.From13
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16384
        label = tElement.From14
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32768
        label = tElement.From15
        If (label.Content <> "X") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        Return tXRead
    End Function
    ''' <summary>
    ''' Rebuilds the From value: bit n is set only when label FromNN is exactly "1". Both "0" and
    ''' "X" give 0, so value bits under an "X" are always saved as clear. For example, painting with
    ''' mask 1 and value 3 shows From00 "1" and From01 "X", and this returns 1, not 3.
    ''' </summary>
    Public Function ConvertStringToValueFrom(ByVal tElement As SearchControl) As Integer
        Dim tXRead As Integer = 0
        Dim tMaskFactor As Integer
        Dim label As System.Windows.Controls.Label

        tMaskFactor = 1
        label = tElement.From00
        ' A test for equality with "1" rather than inequality with "0" keeps unspecified bits at
        ' 0. Because of this, the saved value is always a subset of the saved mask.
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2
        label = tElement.From01
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4
        label = tElement.From02
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8
        label = tElement.From03
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16
        label = tElement.From04
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32
        label = tElement.From05
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 64
        label = tElement.From06
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 128
        label = tElement.From07
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 256
        label = tElement.From08
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 512
        label = tElement.From09
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 1024
        label = tElement.From10
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2048
        label = tElement.From11
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4096
        label = tElement.From12
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8192
        label = tElement.From13
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16384
        label = tElement.From14
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32768
        label = tElement.From15
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        Return tXRead
    End Function

    ''' <summary>
    ''' Same as ConvertStringToValueFrom but reads the To00 to To15 labels. Together with
    ''' ConvertStringToMaskTo, it gives the mask and value pair saved as Search_DigitalStatesToMask
    ''' and Search_DigitalStatesTo.
    ''' </summary>
    Public Function ConvertStringToValueTo(ByVal tElement As SearchControl) As Integer
        Dim tXRead As Integer = 0
        Dim tMaskFactor As Integer
        Dim label As System.Windows.Controls.Label

        tMaskFactor = 1
        label = tElement.To00
        ' For example, To00 "1", To01 "X" and To02 "1" with the rest "0" give a value of 5, while
        ' ConvertStringToMaskTo gives 65533 for the same labels.
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2
        label = tElement.To01
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4
        label = tElement.To02
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8
        label = tElement.To03
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16
        label = tElement.To04
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32
        label = tElement.To05
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 64
        label = tElement.To06
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 128
        label = tElement.To07
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 256
        label = tElement.To08
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 512
        label = tElement.To09
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 1024
        label = tElement.To10
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 2048
        label = tElement.To11
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 4096
        label = tElement.To12
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 8192
        label = tElement.To13
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 16384
        label = tElement.To14
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        tMaskFactor = 32768
        label = tElement.To15
        If (label.Content = "1") Then
            tXRead = (tXRead Or tMaskFactor)
        End If

        Return tXRead
    End Function


End Class
