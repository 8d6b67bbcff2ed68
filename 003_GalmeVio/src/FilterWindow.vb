''' <summary>
''' Edits up to four saved filter conditions, each a field name, a value and an operator, plus one
''' logic choice, all in slot 0 of the shared SavedVariable arrays. Every handler's Index local is
''' never assigned, so it stays 0. Loading copies the stored state into the controls. OK copies the
''' controls back, switches the filter on and redraws from StartPacket(0), and Command2 switches it
''' off and redraws. The text "Enter Field Name" stands for an empty field name in both directions.
''' </summary>
Friend Class FilterWindow
    Delegate Sub DrawPacketsInvoke()
    ''' <summary>
    ''' Selects from 0 for Len of the text, so an empty box ends with nothing selected.
    ''' </summary>
    Public Sub SelectAllText(ByRef tb As TextBox)
        tb.SelectionStart = 0 'Select All Text
        tb.SelectionLength = Len(tb.Text)
    End Sub

    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        ' Closes without writing to SavedVariable, so edits made since loading are dropped.
        Me.Dispose()
    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        ' Resets only the controls; the stored filter keeps its values until OK saves the cleared
        ' rows as empty names and operator 0.
        Me._Label_0.Text = "Enter Field Name"
        Me._Value_0.Text = "Value"
        Me._Operator_0.SelectedIndex = -1
        Me._Label_1.Text = "Enter Field Name"
        Me._Value_1.Text = "Value"
        Me._Operator_1.SelectedIndex = -1
        Me._Label_2.Text = "Enter Field Name"
        Me._Value_2.Text = "Value"
        Me._Operator_2.SelectedIndex = -1
        Me._Label_3.Text = "Enter Field Name"
        Me._Value_3.Text = "Value"
        Me._Operator_3.SelectedIndex = -1

    End Sub

    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        Dim Index As Integer
        SavedVariable.FilterOn(Index) = False
        ' PacketX1 and PacketX2 go to -1 together with the filter switching off, before the redraw
        ' reads the new state.
        SavedVariable.PacketX1(Index) = -1
        SavedVariable.PacketX2(Index) = -1
        DrawAllPackets(SavedVariable.StartPacket(0))

    End Sub

    Public Sub Filter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Index As Integer

        ' An empty stored name shows as the placeholder, the reverse of the mapping in
        ' OKButton_Click.
        If SavedVariable.FilterLabel1(Index) = "" Then
            _Label_0.Text = "Enter Field Name"
        Else
            _Label_0.Text = SavedVariable.FilterLabel1(Index)
        End If

        If SavedVariable.FilterLabel2(Index) = "" Then
            _Label_1.Text = "Enter Field Name"
        Else
            _Label_1.Text = SavedVariable.FilterLabel2(Index)
        End If

        If SavedVariable.FilterLabel3(Index) = "" Then
            _Label_2.Text = "Enter Field Name"
        Else
            _Label_2.Text = SavedVariable.FilterLabel3(Index)
        End If

        If SavedVariable.FilterLabel4(Index) = "" Then
            _Label_3.Text = "Enter Field Name"
        Else
            _Label_3.Text = SavedVariable.FilterLabel4(Index)
        End If

        _Value_0.Text = SavedVariable.FilterValue1(Index)
        _Value_1.Text = SavedVariable.FilterValue2(Index)
        _Value_2.Text = SavedVariable.FilterValue3(Index)
        _Value_3.Text = SavedVariable.FilterValue4(Index)

        ' Stored indexes go straight into SelectedIndex, so they must lie within each list's item
        ' range. A row saved with no operator holds 0 and reloads showing the first item.
        _Operator_0.SelectedIndex = SavedVariable.FilterOp1(Index)
        _Operator_1.SelectedIndex = SavedVariable.FilterOp2(Index)
        _Operator_2.SelectedIndex = SavedVariable.FilterOp3(Index)
        _Operator_3.SelectedIndex = SavedVariable.FilterOp4(Index)

        _Logic_0.SelectedIndex = SavedVariable.FilterOperator(Index)

    End Sub

    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        Dim Index As Integer

        ' The placeholder is saved as an empty name, so an untouched row reloads as the
        ' placeholder and not as a field with that literal name.
        If _Label_0.Text <> "Enter Field Name" Then
            SavedVariable.FilterLabel1(Index) = _Label_0.Text
        Else
            SavedVariable.FilterLabel1(Index) = ""
        End If

        If _Label_1.Text <> "Enter Field Name" Then
            SavedVariable.FilterLabel2(Index) = _Label_1.Text
        Else
            SavedVariable.FilterLabel2(Index) = ""
        End If

        If _Label_2.Text <> "Enter Field Name" Then
            SavedVariable.FilterLabel3(Index) = _Label_2.Text
        Else
            SavedVariable.FilterLabel3(Index) = ""
        End If

        If _Label_3.Text <> "Enter Field Name" Then
            SavedVariable.FilterLabel4(Index) = _Label_3.Text
        Else
            SavedVariable.FilterLabel4(Index) = ""
        End If

        ' Values are stored as typed, including the "Value" default that Command1 puts back.
        SavedVariable.FilterValue1(Index) = _Value_0.Text
        SavedVariable.FilterValue2(Index) = _Value_1.Text
        SavedVariable.FilterValue3(Index) = _Value_2.Text
        SavedVariable.FilterValue4(Index) = _Value_3.Text

        If _Operator_0.SelectedIndex >= 0 Then
            SavedVariable.FilterOp1(Index) = _Operator_0.SelectedIndex
        Else
            SavedVariable.FilterOp1(Index) = 0
        End If

        If _Operator_1.SelectedIndex >= 0 Then
            SavedVariable.FilterOp2(Index) = _Operator_1.SelectedIndex
        Else
            SavedVariable.FilterOp2(Index) = 0
        End If

        If _Operator_2.SelectedIndex >= 0 Then
            SavedVariable.FilterOp3(Index) = _Operator_2.SelectedIndex
        Else
            SavedVariable.FilterOp3(Index) = 0
        End If

        If _Operator_3.SelectedIndex >= 0 Then
            SavedVariable.FilterOp4(Index) = _Operator_3.SelectedIndex
        Else
            SavedVariable.FilterOp4(Index) = 0
        End If

        ' With no logic choice the stored value falls back to 1, unlike the row operators, which
        ' fall back to 0.
        If _Logic_0.SelectedIndex >= 0 Then
            SavedVariable.FilterOperator(Index) = _Logic_0.SelectedIndex
        Else
            SavedVariable.FilterOperator(Index) = 1
        End If
        SavedVariable.FilterOn(Index) = True
        DrawAllPackets(SavedVariable.StartPacket(0))
        ' The scroll bar moves to the same start packet used for the redraw, and that packet must
        ' lie within its range.
        Form1.PPScroll.Value = SavedVariable.StartPacket(0)
    End Sub

    Private Sub _Operator_0_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Operator_0.SelectedIndexChanged

    End Sub
End Class
