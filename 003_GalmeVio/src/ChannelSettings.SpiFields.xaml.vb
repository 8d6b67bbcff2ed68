Partial Public Class ChannelSettings
    Inherits Global.System.Windows.Window

    ''' <summary>
    ''' Each control field here is Friend WithEvents, so any Handles clause in the ChannelSettings
    ''' partial class that names one of these fields attaches to whatever control the field holds.
    ''' Assigning a new control to the field detaches those handlers from the old control and
    ''' attaches them to the new one. Until a field is assigned it is Nothing, and reading a member
    ''' through it throws a NullReferenceException. The label series runs SPIL1 to SPIL9, then SPILA
    ''' to SPILF, then SPILCH1 and SPILCH2, which makes seventeen fields.
    ''' </summary>
    Friend WithEvents SPIL1 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL2 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL3 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL4 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL5 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL6 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL7 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL8 As Global.System.Windows.Controls.Label

    Friend WithEvents SPIL9 As Global.System.Windows.Controls.Label

    Friend WithEvents SPILA As Global.System.Windows.Controls.Label

    Friend WithEvents SPILB As Global.System.Windows.Controls.Label

    Friend WithEvents SPILC As Global.System.Windows.Controls.Label

    Friend WithEvents SPILD As Global.System.Windows.Controls.Label

    Friend WithEvents SPILE As Global.System.Windows.Controls.Label

    Friend WithEvents SPILF As Global.System.Windows.Controls.Label

    ''' <summary>
    ''' SPILCH1 and SPILCH2 end the label series. These two suffixes also end each of the
    ''' RadioButton series below. Code that walks a series in order must treat CH1 and CH2 as the
    ''' last two entries, after F.
    ''' </summary>
    Friend WithEvents SPILCH1 As Global.System.Windows.Controls.Label

    Friend WithEvents SPILCH2 As Global.System.Windows.Controls.Label

    ''' <summary>
    ''' SPIS1 to SPISCH2 is the first of four RadioButton series. Each series uses the same
    ''' seventeen suffixes as the label series above, so a given suffix picks out one label and one
    ''' button in every series. If a suffix is added or removed in one series, the same change is
    ''' needed in the others to keep them matched.
    ''' </summary>
    Friend WithEvents SPIS1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS2 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS3 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS4 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS5 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS6 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS7 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS8 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIS9 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISA As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISB As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISC As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISD As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISE As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISF As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' SPISCH2 ends the SPIS series of seventeen buttons. Whether these buttons exclude one another
    ''' depends on their GroupName or shared parent in the markup, not on anything declared here.
    ''' </summary>
    Friend WithEvents SPISCH1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCH2 As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' SPISCKS1 to SPISCKSCH2 is the second series. It follows the same 1 to 9, A to F, CH1, CH2
    ''' suffix order as the first.
    ''' </summary>
    Friend WithEvents SPISCKS1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS2 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS3 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS4 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS5 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS6 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS7 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS8 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKS9 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSA As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSB As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSC As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSD As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSE As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSF As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSCH1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISCKSCH2 As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' SPIDATAS1 to SPIDATASCH2 is the third series, with the same seventeen suffixes.
    ''' </summary>
    Friend WithEvents SPIDATAS1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS2 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS3 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS4 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS5 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS6 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS7 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS8 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATAS9 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASA As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASB As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASC As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASD As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASE As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASF As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASCH1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATASCH2 As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' SPIDATA2S1 to SPIDATA2SCH2 is the fourth series. It has the same suffix order and count as
    ''' SPIDATAS, so the two can be matched by suffix.
    ''' </summary>
    Friend WithEvents SPIDATA2S1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S2 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S3 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S4 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S5 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S6 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S7 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S8 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2S9 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SA As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SB As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SC As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SD As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SE As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SF As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SCH1 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPIDATA2SCH2 As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' SPIFalling and SPI2Falling are single buttons that stand outside the suffixed series. Code
    ''' reads each of them on its own, through its IsChecked value.
    ''' </summary>
    Friend WithEvents SPIFalling As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPI2Falling As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' SPISSOff and SPISSHigh are declared side by side as two separate RadioButton fields. The
    ''' markup decides whether they share a group.
    ''' </summary>
    Friend WithEvents SPISSOff As Global.System.Windows.Controls.RadioButton

    Friend WithEvents SPISSHigh As Global.System.Windows.Controls.RadioButton

    ''' <summary>
    ''' BitCountItem1 to BitCountItem5 are individual ListBoxItem fields rather than a list. Code
    ''' can therefore read or set IsSelected on a specific item without searching the ListBox Items
    ''' collection.
    ''' </summary>
    Friend WithEvents BitCountItem1 As Global.System.Windows.Controls.ListBoxItem

    Friend WithEvents BitCountItem2 As Global.System.Windows.Controls.ListBoxItem

    Friend WithEvents BitCountItem3 As Global.System.Windows.Controls.ListBoxItem

    Friend WithEvents BitCountItem4 As Global.System.Windows.Controls.ListBoxItem

    ''' <summary>
    ''' BitCountItem5 is the last of the five items. Any code that maps a selected item to a
    ''' position has to cover all five fields.
    ''' </summary>
    Friend WithEvents BitCountItem5 As Global.System.Windows.Controls.ListBoxItem

End Class
