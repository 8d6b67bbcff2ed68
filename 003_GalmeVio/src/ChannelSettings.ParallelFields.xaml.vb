Imports ActiproSoftware.Windows.Controls.Docking
Imports ActiproSoftware.Windows.Controls

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' Because these are WithEvents fields, any handler declared with Handles on one of them is
    ''' attached whenever the field is assigned. Assigning a new control detaches the handler from
    ''' the old one. Setting the field to Nothing leaves the handler attached to no control.
    ''' </summary>
    Friend WithEvents SerialDATAS8 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' Each field here holds Nothing until some code assigns a control to it, so reading a property
    ''' such as IsChecked or Content before then throws a NullReferenceException.
    ''' </summary>
    Friend WithEvents SerialDATAS9 As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASA As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASB As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASC As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASD As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASE As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASF As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' RadioButton inherits from ToggleButton, so IsChecked is a Nullable(Of Boolean); test it with
    ''' "= True" or GetValueOrDefault rather than treating it as a plain Boolean.
    ''' </summary>
    Friend WithEvents SerialDATASCH1 As System.Windows.Controls.RadioButton
    Friend WithEvents SerialDATASCH2 As System.Windows.Controls.RadioButton
    Friend WithEvents SerialFalling As System.Windows.Controls.RadioButton
    Friend WithEvents SerialValue As System.Windows.Controls.RadioButton
    Friend WithEvents SerialAlignFalling As System.Windows.Controls.RadioButton
    Friend WithEvents SerialLSBfirst As System.Windows.Controls.RadioButton
    Friend WithEvents SerialHex As System.Windows.Controls.RadioButton
    Friend WithEvents SerialASCII As System.Windows.Controls.RadioButton
    Friend WithEvents SerialBinary As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' Label has no Click event. WithEvents on these fields only matters for events that Label does
    ''' raise, such as its mouse and layout events. Content is typed Object, so any text read back
    ''' from it needs a conversion.
    ''' </summary>
    Friend WithEvents ParallelL1 As System.Windows.Controls.Label
    Friend WithEvents ParallelL2 As System.Windows.Controls.Label
    Friend WithEvents ParallelL3 As System.Windows.Controls.Label
    Friend WithEvents ParallelL4 As System.Windows.Controls.Label
    Friend WithEvents ParallelL5 As System.Windows.Controls.Label
    Friend WithEvents ParallelL6 As System.Windows.Controls.Label
    Friend WithEvents ParallelL7 As System.Windows.Controls.Label
    Friend WithEvents ParallelL8 As System.Windows.Controls.Label
    Friend WithEvents ParallelL9 As System.Windows.Controls.Label
    Friend WithEvents ParallelLA As System.Windows.Controls.Label
    Friend WithEvents ParallelLB As System.Windows.Controls.Label
    Friend WithEvents ParallelLC As System.Windows.Controls.Label
    Friend WithEvents ParallelLD As System.Windows.Controls.Label
    Friend WithEvents ParallelLE As System.Windows.Controls.Label
    Friend WithEvents ParallelLF As System.Windows.Controls.Label
    Friend WithEvents ParallelLCH1 As System.Windows.Controls.Label
    Friend WithEvents ParallelLCH2 As System.Windows.Controls.Label
    ''' <summary>
    ''' Unlike radio buttons, any number of these check boxes can be checked at the same time.
    ''' IsChecked is Nothing when IsThreeState is set and the box is in its indeterminate state, so
    ''' code that reads it must handle Nothing apart from False.
    ''' </summary>
    Friend WithEvents ParallelDATAS1 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS2 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS3 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS4 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS5 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS6 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS7 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS8 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATAS9 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASA As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASB As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASC As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASD As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASE As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASF As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASCH1 As System.Windows.Controls.CheckBox
    Friend WithEvents ParallelDATASCH2 As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' Whether these radio buttons exclude one another depends on their GroupName, or on their
    ''' sharing a parent when GroupName is empty. The declarations here do not decide it, so
    ''' checking one may or may not uncheck the Serial buttons above.
    ''' </summary>
    Friend WithEvents ParallelCLOCK1 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK2 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK3 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK4 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK5 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK6 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK7 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK8 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCK9 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKA As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKB As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKC As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKD As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKE As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKF As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKCH1 As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelCLOCKCH2 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' When the checked button within a group changes, Unchecked is raised on the old button and
    ''' Checked on the new one. A handler attached to both events therefore runs twice for each
    ''' change.
    ''' </summary>
    Friend WithEvents ParallelFalling As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelHex As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelASCII As System.Windows.Controls.RadioButton
    Friend WithEvents ParallelBinary As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' Friend access lets any code in the same assembly read or replace these fields, not only the
    ''' parts of ChannelSettings. Replacing one swaps the control that the rest of the class works
    ''' with.
    ''' </summary>
    Friend WithEvents SPIL11 As System.Windows.Controls.Label
    Friend WithEvents SPIL12 As System.Windows.Controls.Label
    Friend WithEvents SPIL13 As System.Windows.Controls.Label
    Friend WithEvents SPIL14 As System.Windows.Controls.Label
    Friend WithEvents SPIL15 As System.Windows.Controls.Label
    Friend WithEvents SPIL16 As System.Windows.Controls.Label
    Friend WithEvents SPIL17 As System.Windows.Controls.Label
    Friend WithEvents SPIL18 As System.Windows.Controls.Label
    Friend WithEvents SPIL19 As System.Windows.Controls.Label
    Friend WithEvents SPILA1 As System.Windows.Controls.Label
    Friend WithEvents SPILB1 As System.Windows.Controls.Label
    Friend WithEvents SPILC1 As System.Windows.Controls.Label
    Friend WithEvents SPILD1 As System.Windows.Controls.Label
    Friend WithEvents SPILE1 As System.Windows.Controls.Label
    Friend WithEvents SPILF1 As System.Windows.Controls.Label
End Class
