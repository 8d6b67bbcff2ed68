<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchWindow
    Inherits System.Windows.Forms.Form

#Region "Methods - Protected"

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

#End Region
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Command1 As System.Windows.Forms.Button
	Public WithEvents Backward As System.Windows.Forms.RadioButton
	Public WithEvents Forward As System.Windows.Forms.RadioButton
	Public WithEvents _Label_3 As System.Windows.Forms.TextBox
	Public WithEvents _Label_2 As System.Windows.Forms.TextBox
	Public WithEvents _Label_1 As System.Windows.Forms.TextBox
	Public WithEvents _Label_0 As System.Windows.Forms.TextBox
	Public WithEvents _Operator_3 As System.Windows.Forms.ComboBox
	Public WithEvents _Value_3 As System.Windows.Forms.TextBox
	Public WithEvents _Operator_2 As System.Windows.Forms.ComboBox
	Public WithEvents _Value_2 As System.Windows.Forms.TextBox
	Public WithEvents _Operator_1 As System.Windows.Forms.ComboBox
	Public WithEvents _Value_1 As System.Windows.Forms.TextBox
	Public WithEvents _Logic_0 As System.Windows.Forms.ComboBox
	Public WithEvents _Operator_0 As System.Windows.Forms.ComboBox
	Public WithEvents _Value_0 As System.Windows.Forms.TextBox
	Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
	Public WithEvents OKButton As System.Windows.Forms.Button
	Public WithEvents Line6 As Microsoft.VisualBasic.PowerPacks.LineShape
	Public WithEvents Line5 As Microsoft.VisualBasic.PowerPacks.LineShape
	Public WithEvents Line4 As Microsoft.VisualBasic.PowerPacks.LineShape
	Public WithEvents Line3 As Microsoft.VisualBasic.PowerPacks.LineShape
	Public WithEvents Line2 As Microsoft.VisualBasic.PowerPacks.LineShape
	Public WithEvents Line1 As Microsoft.VisualBasic.PowerPacks.LineShape
	Public WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
