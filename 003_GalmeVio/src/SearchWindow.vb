''' <summary>
''' A search dialog with four rows (field name, value, operator) and a logic selector, backed by
''' shared SavedVariable arrays at element 0. Load fills the controls from those arrays and OK
''' writes them back before searching, so the last query reappears when the dialog is reopened. OK
''' searches forward or backward from SavedVariable.StartPacket(0). On a hit it redraws the packets
''' from the match and moves the scroll bar; on a miss it beeps. Command1 resets the rows to
''' placeholder text, and Cancel disposes the form.
''' </summary>
Friend Class SearchWindow

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Selects from position 0 for Len(text) characters; for empty text the length is 0, so nothing
    ''' is selected.
    ''' </summary>
    Public Sub SelectAllText(ByRef tb As TextBox)
        tb.SelectionStart = 0
        tb.SelectionLength = Len(tb.Text)
    End Sub

    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        ' Nothing is written to SavedVariable here, so edits made since Load are dropped.
        Me.Dispose()
    End Sub
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        ' "Enter Field Name" is the same sentinel OK turns into an empty label. The -1 operator
        ' index is later stored as 0 by OK.
        _Label_0.Text = "Enter Field Name"
        _Value_0.Text = "Value"
        _Operator_0.SelectedIndex = -1

        _Label_1.Text = "Enter Field Name"
        _Value_1.Text = "Value"
        _Operator_1.SelectedIndex = -1

        _Label_2.Text = "Enter Field Name"
        _Value_2.Text = "Value"
        _Operator_2.SelectedIndex = -1


        _Label_3.Text = "Enter Field Name"
        _Value_3.Text = "Value"
        _Operator_3.SelectedIndex = -1
    End Sub
    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        Dim El As Integer
        Dim tempStart As Integer

        ' El stays 0, so only the first element of each SavedVariable search array is read or
        ' written.
        El = 0

        ' The placeholder label is saved as "" so Load can recognise an unused row and show the
        ' placeholder again.
        If _Label_0.Text <> "Enter Field Name" Then
            SavedVariable.SearchLabel1(El) = _Label_0.Text
        Else
            SavedVariable.SearchLabel1(El) = ""
        End If
        If _Label_1.Text <> "Enter Field Name" Then
            SavedVariable.SearchLabel2(El) = _Label_1.Text
        Else
            SavedVariable.SearchLabel2(El) = ""
        End If
        If _Label_2.Text <> "Enter Field Name" Then
            SavedVariable.SearchLabel3(El) = _Label_2.Text
        Else
            SavedVariable.SearchLabel3(El) = ""
        End If
        If _Label_3.Text <> "Enter Field Name" Then
            SavedVariable.SearchLabel4(El) = _Label_3.Text
        Else
            SavedVariable.SearchLabel4(El) = ""
        End If

        ' Values are stored as typed, including an untouched "Value" placeholder.
        SavedVariable.SearchValue1(El) = _Value_0.Text
        SavedVariable.SearchValue2(El) = _Value_1.Text
        SavedVariable.SearchValue3(El) = _Value_2.Text
        SavedVariable.SearchValue4(El) = _Value_3.Text


        ' An unselected operator (-1) is stored as 0. After a reset and OK, reopening the dialog
        ' shows the first operator selected instead of none.
        If _Operator_0.SelectedIndex >= 0 Then
            SavedVariable.SearchOp1(El) = _Operator_0.SelectedIndex
        Else : SavedVariable.SearchOp1(El) = 0
        End If
        If _Operator_1.SelectedIndex >= 0 Then
            SavedVariable.SearchOp2(El) = _Operator_1.SelectedIndex
        Else : SavedVariable.SearchOp2(El) = 0
        End If
        If _Operator_2.SelectedIndex >= 0 Then
            SavedVariable.SearchOp3(El) = _Operator_2.SelectedIndex
        Else : SavedVariable.SearchOp3(El) = 0
        End If
        If _Operator_3.SelectedIndex >= 0 Then
            SavedVariable.SearchOp4(El) = _Operator_3.SelectedIndex
        Else : SavedVariable.SearchOp4(El) = 0
        End If

        ' Unlike the operators, an unselected logic choice defaults to 1.
        If _Logic_0.SelectedIndex >= 0 Then
            SavedVariable.SearchOperator(El) = _Logic_0.SelectedIndex
        Else : SavedVariable.SearchOperator(El) = 1
        End If

        If Forward.Checked Then
            ' Both directions receive identical arguments from StartPacket(0). The result is a
            ' packet index, or a negative value when nothing matches.
            tempStart = NextMatch(El, SavedVariable.StartPacket(0), SavedVariable.SearchLabel1(El), SavedVariable.SearchValue1(El), SavedVariable.SearchOp1(El), SavedVariable.SearchLabel2(El), SavedVariable.SearchValue2(El), SavedVariable.SearchOp2(El), SavedVariable.SearchLabel3(El), SavedVariable.SearchValue3(El), SavedVariable.SearchOp3(El), SavedVariable.SearchLabel4(El), SavedVariable.SearchValue4(El), SavedVariable.SearchOp4(El), SavedVariable.SearchOperator(El))
        Else
            tempStart = PreviousMatch(El, SavedVariable.StartPacket(0), SavedVariable.SearchLabel1(El), SavedVariable.SearchValue1(El), SavedVariable.SearchOp1(El), SavedVariable.SearchLabel2(El), SavedVariable.SearchValue2(El), SavedVariable.SearchOp2(El), SavedVariable.SearchLabel3(El), SavedVariable.SearchValue3(El), SavedVariable.SearchOp3(El), SavedVariable.SearchLabel4(El), SavedVariable.SearchValue4(El), SavedVariable.SearchOp4(El), SavedVariable.SearchOperator(El))
        End If

        ' A negative result leaves the display and scroll position unchanged.
        If tempStart < 0 Then
            Beep()
            Exit Sub
        End If

        ' The packets are redrawn starting at the match, then the scroll bar is moved to the same
        ' index so the two agree.
        DrawAllPackets(tempStart)
        Form1.PPScroll.Value = tempStart

    End Sub
    Public Sub SearchWindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim EL As Integer

        EL = 0

        ' An empty stored label shows the placeholder, keeping it consistent with the sentinel
        ' that OK checks.
        If (SavedVariable.SearchLabel1(EL) = "") Then
            _Label_0.Text = "Enter Field Name"
        Else
            _Label_0.Text = SavedVariable.SearchLabel1(EL)
        End If
        If (SavedVariable.SearchLabel2(EL) = "") Then
            _Label_1.Text = "Enter Field Name"
        Else
            _Label_1.Text = SavedVariable.SearchLabel2(EL)
        End If
        If (SavedVariable.SearchLabel3(EL) = "") Then
            _Label_2.Text = "Enter Field Name"
        Else
            _Label_2.Text = SavedVariable.SearchLabel3(EL)
        End If
        If (SavedVariable.SearchLabel4(EL) = "") Then
            _Label_3.Text = "Enter Field Name"
        Else
            _Label_3.Text = SavedVariable.SearchLabel4(EL)
        End If


        _Value_0.Text = SavedVariable.SearchValue1(EL)

        _Value_1.Text = SavedVariable.SearchValue2(EL)

        _Value_2.Text = SavedVariable.SearchValue3(EL)

        _Value_3.Text = SavedVariable.SearchValue4(EL)


        ' Stored indices are assigned directly. Each must lie within its combo box's item range,
        ' or setting SelectedIndex throws.
        _Operator_0.SelectedIndex = SavedVariable.SearchOp1(EL)
        _Operator_1.SelectedIndex = SavedVariable.SearchOp2(EL)
        _Operator_2.SelectedIndex = SavedVariable.SearchOp3(EL)
        _Operator_3.SelectedIndex = SavedVariable.SearchOp4(EL)

        _Logic_0.SelectedIndex = SavedVariable.SearchOperator(EL)


    End Sub
End Class
