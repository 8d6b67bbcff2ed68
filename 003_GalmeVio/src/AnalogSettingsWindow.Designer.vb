<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AnalogSettingsWindow
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Command1 As System.Windows.Forms.Button
    Public WithEvents CH2OffsetText As System.Windows.Forms.TextBox
	Public WithEvents CH2ScaleText As System.Windows.Forms.TextBox
	Public WithEvents CH2UnitsText As System.Windows.Forms.TextBox
	Public WithEvents CH1OffsetText As System.Windows.Forms.TextBox
	Public WithEvents CH1ScaleText As System.Windows.Forms.TextBox
	Public WithEvents CH1UnitsText As System.Windows.Forms.TextBox
    Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
    Public WithEvents OKButton As System.Windows.Forms.Button
    Public WithEvents CH2ZeroLegend As System.Windows.Forms.Label
    Public WithEvents CH1ZeroLegend As System.Windows.Forms.Label
    Public WithEvents CH2HighLegend As System.Windows.Forms.Label
    Public WithEvents CH2LowLegend As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents CH1HighLegend As System.Windows.Forms.Label
	Public WithEvents CH1LowLegend As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    '-----------------------------------------------------------------
    'NOTICE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Command1 = New System.Windows.Forms.Button()
        Me.CH2OffsetText = New System.Windows.Forms.TextBox()
        Me.CH2ScaleText = New System.Windows.Forms.TextBox()
        Me.CH2UnitsText = New System.Windows.Forms.TextBox()
        Me.CH1OffsetText = New System.Windows.Forms.TextBox()
        Me.CH1ScaleText = New System.Windows.Forms.TextBox()
        Me.CH1UnitsText = New System.Windows.Forms.TextBox()
        Me.CancelButton_Renamed = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CH2ZeroLegend = New System.Windows.Forms.Label()
        Me.CH1ZeroLegend = New System.Windows.Forms.Label()
        Me.CH2HighLegend = New System.Windows.Forms.Label()
        Me.CH2LowLegend = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CH1HighLegend = New System.Windows.Forms.Label()
        Me.CH1LowLegend = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Command1
        '
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(312, 88)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(81, 65)
        Me.Command1.TabIndex = 20
        Me.Command1.Text = "Redraw Waveforms"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'CH2OffsetText
        '
        Me.CH2OffsetText.AcceptsReturn = True
        Me.CH2OffsetText.BackColor = System.Drawing.SystemColors.Window
        Me.CH2OffsetText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CH2OffsetText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH2OffsetText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CH2OffsetText.Location = New System.Drawing.Point(120, 160)
        Me.CH2OffsetText.MaxLength = 0
        Me.CH2OffsetText.Name = "CH2OffsetText"
        Me.CH2OffsetText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH2OffsetText.Size = New System.Drawing.Size(49, 19)
        Me.CH2OffsetText.TabIndex = 14
        Me.CH2OffsetText.Text = "Text1"
        '
        'CH2ScaleText
        '
        Me.CH2ScaleText.AcceptsReturn = True
        Me.CH2ScaleText.BackColor = System.Drawing.SystemColors.Window
        Me.CH2ScaleText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CH2ScaleText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH2ScaleText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CH2ScaleText.Location = New System.Drawing.Point(120, 144)
        Me.CH2ScaleText.MaxLength = 0
        Me.CH2ScaleText.Name = "CH2ScaleText"
        Me.CH2ScaleText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH2ScaleText.Size = New System.Drawing.Size(49, 19)
        Me.CH2ScaleText.TabIndex = 12
        Me.CH2ScaleText.Text = "Text1"
        '
        'CH2UnitsText
        '
        Me.CH2UnitsText.AcceptsReturn = True
        Me.CH2UnitsText.BackColor = System.Drawing.SystemColors.Window
        Me.CH2UnitsText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CH2UnitsText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH2UnitsText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CH2UnitsText.Location = New System.Drawing.Point(120, 128)
        Me.CH2UnitsText.MaxLength = 0
        Me.CH2UnitsText.Name = "CH2UnitsText"
        Me.CH2UnitsText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH2UnitsText.Size = New System.Drawing.Size(49, 19)
        Me.CH2UnitsText.TabIndex = 10
        Me.CH2UnitsText.Text = "Text1"
        '
        'CH1OffsetText
        '
        Me.CH1OffsetText.AcceptsReturn = True
        Me.CH1OffsetText.BackColor = System.Drawing.SystemColors.Window
        Me.CH1OffsetText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CH1OffsetText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH1OffsetText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CH1OffsetText.Location = New System.Drawing.Point(120, 56)
        Me.CH1OffsetText.MaxLength = 0
        Me.CH1OffsetText.Name = "CH1OffsetText"
        Me.CH1OffsetText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH1OffsetText.Size = New System.Drawing.Size(49, 19)
        Me.CH1OffsetText.TabIndex = 6
        Me.CH1OffsetText.Text = "Text1"
        '
        'CH1ScaleText
        '
        Me.CH1ScaleText.AcceptsReturn = True
        Me.CH1ScaleText.BackColor = System.Drawing.SystemColors.Window
        Me.CH1ScaleText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CH1ScaleText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH1ScaleText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CH1ScaleText.Location = New System.Drawing.Point(120, 40)
        Me.CH1ScaleText.MaxLength = 0
        Me.CH1ScaleText.Name = "CH1ScaleText"
        Me.CH1ScaleText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH1ScaleText.Size = New System.Drawing.Size(49, 19)
        Me.CH1ScaleText.TabIndex = 4
        Me.CH1ScaleText.Text = "Text1"
        '
        'CH1UnitsText
        '
        Me.CH1UnitsText.AcceptsReturn = True
        Me.CH1UnitsText.BackColor = System.Drawing.SystemColors.Window
        Me.CH1UnitsText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CH1UnitsText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH1UnitsText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CH1UnitsText.Location = New System.Drawing.Point(120, 24)
        Me.CH1UnitsText.MaxLength = 0
        Me.CH1UnitsText.Name = "CH1UnitsText"
        Me.CH1UnitsText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH1UnitsText.Size = New System.Drawing.Size(49, 19)
        Me.CH1UnitsText.TabIndex = 2
        Me.CH1UnitsText.Text = "Text1"
        '
        'CancelButton_Renamed
        '
        Me.CancelButton_Renamed.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton_Renamed.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton_Renamed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(312, 40)
        Me.CancelButton_Renamed.Name = "CancelButton_Renamed"
        Me.CancelButton_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(81, 25)
        Me.CancelButton_Renamed.TabIndex = 1
        Me.CancelButton_Renamed.Text = "Cancel"
        Me.CancelButton_Renamed.UseVisualStyleBackColor = False
        '
        'OKButton
        '
        Me.OKButton.BackColor = System.Drawing.SystemColors.Control
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OKButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OKButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OKButton.Location = New System.Drawing.Point(312, 8)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OKButton.Size = New System.Drawing.Size(81, 25)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = False
        '
        'CH2ZeroLegend
        '
        Me.CH2ZeroLegend.BackColor = System.Drawing.SystemColors.Control
        Me.CH2ZeroLegend.Cursor = System.Windows.Forms.Cursors.Default
        Me.CH2ZeroLegend.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH2ZeroLegend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CH2ZeroLegend.Location = New System.Drawing.Point(176, 144)
        Me.CH2ZeroLegend.Name = "CH2ZeroLegend"
        Me.CH2ZeroLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH2ZeroLegend.Size = New System.Drawing.Size(129, 17)
        Me.CH2ZeroLegend.TabIndex = 19
        Me.CH2ZeroLegend.Text = "0V = -10mA"
        '
        'CH1ZeroLegend
        '
        Me.CH1ZeroLegend.BackColor = System.Drawing.SystemColors.Control
        Me.CH1ZeroLegend.Cursor = System.Windows.Forms.Cursors.Default
        Me.CH1ZeroLegend.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH1ZeroLegend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CH1ZeroLegend.Location = New System.Drawing.Point(176, 40)
        Me.CH1ZeroLegend.Name = "CH1ZeroLegend"
        Me.CH1ZeroLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH1ZeroLegend.Size = New System.Drawing.Size(129, 17)
        Me.CH1ZeroLegend.TabIndex = 18
        Me.CH1ZeroLegend.Text = "0V = -10mA"
        '
        'CH2HighLegend
        '
        Me.CH2HighLegend.BackColor = System.Drawing.SystemColors.Control
        Me.CH2HighLegend.Cursor = System.Windows.Forms.Cursors.Default
        Me.CH2HighLegend.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH2HighLegend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CH2HighLegend.Location = New System.Drawing.Point(176, 160)
        Me.CH2HighLegend.Name = "CH2HighLegend"
        Me.CH2HighLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH2HighLegend.Size = New System.Drawing.Size(129, 17)
        Me.CH2HighLegend.TabIndex = 17
        Me.CH2HighLegend.Text = "+10V = 45.3mA"
        '
        'CH2LowLegend
        '
        Me.CH2LowLegend.BackColor = System.Drawing.SystemColors.Control
        Me.CH2LowLegend.Cursor = System.Windows.Forms.Cursors.Default
        Me.CH2LowLegend.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH2LowLegend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CH2LowLegend.Location = New System.Drawing.Point(176, 128)
        Me.CH2LowLegend.Name = "CH2LowLegend"
        Me.CH2LowLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH2LowLegend.Size = New System.Drawing.Size(129, 17)
        Me.CH2LowLegend.TabIndex = 16
        Me.CH2LowLegend.Text = "-10V = -57.3mA"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(16, 160)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(97, 17)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "CH 2 Offset Factor"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(16, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(97, 17)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "CH 2 Scale Factor"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(16, 128)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(65, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "CH 2 Units"
        '
        'CH1HighLegend
        '
        Me.CH1HighLegend.BackColor = System.Drawing.SystemColors.Control
        Me.CH1HighLegend.Cursor = System.Windows.Forms.Cursors.Default
        Me.CH1HighLegend.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH1HighLegend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CH1HighLegend.Location = New System.Drawing.Point(176, 56)
        Me.CH1HighLegend.Name = "CH1HighLegend"
        Me.CH1HighLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH1HighLegend.Size = New System.Drawing.Size(129, 17)
        Me.CH1HighLegend.TabIndex = 9
        Me.CH1HighLegend.Text = "+10V = 45.3mA"
        '
        'CH1LowLegend
        '
        Me.CH1LowLegend.BackColor = System.Drawing.SystemColors.Control
        Me.CH1LowLegend.Cursor = System.Windows.Forms.Cursors.Default
        Me.CH1LowLegend.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH1LowLegend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CH1LowLegend.Location = New System.Drawing.Point(176, 24)
        Me.CH1LowLegend.Name = "CH1LowLegend"
        Me.CH1LowLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CH1LowLegend.Size = New System.Drawing.Size(129, 17)
        Me.CH1LowLegend.TabIndex = 8
        Me.CH1LowLegend.Text = "-10V = -57.3mA"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(16, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(97, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "CH 1 Offset Factor"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "CH 1 Scale Factor"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(65, 17)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "CH 1 Units"
        '
        'AnalogSettingsWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(402, 213)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.CH2OffsetText)
        Me.Controls.Add(Me.CH2ScaleText)
        Me.Controls.Add(Me.CH2UnitsText)
        Me.Controls.Add(Me.CH1OffsetText)
        Me.Controls.Add(Me.CH1ScaleText)
        Me.Controls.Add(Me.CH1UnitsText)
        Me.Controls.Add(Me.CancelButton_Renamed)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CH2ZeroLegend)
        Me.Controls.Add(Me.CH1ZeroLegend)
        Me.Controls.Add(Me.CH2HighLegend)
        Me.Controls.Add(Me.CH2LowLegend)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CH1HighLegend)
        Me.Controls.Add(Me.CH1LowLegend)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(184, 250)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AnalogSettingsWindow"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Analog Channel Settings"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