#Region "Windows Form Designer generated code"
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.Line6 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Line5 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Line4 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Line3 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Line2 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Line1 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Command1 = New System.Windows.Forms.Button
        Me.Backward = New System.Windows.Forms.RadioButton
        Me.Forward = New System.Windows.Forms.RadioButton
        Me._Label_3 = New System.Windows.Forms.TextBox
        Me._Label_2 = New System.Windows.Forms.TextBox
        Me._Label_1 = New System.Windows.Forms.TextBox
        Me._Label_0 = New System.Windows.Forms.TextBox
        Me._Operator_3 = New System.Windows.Forms.ComboBox
        Me._Value_3 = New System.Windows.Forms.TextBox
        Me._Operator_2 = New System.Windows.Forms.ComboBox
        Me._Value_2 = New System.Windows.Forms.TextBox
        Me._Operator_1 = New System.Windows.Forms.ComboBox
        Me._Value_1 = New System.Windows.Forms.TextBox
        Me._Logic_0 = New System.Windows.Forms.ComboBox
        Me._Operator_0 = New System.Windows.Forms.ComboBox
        Me._Value_0 = New System.Windows.Forms.TextBox
        Me.CancelButton_Renamed = New System.Windows.Forms.Button
        Me.OKButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.Line6, Me.Line5, Me.Line4, Me.Line3, Me.Line2, Me.Line1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(526, 127)
        Me.ShapeContainer1.TabIndex = 18
        Me.ShapeContainer1.TabStop = False
        '
        'Line6
        '
        Me.Line6.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line6.Name = "Line6"
        Me.Line6.X1 = 336
        Me.Line6.X2 = 328
        Me.Line6.Y1 = 64
        Me.Line6.Y2 = 64
        '
        'Line5
        '
        Me.Line5.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line5.Name = "Line5"
        Me.Line5.X1 = 312
        Me.Line5.X2 = 328
        Me.Line5.Y1 = 56
        Me.Line5.Y2 = 56
        '
        'Line4
        '
        Me.Line4.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line4.Name = "Line4"
        Me.Line4.X1 = 312
        Me.Line4.X2 = 328
        Me.Line4.Y1 = 80
        Me.Line4.Y2 = 80
        '
        'Line3
        '
        Me.Line3.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line3.Name = "Line3"
        Me.Line3.X1 = 312
        Me.Line3.X2 = 328
        Me.Line3.Y1 = 104
        Me.Line3.Y2 = 104
        '
        'Line2
        '
        Me.Line2.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line2.Name = "Line2"
        Me.Line2.X1 = 328
        Me.Line2.X2 = 328
        Me.Line2.Y1 = 32
        Me.Line2.Y2 = 104
        '
        'Line1
        '
        Me.Line1.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Name = "Line1"
        Me.Line1.X1 = 312
        Me.Line1.X2 = 328
        Me.Line1.Y1 = 32
        Me.Line1.Y2 = 32
        '
        'Command1
        '
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(344, 88)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 17
        Me.Command1.Text = "Clear"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'Backward
        '
        Me.Backward.BackColor = System.Drawing.SystemColors.Control
        Me.Backward.Cursor = System.Windows.Forms.Cursors.Default
        Me.Backward.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Backward.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Backward.Location = New System.Drawing.Point(432, 88)
        Me.Backward.Name = "Backward"
        Me.Backward.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Backward.Size = New System.Drawing.Size(81, 17)
        Me.Backward.TabIndex = 13
        Me.Backward.TabStop = True
        Me.Backward.Text = "Backward"
        Me.Backward.UseVisualStyleBackColor = False
        '
        'Forward
        '
        Me.Forward.BackColor = System.Drawing.SystemColors.Control
        Me.Forward.Checked = True
        Me.Forward.Cursor = System.Windows.Forms.Cursors.Default
        Me.Forward.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Forward.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Forward.Location = New System.Drawing.Point(432, 72)
        Me.Forward.Name = "Forward"
        Me.Forward.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Forward.Size = New System.Drawing.Size(73, 17)
        Me.Forward.TabIndex = 12
        Me.Forward.TabStop = True
        Me.Forward.Text = "Forward"
        Me.Forward.UseVisualStyleBackColor = False
        '
        '_Label_3
        '
        Me._Label_3.AcceptsReturn = True
        Me._Label_3.BackColor = System.Drawing.SystemColors.Window
        Me._Label_3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Label_3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Label_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Label_3.Location = New System.Drawing.Point(24, 96)
        Me._Label_3.MaxLength = 0
        Me._Label_3.Name = "_Label_3"
        Me._Label_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Label_3.Size = New System.Drawing.Size(121, 19)
        Me._Label_3.TabIndex = 14
        Me._Label_3.Text = "Enter Field Name"
        '
        '_Label_2
        '
        Me._Label_2.AcceptsReturn = True
        Me._Label_2.BackColor = System.Drawing.SystemColors.Window
        Me._Label_2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Label_2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Label_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Label_2.Location = New System.Drawing.Point(24, 72)
        Me._Label_2.MaxLength = 0
        Me._Label_2.Name = "_Label_2"
        Me._Label_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Label_2.Size = New System.Drawing.Size(121, 19)
        Me._Label_2.TabIndex = 6
        Me._Label_2.Text = "Enter Field Name"
        '
        '_Label_1
        '
        Me._Label_1.AcceptsReturn = True
        Me._Label_1.BackColor = System.Drawing.SystemColors.Window
        Me._Label_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Label_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Label_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Label_1.Location = New System.Drawing.Point(24, 48)
        Me._Label_1.MaxLength = 0
        Me._Label_1.Name = "_Label_1"
        Me._Label_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Label_1.Size = New System.Drawing.Size(121, 19)
        Me._Label_1.TabIndex = 3
        Me._Label_1.Text = "Enter Field Name"
        '
        '_Label_0
        '
        Me._Label_0.AcceptsReturn = True
        Me._Label_0.BackColor = System.Drawing.SystemColors.Window
        Me._Label_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Label_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Label_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Label_0.Location = New System.Drawing.Point(24, 24)
        Me._Label_0.MaxLength = 0
        Me._Label_0.Name = "_Label_0"
        Me._Label_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Label_0.Size = New System.Drawing.Size(121, 19)
        Me._Label_0.TabIndex = 0
        Me._Label_0.Text = "Enter Field Name"
        '
        '_Operator_3
        '
        Me._Operator_3.BackColor = System.Drawing.SystemColors.Window
        Me._Operator_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Operator_3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._Operator_3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Operator_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Operator_3.Items.AddRange(New Object() {" =", "!=", " <?", " >?", "<=", ">="})
        Me._Operator_3.Location = New System.Drawing.Point(160, 96)
        Me._Operator_3.Name = "_Operator_3"
        Me._Operator_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Operator_3.Size = New System.Drawing.Size(41, 22)
        Me._Operator_3.TabIndex = 9
        '
        '_Value_3
        '
        Me._Value_3.AcceptsReturn = True
        Me._Value_3.BackColor = System.Drawing.SystemColors.Window
        Me._Value_3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Value_3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Value_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Value_3.Location = New System.Drawing.Point(208, 96)
        Me._Value_3.MaxLength = 0
        Me._Value_3.Name = "_Value_3"
        Me._Value_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Value_3.Size = New System.Drawing.Size(97, 19)
        Me._Value_3.TabIndex = 10
        Me._Value_3.Text = "Value"
        '
        '_Operator_2
        '
        Me._Operator_2.BackColor = System.Drawing.SystemColors.Window
        Me._Operator_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._Operator_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._Operator_2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Operator_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Operator_2.Items.AddRange(New Object() {" =", "!=", " <?", " >?", "<=", ">="})
        Me._Operator_2.Location = New System.Drawing.Point(160, 72)
        Me._Operator_2.Name = "_Operator_2"
        Me._Operator_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Operator_2.Size = New System.Drawing.Size(41, 22)
        Me._Operator_2.TabIndex = 7
        '
        '_Value_2
        '
        Me._Value_2.AcceptsReturn = True
        Me._Value_2.BackColor = System.Drawing.SystemColors.Window
        Me._Value_2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Value_2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Value_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Value_2.Location = New System.Drawing.Point(208, 72)
        Me._Value_2.MaxLength = 0
        Me._Value_2.Name = "_Value_2"
        Me._Value_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Value_2.Size = New System.Drawing.Size(97, 19)
        Me._Value_2.TabIndex = 8
        Me._Value_2.Text = "Value"
        '
        '_Operator_1
        '
        Me._Operator_1.BackColor = System.Drawing.SystemColors.Window
        Me._Operator_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Operator_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._Operator_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Operator_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Operator_1.Items.AddRange(New Object() {" =", "!=", " <?", " >?", "<=", ">="})
        Me._Operator_1.Location = New System.Drawing.Point(160, 48)
        Me._Operator_1.Name = "_Operator_1"
        Me._Operator_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Operator_1.Size = New System.Drawing.Size(41, 22)
        Me._Operator_1.TabIndex = 4
        '
        '_Value_1
        '
        Me._Value_1.AcceptsReturn = True
        Me._Value_1.BackColor = System.Drawing.SystemColors.Window
        Me._Value_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Value_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Value_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Value_1.Location = New System.Drawing.Point(208, 48)
        Me._Value_1.MaxLength = 0
        Me._Value_1.Name = "_Value_1"
        Me._Value_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Value_1.Size = New System.Drawing.Size(97, 19)
        Me._Value_1.TabIndex = 5
        Me._Value_1.Text = "Value"
        '
        '_Logic_0
        '
        Me._Logic_0.BackColor = System.Drawing.SystemColors.Window
        Me._Logic_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Logic_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._Logic_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Logic_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Logic_0.Items.AddRange(New Object() {"AND", "OR"})
        Me._Logic_0.Location = New System.Drawing.Point(344, 56)
        Me._Logic_0.Name = "_Logic_0"
        Me._Logic_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Logic_0.Size = New System.Drawing.Size(57, 22)
        Me._Logic_0.TabIndex = 11
        '
        '_Operator_0
        '
        Me._Operator_0.BackColor = System.Drawing.SystemColors.Window
        Me._Operator_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Operator_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._Operator_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Operator_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Operator_0.Items.AddRange(New Object() {" =", "!=", " <?", " >?", "<=", ">="})
        Me._Operator_0.Location = New System.Drawing.Point(160, 24)
        Me._Operator_0.Name = "_Operator_0"
        Me._Operator_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Operator_0.Size = New System.Drawing.Size(41, 22)
        Me._Operator_0.TabIndex = 1
        '
        '_Value_0
        '
        Me._Value_0.AcceptsReturn = True
        Me._Value_0.BackColor = System.Drawing.SystemColors.Window
        Me._Value_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._Value_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Value_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._Value_0.Location = New System.Drawing.Point(208, 24)
        Me._Value_0.MaxLength = 0
        Me._Value_0.Name = "_Value_0"
        Me._Value_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Value_0.Size = New System.Drawing.Size(97, 19)
        Me._Value_0.TabIndex = 2
        Me._Value_0.Text = "Value"
        '
        'CancelButton_Renamed
        '
        Me.CancelButton_Renamed.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton_Renamed.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton_Renamed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(432, 40)
        Me.CancelButton_Renamed.Name = "CancelButton_Renamed"
        Me.CancelButton_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(81, 25)
        Me.CancelButton_Renamed.TabIndex = 16
        Me.CancelButton_Renamed.Text = "Cancel"
        Me.CancelButton_Renamed.UseVisualStyleBackColor = False
        '
        'OKButton
        '
        Me.OKButton.BackColor = System.Drawing.SystemColors.Control
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OKButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OKButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OKButton.Location = New System.Drawing.Point(432, 8)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OKButton.Size = New System.Drawing.Size(81, 25)
        Me.OKButton.TabIndex = 15
        Me.OKButton.Text = "Find"
        Me.OKButton.UseVisualStyleBackColor = False
        '
        'SearchWindow
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(526, 127)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.Backward)
        Me.Controls.Add(Me.Forward)
        Me.Controls.Add(Me._Label_3)
        Me.Controls.Add(Me._Label_2)
        Me.Controls.Add(Me._Label_1)
        Me.Controls.Add(Me._Label_0)
        Me.Controls.Add(Me._Operator_3)
        Me.Controls.Add(Me._Value_3)
        Me.Controls.Add(Me._Operator_2)
        Me.Controls.Add(Me._Value_2)
        Me.Controls.Add(Me._Operator_1)
        Me.Controls.Add(Me._Value_1)
        Me.Controls.Add(Me._Logic_0)
        Me.Controls.Add(Me._Operator_0)
        Me.Controls.Add(Me._Value_0)
        Me.Controls.Add(Me.CancelButton_Renamed)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(184, 250)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SearchWindow"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Search Packet"
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
