Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' These fields are declared WithEvents, so any Handles clause that names one of them binds to
    ''' whatever object the field holds. Assigning a new object to a field detaches those handlers
    ''' from the old one and attaches them to the new one.
    ''' </summary>
    Friend WithEvents ChannelItem6 As System.Windows.Controls.ListBoxItem
    ''' <summary>
    ''' The ChannelItem fields run one per entry up to ChannelItem32. None is created with New here,
    ''' so each holds Nothing until a value is assigned, and touching a member before then raises
    ''' NullReferenceException. Friend access lets any code in the same assembly read or replace
    ''' them, and replacing one moves its Handles bindings as described above.
    ''' </summary>
    Friend WithEvents ChannelItem7 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem8 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem9 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem10 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem11 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem12 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem13 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem14 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem15 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem16 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem17 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem18 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem19 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem20 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem21 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem22 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem23 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem24 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem25 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem26 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem27 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem28 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem29 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem30 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem31 As System.Windows.Controls.ListBoxItem
    Friend WithEvents ChannelItem32 As System.Windows.Controls.ListBoxItem
    ''' <summary>
    ''' SPIHex, SPIASCII and SPIBinary are three RadioButtons. WPF makes them mutually exclusive
    ''' only through a shared GroupName or a shared parent panel, not because they are declared
    ''' together here. Checking one raises Checked on it and Unchecked on the member of its group
    ''' that was checked before.
    ''' </summary>
    Friend WithEvents SPIHex As System.Windows.Controls.RadioButton
    Friend WithEvents SPIASCII As System.Windows.Controls.RadioButton
    Friend WithEvents SPIBinary As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' The I2CL labels are suffixed 1 through 9 and then A through F, fifteen in all. Code that
    ''' builds these names from an index must switch to letters after 9, so index 10 gives I2CLA and
    ''' 15 gives I2CLF, rather than appending decimal 10 to 15.
    ''' </summary>
    Friend WithEvents I2CL1 As System.Windows.Controls.Label
    Friend WithEvents I2CL2 As System.Windows.Controls.Label
    Friend WithEvents I2CL3 As System.Windows.Controls.Label
    Friend WithEvents I2CL4 As System.Windows.Controls.Label
    Friend WithEvents I2CL5 As System.Windows.Controls.Label
    Friend WithEvents I2CL6 As System.Windows.Controls.Label
    Friend WithEvents I2CL7 As System.Windows.Controls.Label
    Friend WithEvents I2CL8 As System.Windows.Controls.Label
    Friend WithEvents I2CL9 As System.Windows.Controls.Label
    Friend WithEvents I2CLA As System.Windows.Controls.Label
    Friend WithEvents I2CLB As System.Windows.Controls.Label
    Friend WithEvents I2CLC As System.Windows.Controls.Label
    Friend WithEvents I2CLD As System.Windows.Controls.Label
    Friend WithEvents I2CLE As System.Windows.Controls.Label
    Friend WithEvents I2CLF As System.Windows.Controls.Label
    ''' <summary>
    ''' The CH1 and CH2 labels sit outside the 1 to F sequence, so a loop over the fifteen
    ''' digit-suffixed labels never reaches them, and they need separate handling.
    ''' </summary>
    Friend WithEvents I2CLCH1 As System.Windows.Controls.Label
    Friend WithEvents I2CLCH2 As System.Windows.Controls.Label
    ''' <summary>
    ''' The I2CSCKS radio buttons follow the same seventeen-name pattern as the I2CL labels, 1 to F
    ''' and then CH1 and CH2. A given suffix therefore lines up across the labels, the SCKS buttons
    ''' and the DATAS buttons.
    ''' </summary>
    Friend WithEvents I2CSCKS1 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS2 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS3 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS4 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS5 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS6 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS7 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS8 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKS9 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSA As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSB As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSC As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSD As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSE As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSF As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' Like the CH labels, these two SCKS buttons fall outside any 1 to F index loop, and whether
    ''' they exclude the fifteen buttons above depends on their WPF grouping.
    ''' </summary>
    Friend WithEvents I2CSCKSCH1 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CSCKSCH2 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' The I2CDATAS set mirrors I2CSCKS suffix for suffix, so code that pairs a clock button with a
    ''' data button by suffix relies on both sets keeping the same naming.
    ''' </summary>
    Friend WithEvents I2CDATAS1 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS2 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS3 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS4 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS5 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS6 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS7 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS8 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATAS9 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASA As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASB As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASC As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASD As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASE As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASF As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASCH1 As System.Windows.Controls.RadioButton
    Friend WithEvents I2CDATASCH2 As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' I2CHex, I2CASCII and I2CBinary repeat the three-way choice of the SPI buttons. Their
    ''' exclusivity also comes from WPF grouping rules, so changing their GroupName or parent can
    ''' let two be checked at once or make them clear the SPI buttons.
    ''' </summary>
    Friend WithEvents I2CHex As System.Windows.Controls.RadioButton
    Friend WithEvents I2CASCII As System.Windows.Controls.RadioButton
    Friend WithEvents I2CBinary As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' The ASYNCL labels reuse the letter-suffix scheme of I2CL, but this run ends at ASYNCLD,
    ''' thirteen labels with no E, F, CH1 or CH2. A name built for index 14 or 15 therefore matches
    ''' no field in this set, even though it matches one in I2CL.
    ''' </summary>
    Friend WithEvents ASYNCL1 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL2 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL3 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL4 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL5 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL6 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL7 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL8 As System.Windows.Controls.Label
    Friend WithEvents ASYNCL9 As System.Windows.Controls.Label
    Friend WithEvents ASYNCLA As System.Windows.Controls.Label
    Friend WithEvents ASYNCLB As System.Windows.Controls.Label
    Friend WithEvents ASYNCLC As System.Windows.Controls.Label
    ''' <summary>
    ''' ASYNCLD is the last field in the class, so code that reaches the ASYNC labels by name or
    ''' index has to stop at D.
    ''' </summary>
    Friend WithEvents ASYNCLD As System.Windows.Controls.Label

End Class
