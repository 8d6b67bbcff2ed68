Imports System.Windows.Controls.Primitives

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

#Region "SPI Selection Changed/Value Conversion"
    ''' <summary>
    ''' Change the content of the SPI Bits comboBox for different Number of SPI Bits per frame.
    ''' </summary>
    Private Sub SPIBits_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles SPIBits.SelectionChanged
        ' Items 3 to 8, 16, 24 and 32 are made visible before the Select, so a case that does not
        ' set one of them leaves it shown, whatever an earlier selection hid. Cases 0 to 3 never
        ' set items 3 to 8, so they stay visible for those frame sizes.
        BitCountItem3.Visibility = Windows.Visibility.Visible
        ' The reset leaves BitCountItem1 and 2 untouched, along with ChannelItem9 to 15, 17 to 23
        ' and 25 to 31. For a matched index this does not matter, because every case sets items 9
        ' to 32 itself. For an index of -1, though, those items keep whatever the last matched
        ' case gave them. For example, after case 0 hides 9 to 31, a later -1 shows 16 and 24
        ' again while 9 to 15 stay hidden.
        BitCountItem4.Visibility = Windows.Visibility.Visible
        BitCountItem5.Visibility = Windows.Visibility.Visible
        ' Cases 4 to 7 overwrite ChannelItem6, 7 and 8 inside the Select. So these three resets
        ' decide those items only for cases 0 to 3 and for an unmatched index.
        ChannelItem6.Visibility = Windows.Visibility.Visible
        ChannelItem7.Visibility = Windows.Visibility.Visible
        ChannelItem8.Visibility = Windows.Visibility.Visible
        ' Every case from 0 to 7 sets ChannelItem16, 24 and 32 again, so these three resets only
        ' matter for an unmatched index. Without them, an index of -1 chosen after case 5 would
        ' leave all three hidden, as case 5 sets them.
        ChannelItem16.Visibility = Windows.Visibility.Visible
        ChannelItem24.Visibility = Windows.Visibility.Visible
        ChannelItem32.Visibility = Windows.Visibility.Visible
        ' The index follows the order of the frame-size list as the case comments give it: 32, 16,
        ' 24, 12, 4, 3, 2, 1. Reordering that list, or inserting into it, shifts every case after
        ' the change. An index of -1, when nothing is selected, or one above 7 matches no case and
        ' only gets the reset above.
        Select Case SPIBits.SelectedIndex
            ' Cases 0 to 3 set items 9 to 32 only. The items below 9 stay as the reset above left
            ' them.
            Case 0 'SPI: 32 Bits per Frame
                ' Taken with the reset, a 32-bit frame shows items 3 to 8 and ChannelItem32 and
                ' hides every item from 9 to 31.
                ChannelItem9.Visibility = Windows.Visibility.Hidden
                ' Hidden, unlike Collapsed, keeps an element's slot in WPF layout. A hidden entry
                ' therefore still takes up its space in the list instead of closing the gap.
                ChannelItem10.Visibility = Windows.Visibility.Hidden
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ChannelItem12.Visibility = Windows.Visibility.Hidden
                ChannelItem13.Visibility = Windows.Visibility.Hidden
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Hidden
                ChannelItem16.Visibility = Windows.Visibility.Hidden
                ChannelItem17.Visibility = Windows.Visibility.Hidden
                ChannelItem18.Visibility = Windows.Visibility.Hidden
                ChannelItem19.Visibility = Windows.Visibility.Hidden
                ChannelItem20.Visibility = Windows.Visibility.Hidden
                ChannelItem21.Visibility = Windows.Visibility.Hidden
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Hidden
                ChannelItem24.Visibility = Windows.Visibility.Hidden
                ChannelItem25.Visibility = Windows.Visibility.Hidden
                ChannelItem26.Visibility = Windows.Visibility.Hidden
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Hidden
                ChannelItem29.Visibility = Windows.Visibility.Hidden
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Hidden
                ChannelItem32.Visibility = Windows.Visibility.Visible
            ' Of items 9 to 32, the 16-bit frame keeps 16, 24 and 32 visible. Each other item in
            ' that range is set to Hidden whatever its earlier state.
            Case 1 'SPI: 16 Bits per Frame
                ChannelItem9.Visibility = Windows.Visibility.Hidden
                ChannelItem10.Visibility = Windows.Visibility.Hidden
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ChannelItem12.Visibility = Windows.Visibility.Hidden
                ChannelItem13.Visibility = Windows.Visibility.Hidden
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Hidden
                ' ChannelItem16 and ChannelItem24 are the only items that case 0 hides and case 1
                ' shows. Moving from 32 to 16 bits per frame therefore changes the list at just
                ' these two entries.
                ChannelItem16.Visibility = Windows.Visibility.Visible
                ChannelItem17.Visibility = Windows.Visibility.Hidden
                ChannelItem18.Visibility = Windows.Visibility.Hidden
                ChannelItem19.Visibility = Windows.Visibility.Hidden
                ChannelItem20.Visibility = Windows.Visibility.Hidden
                ChannelItem21.Visibility = Windows.Visibility.Hidden
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Hidden
                ChannelItem24.Visibility = Windows.Visibility.Visible
                ChannelItem25.Visibility = Windows.Visibility.Hidden
                ChannelItem26.Visibility = Windows.Visibility.Hidden
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Hidden
                ChannelItem29.Visibility = Windows.Visibility.Hidden
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Hidden
                ChannelItem32.Visibility = Windows.Visibility.Visible
            ' The visible sets are written out line by line per case rather than computed from the
            ' frame size. Changing which entries a size offers means editing that case's own
            ' lines.
            Case 2 'SPI: 24 Bits per Frame
                ChannelItem9.Visibility = Windows.Visibility.Hidden
                ChannelItem10.Visibility = Windows.Visibility.Hidden
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ChannelItem12.Visibility = Windows.Visibility.Hidden
                ChannelItem13.Visibility = Windows.Visibility.Hidden
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Hidden
                ChannelItem16.Visibility = Windows.Visibility.Hidden
                ChannelItem17.Visibility = Windows.Visibility.Hidden
                ChannelItem18.Visibility = Windows.Visibility.Hidden
                ' ChannelItem19 is the only item from 9 to 23 that the 24-bit frame leaves
                ' visible. Together with 24 and 32, it makes three visible items at 9 or above.
                ChannelItem19.Visibility = Windows.Visibility.Visible
                ChannelItem20.Visibility = Windows.Visibility.Hidden
                ChannelItem21.Visibility = Windows.Visibility.Hidden
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Hidden
                ChannelItem24.Visibility = Windows.Visibility.Visible
                ChannelItem25.Visibility = Windows.Visibility.Hidden
                ChannelItem26.Visibility = Windows.Visibility.Hidden
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Hidden
                ChannelItem29.Visibility = Windows.Visibility.Hidden
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Hidden
                ChannelItem32.Visibility = Windows.Visibility.Visible
            ' Of items 9 to 32, the 12-bit frame keeps 12, 20, 24 and 32 visible. That is four
            ' entries, the most among cases 0 to 3, against one for 32 bits and three each for 16
            ' and 24 bits.
            Case 3 'SPI: 12 Bits per Frame
                ChannelItem9.Visibility = Windows.Visibility.Hidden
                ChannelItem10.Visibility = Windows.Visibility.Hidden
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ChannelItem12.Visibility = Windows.Visibility.Visible
                ChannelItem13.Visibility = Windows.Visibility.Hidden
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Hidden
                ChannelItem16.Visibility = Windows.Visibility.Hidden
                ChannelItem17.Visibility = Windows.Visibility.Hidden
                ChannelItem18.Visibility = Windows.Visibility.Hidden
                ChannelItem19.Visibility = Windows.Visibility.Hidden
                ChannelItem20.Visibility = Windows.Visibility.Visible
                ChannelItem21.Visibility = Windows.Visibility.Hidden
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Hidden
                ChannelItem24.Visibility = Windows.Visibility.Visible
                ChannelItem25.Visibility = Windows.Visibility.Hidden
                ChannelItem26.Visibility = Windows.Visibility.Hidden
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Hidden
                ChannelItem29.Visibility = Windows.Visibility.Hidden
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Hidden
                ' Cases 0 to 3 set all of items 9 to 32, and the reset fixes items 3 to 8. After
                ' any of them, the visibility of items 3 to 32 depends only on the index, not on
                ' the earlier selection.
                ChannelItem32.Visibility = Windows.Visibility.Visible
            ' Cases 4 to 7 also set items below 9, which the larger frame sizes leave alone.
            Case 4 'SPI: 4 Bits per Frame
                ' In cases 4 and 5, BitCountItem5 is the only BitCountItem entry set, so
                ' BitCountItem1 to BitCountItem4 stay visible.
                BitCountItem5.Visibility = Windows.Visibility.Visible
                ' ChannelItem6 and 7 are hidden and 8 is shown. With BitCountItem3 to 5 visible,
                ' the 4-bit frame shows items 3, 4, 5 and 8, and every fourth item from 12 to 32.
                ChannelItem6.Visibility = Windows.Visibility.Hidden
                ChannelItem7.Visibility = Windows.Visibility.Hidden
                ChannelItem8.Visibility = Windows.Visibility.Visible
                ChannelItem9.Visibility = Windows.Visibility.Hidden
                ChannelItem10.Visibility = Windows.Visibility.Hidden
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ' From ChannelItem8 onward, every fourth item is shown: 8, 12, 16, 20, 24, 28 and
                ' 32, seven entries in all. The items between them are hidden.
                ChannelItem12.Visibility = Windows.Visibility.Visible
                ChannelItem13.Visibility = Windows.Visibility.Hidden
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Hidden
                ChannelItem16.Visibility = Windows.Visibility.Visible
                ChannelItem17.Visibility = Windows.Visibility.Hidden
                ChannelItem18.Visibility = Windows.Visibility.Hidden
                ChannelItem19.Visibility = Windows.Visibility.Hidden
                ChannelItem20.Visibility = Windows.Visibility.Visible
                ChannelItem21.Visibility = Windows.Visibility.Hidden
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Hidden
                ChannelItem24.Visibility = Windows.Visibility.Visible
                ChannelItem25.Visibility = Windows.Visibility.Hidden
                ChannelItem26.Visibility = Windows.Visibility.Hidden
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Visible
                ChannelItem29.Visibility = Windows.Visibility.Hidden
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Hidden
                ChannelItem32.Visibility = Windows.Visibility.Visible
            ' From item 6 up, the 3-bit frame shows items 7, 10, 13, 15, 18, 21, 23, 26, 29 and 31
            ' and hides the rest. That includes 32, which cases 0 to 4 and case 7 show.
            Case 5 'SPI: 3 Bits per Frame
                ' BitCountItem5 is already visible from the reset at the top. This line, and the
                ' same one in case 4, leave its state unchanged.
                BitCountItem5.Visibility = Windows.Visibility.Visible
                ChannelItem6.Visibility = Windows.Visibility.Hidden
                ChannelItem7.Visibility = Windows.Visibility.Visible
                ChannelItem8.Visibility = Windows.Visibility.Hidden
                ChannelItem9.Visibility = Windows.Visibility.Hidden
                ChannelItem10.Visibility = Windows.Visibility.Visible
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ChannelItem12.Visibility = Windows.Visibility.Hidden
                ChannelItem13.Visibility = Windows.Visibility.Visible
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Visible
                ChannelItem16.Visibility = Windows.Visibility.Hidden
                ChannelItem17.Visibility = Windows.Visibility.Hidden
                ChannelItem18.Visibility = Windows.Visibility.Visible
                ChannelItem19.Visibility = Windows.Visibility.Hidden
                ChannelItem20.Visibility = Windows.Visibility.Hidden
                ChannelItem21.Visibility = Windows.Visibility.Visible
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Visible
                ChannelItem24.Visibility = Windows.Visibility.Hidden
                ChannelItem25.Visibility = Windows.Visibility.Hidden
                ChannelItem26.Visibility = Windows.Visibility.Visible
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Hidden
                ChannelItem29.Visibility = Windows.Visibility.Visible
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Visible
                ChannelItem32.Visibility = Windows.Visibility.Hidden
            ' From item 3 up, the 2-bit frame shows only ChannelItem9, 17 and 25. Every other item
            ' from 3 to 32 is hidden.
            Case 6 'SPI: 2 Bits per Frame
                ' This is the only case that hides BitCountItem3 to BitCountItem5. The reset above
                ' shows them again when another size is chosen.
                BitCountItem2.Visibility = Windows.Visibility.Visible
                BitCountItem3.Visibility = Windows.Visibility.Hidden
                BitCountItem4.Visibility = Windows.Visibility.Hidden
                BitCountItem5.Visibility = Windows.Visibility.Hidden
                ' ChannelItem6 to 8 are hidden here as well. Case 6 is therefore the only case in
                ' which none of items 3 to 8 is visible.
                ChannelItem6.Visibility = Windows.Visibility.Hidden
                ChannelItem7.Visibility = Windows.Visibility.Hidden
                ChannelItem8.Visibility = Windows.Visibility.Hidden
                ChannelItem9.Visibility = Windows.Visibility.Visible
                ChannelItem10.Visibility = Windows.Visibility.Hidden
                ChannelItem11.Visibility = Windows.Visibility.Hidden
                ChannelItem12.Visibility = Windows.Visibility.Hidden
                ChannelItem13.Visibility = Windows.Visibility.Hidden
                ChannelItem14.Visibility = Windows.Visibility.Hidden
                ChannelItem15.Visibility = Windows.Visibility.Hidden
                ChannelItem16.Visibility = Windows.Visibility.Hidden
                ChannelItem17.Visibility = Windows.Visibility.Visible
                ChannelItem18.Visibility = Windows.Visibility.Hidden
                ChannelItem19.Visibility = Windows.Visibility.Hidden
                ChannelItem20.Visibility = Windows.Visibility.Hidden
                ChannelItem21.Visibility = Windows.Visibility.Hidden
                ChannelItem22.Visibility = Windows.Visibility.Hidden
                ChannelItem23.Visibility = Windows.Visibility.Hidden
                ChannelItem24.Visibility = Windows.Visibility.Hidden
                ChannelItem25.Visibility = Windows.Visibility.Visible
                ChannelItem26.Visibility = Windows.Visibility.Hidden
                ChannelItem27.Visibility = Windows.Visibility.Hidden
                ChannelItem28.Visibility = Windows.Visibility.Hidden
                ChannelItem29.Visibility = Windows.Visibility.Hidden
                ChannelItem30.Visibility = Windows.Visibility.Hidden
                ChannelItem31.Visibility = Windows.Visibility.Hidden
                ' ChannelItem32 is hidden here, as in case 5. The 2-bit and 3-bit frames are the
                ' only sizes whose lists lack that entry.
                ChannelItem32.Visibility = Windows.Visibility.Hidden
            ' The 1-bit frame is the only case that makes every item visible, including
            ' BitCountItem1, which no other case sets.
            Case 7 'SPI: 1 Bit per Frame
                ' This handler never sets BitCountItem1 or BitCountItem2 to Hidden. Once case 6 or
                ' case 7 shows them, they stay shown through every later selection.
                BitCountItem1.Visibility = Windows.Visibility.Visible
                BitCountItem2.Visibility = Windows.Visibility.Visible
                ' BitCountItem3 to 5 and ChannelItem6 to 8, 16, 24 and 32 are already visible from
                ' the reset. The lines in this case that can change anything are those for
                ' BitCountItem1 and 2 and ChannelItem9 to 15, 17 to 23 and 25 to 31.
                BitCountItem3.Visibility = Windows.Visibility.Visible
                BitCountItem4.Visibility = Windows.Visibility.Visible
                BitCountItem5.Visibility = Windows.Visibility.Visible
                ChannelItem6.Visibility = Windows.Visibility.Visible
                ChannelItem7.Visibility = Windows.Visibility.Visible
                ChannelItem8.Visibility = Windows.Visibility.Visible
                ChannelItem9.Visibility = Windows.Visibility.Visible
                ChannelItem10.Visibility = Windows.Visibility.Visible
                ChannelItem11.Visibility = Windows.Visibility.Visible
                ChannelItem12.Visibility = Windows.Visibility.Visible
                ChannelItem13.Visibility = Windows.Visibility.Visible
                ChannelItem14.Visibility = Windows.Visibility.Visible
                ChannelItem15.Visibility = Windows.Visibility.Visible
                ChannelItem16.Visibility = Windows.Visibility.Visible
                ChannelItem17.Visibility = Windows.Visibility.Visible
                ChannelItem18.Visibility = Windows.Visibility.Visible
                ChannelItem19.Visibility = Windows.Visibility.Visible
                ChannelItem20.Visibility = Windows.Visibility.Visible
                ChannelItem21.Visibility = Windows.Visibility.Visible
                ChannelItem22.Visibility = Windows.Visibility.Visible
                ChannelItem23.Visibility = Windows.Visibility.Visible
                ChannelItem24.Visibility = Windows.Visibility.Visible
                ChannelItem25.Visibility = Windows.Visibility.Visible
                ChannelItem26.Visibility = Windows.Visibility.Visible
                ChannelItem27.Visibility = Windows.Visibility.Visible
                ChannelItem28.Visibility = Windows.Visibility.Visible
                ChannelItem29.Visibility = Windows.Visibility.Visible
                ChannelItem30.Visibility = Windows.Visibility.Visible
                ChannelItem31.Visibility = Windows.Visibility.Visible
                ' This handler never changes which entry of the bit-count list is selected. An
                ' entry chosen before the frame size changed stays selected even when this handler
                ' hides it.
                ChannelItem32.Visibility = Windows.Visibility.Visible
        End Select
    End Sub
#End Region

#Region "I2S Selection Changed/Value Conversion"
    ''' <summary>
    ''' Refills the I2S offset list to match the chosen word size, with one entry per bit, counting
    ''' down from the word size to 1, and selects the first entry, the word size itself.
    ''' </summary>
    Private Sub I2SBits_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles I2SBits.SelectionChanged
        ' The index follows the order of the word-size list as the case comments give it: 32, 24,
        ' 16, 12, 8, 6, 4, 3, 2, 1. An index of -1 or one above 9 matches no case and leaves the
        ' offset list as it was.
        Select Case I2SBits.SelectedIndex
            ' Each case follows the same steps: clear the list, add the word size down to 1 as
            ' text, then select the first entry. Adding a word size means adding both a position
            ' in the word-size list and a case here, and every case after the insertion point
            ' shifts by one.
            Case 0 '32 Bits
                ' The list is cleared before it is refilled so that no entry from a longer word
                ' remains. Afterwards entry i holds the word size minus i. For 24 bits, index 0 is
                ' "24" and index 23 is "1", so the list always has exactly as many entries as the
                ' word has bits.
                I2SOffest.Items.Clear()
                ' Entries are added as strings, so the list holds text rather than numbers, and
                ' reading the chosen offset gives back a String.
                I2SOffest.Items.Add("32")
                I2SOffest.Items.Add("31")
                I2SOffest.Items.Add("30")
                I2SOffest.Items.Add("29")
                I2SOffest.Items.Add("28")
                I2SOffest.Items.Add("27")
                I2SOffest.Items.Add("26")
                I2SOffest.Items.Add("25")
                I2SOffest.Items.Add("24")
                I2SOffest.Items.Add("23")
                I2SOffest.Items.Add("22")
                I2SOffest.Items.Add("21")
                I2SOffest.Items.Add("20")
                I2SOffest.Items.Add("19")
                I2SOffest.Items.Add("18")
                I2SOffest.Items.Add("17")
                I2SOffest.Items.Add("16")
                I2SOffest.Items.Add("15")
                I2SOffest.Items.Add("14")
                I2SOffest.Items.Add("13")
                I2SOffest.Items.Add("12")
                I2SOffest.Items.Add("11")
                I2SOffest.Items.Add("10")
                I2SOffest.Items.Add("9")
                I2SOffest.Items.Add("8")
                I2SOffest.Items.Add("7")
                I2SOffest.Items.Add("6")
                I2SOffest.Items.Add("5")
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                ' Assigning the string "32" selects the added entry equal to it, which is index 0.
                ' No offset chosen under the old word size is carried over. For example, offset
                ' "5" chosen under 24 bits becomes "16" when 16 bits is picked.
                I2SOffest.SelectedItem = "32"
            ' Clear drops the entries "32" to "25" together with the current selection. Until the
            ' SelectedItem line at the end of this case runs, the offset list has no selection.
            Case 1 '24 Bits
                I2SOffest.Items.Clear()
                ' Same layout as the 32-bit case, with 24 entries.
                I2SOffest.Items.Add("24")
                I2SOffest.Items.Add("23")
                I2SOffest.Items.Add("22")
                I2SOffest.Items.Add("21")
                I2SOffest.Items.Add("20")
                I2SOffest.Items.Add("19")
                I2SOffest.Items.Add("18")
                I2SOffest.Items.Add("17")
                I2SOffest.Items.Add("16")
                I2SOffest.Items.Add("15")
                I2SOffest.Items.Add("14")
                I2SOffest.Items.Add("13")
                I2SOffest.Items.Add("12")
                I2SOffest.Items.Add("11")
                I2SOffest.Items.Add("10")
                I2SOffest.Items.Add("9")
                I2SOffest.Items.Add("8")
                I2SOffest.Items.Add("7")
                I2SOffest.Items.Add("6")
                I2SOffest.Items.Add("5")
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                ' Each case selects the same string it added first, which is what puts the
                ' selection at index 0 for every word size.
                I2SOffest.SelectedItem = "24"
            ' The 16-bit list is the 24-bit list without its first eight entries, "24" to "17".
            Case 2 '16 Bits
                I2SOffest.Items.Clear()
                ' Same layout with 16 entries, from "16" at index 0 down to "1" at index 15.
                I2SOffest.Items.Add("16")
                I2SOffest.Items.Add("15")
                I2SOffest.Items.Add("14")
                I2SOffest.Items.Add("13")
                I2SOffest.Items.Add("12")
                I2SOffest.Items.Add("11")
                I2SOffest.Items.Add("10")
                I2SOffest.Items.Add("9")
                I2SOffest.Items.Add("8")
                I2SOffest.Items.Add("7")
                I2SOffest.Items.Add("6")
                I2SOffest.Items.Add("5")
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "16"
            ' This gives twelve entries, "12" at index 0 down to "1" at index 11.
            Case 3 '12 Bits
                I2SOffest.Items.Clear()
                I2SOffest.Items.Add("12")
                I2SOffest.Items.Add("11")
                I2SOffest.Items.Add("10")
                I2SOffest.Items.Add("9")
                I2SOffest.Items.Add("8")
                I2SOffest.Items.Add("7")
                I2SOffest.Items.Add("6")
                I2SOffest.Items.Add("5")
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "12"
            ' For an 8-bit word, index i holds 8 minus i. Choosing index 3 afterwards gives the
            ' text "5".
            Case 4 '8 Bits
                I2SOffest.Items.Clear()
                I2SOffest.Items.Add("8")
                I2SOffest.Items.Add("7")
                I2SOffest.Items.Add("6")
                I2SOffest.Items.Add("5")
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "8"
            Case 5 '6 Bits
                I2SOffest.Items.Clear()
                ' Word sizes below 8 still get one offset per bit, so this list has 6 entries.
                I2SOffest.Items.Add("6")
                I2SOffest.Items.Add("5")
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "6"
            ' Whatever offset was chosen before, the selection right after this case is "4", the
            ' word size itself.
            Case 6 '4 Bits
                I2SOffest.Items.Clear()
                I2SOffest.Items.Add("4")
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "4"
            ' This gives three entries: "3", "2" and "1".
            Case 7 '3 Bits
                I2SOffest.Items.Clear()
                I2SOffest.Items.Add("3")
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "3"
            Case 8 '2 Bits
                I2SOffest.Items.Clear()
                ' The 2-bit word leaves two offsets, "2" at index 0 and "1" at index 1.
                I2SOffest.Items.Add("2")
                I2SOffest.Items.Add("1")
                I2SOffest.SelectedItem = "2"
            Case 9 '1 Bits
                I2SOffest.Items.Clear()
                ' The 1-bit word leaves a single offset, "1", at index 0.
                I2SOffest.Items.Add("1")
                ' With a single entry there is no other offset to choose. A longer word size must
                ' be picked to get more entries.
                I2SOffest.SelectedItem = "1"
        End Select
    End Sub
#End Region

End Class
