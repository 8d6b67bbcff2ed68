Imports System.Windows.Forms
Imports ActiproSoftware.Windows
Imports ActiproSoftware.Products.Docking
Imports System.Timers
Imports ActiproSoftware.Windows.Data
Imports ActiproSoftware.Products
Imports USBeeRXControlAssembly
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.RegularExpressions
Imports ActiproSoftware.Windows.Highlighting
Imports System.IO.Ports
Imports System.Linq.Enumerable
Imports System.Windows.Threading
Imports System.Windows.Threading.Dispatcher
Imports System.Windows.Interop
Imports CyUSB
Imports CustomGalmeVioDecoderRX

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

#Region "Variables for SMBus settings"

    '''<summary>
    '''SMDATAS6 Control.
    '''</summary>
    Friend WithEvents SMDATAS6 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATAS7 Control.
    '''</summary>
    Friend WithEvents SMDATAS7 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATAS8 Control.
    '''</summary>
    Friend WithEvents SMDATAS8 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATAS9 Control.
    '''</summary>
    Friend WithEvents SMDATAS9 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASA Control.
    '''</summary>
    Friend WithEvents SMDATASA As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASB Control.
    '''</summary>
    Friend WithEvents SMDATASB As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASC Control.
    '''</summary>
    Friend WithEvents SMDATASC As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASD Control.
    '''</summary>
    Friend WithEvents SMDATASD As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASE Control.
    '''</summary>
    Friend WithEvents SMDATASE As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASF Control.
    '''</summary>
    Friend WithEvents SMDATASF As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASCH1 Control.
    '''</summary>
    Friend WithEvents SMDATASCH1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMDATASCH2 Control.
    '''</summary>
    Friend WithEvents SMDATASCH2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMBusHex Control.
    '''</summary>
    Friend WithEvents SMBusHex As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMBusASCII Control.
    '''</summary>
    Friend WithEvents SMBusASCII As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''SMBusBinary Control.
    '''</summary>
    Friend WithEvents SMBusBinary As System.Windows.Controls.RadioButton

#End Region
#Region "Variables for I2S Bus settings"

    '''<summary>
    '''I2SBus Control.
    '''</summary>
    Friend WithEvents I2SBus As System.Windows.Controls.TabItem
    
    '''<summary>
    '''I2SL1 Control.
    '''</summary>
    Friend WithEvents I2SL1 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL2 Control.
    '''</summary>
    Friend WithEvents I2SL2 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL3 Control.
    '''</summary>
    Friend WithEvents I2SL3 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL4 Control.
    '''</summary>
    Friend WithEvents I2SL4 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL5 Control.
    '''</summary>
    Friend WithEvents I2SL5 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL6 Control.
    '''</summary>
    Friend WithEvents I2SL6 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL7 Control.
    '''</summary>
    Friend WithEvents I2SL7 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL8 Control.
    '''</summary>
    Friend WithEvents I2SL8 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SL9 Control.
    '''</summary>
    Friend WithEvents I2SL9 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLA Control.
    '''</summary>
    Friend WithEvents I2SLA As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLB Control.
    '''</summary>
    Friend WithEvents I2SLB As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLC Control.
    '''</summary>
    Friend WithEvents I2SLC As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLD Control.
    '''</summary>
    Friend WithEvents I2SLD As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLE Control.
    '''</summary>
    Friend WithEvents I2SLE As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLF Control.
    '''</summary>
    Friend WithEvents I2SLF As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLCH1 Control.
    '''</summary>
    Friend WithEvents I2SLCH1 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SLCH2 Control.
    '''</summary>
    Friend WithEvents I2SLCH2 As System.Windows.Controls.Label
    
    '''<summary>
    '''I2SS1 Control.
    '''</summary>
    Friend WithEvents I2SS1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS2 Control.
    '''</summary>
    Friend WithEvents I2SS2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS3 Control.
    '''</summary>
    Friend WithEvents I2SS3 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS4 Control.
    '''</summary>
    Friend WithEvents I2SS4 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS5 Control.
    '''</summary>
    Friend WithEvents I2SS5 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS6 Control.
    '''</summary>
    Friend WithEvents I2SS6 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS7 Control.
    '''</summary>
    Friend WithEvents I2SS7 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS8 Control.
    '''</summary>
    Friend WithEvents I2SS8 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SS9 Control.
    '''</summary>
    Friend WithEvents I2SS9 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSA Control.
    '''</summary>
    Friend WithEvents I2SSA As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSB Control.
    '''</summary>
    Friend WithEvents I2SSB As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSC Control.
    '''</summary>
    Friend WithEvents I2SSC As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSD Control.
    '''</summary>
    Friend WithEvents I2SSD As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSE Control.
    '''</summary>
    Friend WithEvents I2SSE As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSF Control.
    '''</summary>
    Friend WithEvents I2SSF As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCH1 Control.
    '''</summary>
    Friend WithEvents I2SSCH1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCH2 Control.
    '''</summary>
    Friend WithEvents I2SSCH2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS1 Control.
    '''</summary>
    Friend WithEvents I2SSCKS1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS2 Control.
    '''</summary>
    Friend WithEvents I2SSCKS2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS3 Control.
    '''</summary>
    Friend WithEvents I2SSCKS3 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS4 Control.
    '''</summary>
    Friend WithEvents I2SSCKS4 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS5 Control.
    '''</summary>
    Friend WithEvents I2SSCKS5 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS6 Control.
    '''</summary>
    Friend WithEvents I2SSCKS6 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS7 Control.
    '''</summary>
    Friend WithEvents I2SSCKS7 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS8 Control.
    '''</summary>
    Friend WithEvents I2SSCKS8 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKS9 Control.
    '''</summary>
    Friend WithEvents I2SSCKS9 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSA Control.
    '''</summary>
    Friend WithEvents I2SSCKSA As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSB Control.
    '''</summary>
    Friend WithEvents I2SSCKSB As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSC Control.
    '''</summary>
    Friend WithEvents I2SSCKSC As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSD Control.
    '''</summary>
    Friend WithEvents I2SSCKSD As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSE Control.
    '''</summary>
    Friend WithEvents I2SSCKSE As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSF Control.
    '''</summary>
    Friend WithEvents I2SSCKSF As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSCH1 Control.
    '''</summary>
    Friend WithEvents I2SSCKSCH1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SSCKSCH2 Control.
    '''</summary>
    Friend WithEvents I2SSCKSCH2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS1 Control.
    '''</summary>
    Friend WithEvents I2SDATAS1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS2 Control.
    '''</summary>
    Friend WithEvents I2SDATAS2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS3 Control.
    '''</summary>
    Friend WithEvents I2SDATAS3 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS4 Control.
    '''</summary>
    Friend WithEvents I2SDATAS4 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS5 Control.
    '''</summary>
    Friend WithEvents I2SDATAS5 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS6 Control.
    '''</summary>
    Friend WithEvents I2SDATAS6 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS7 Control.
    '''</summary>
    Friend WithEvents I2SDATAS7 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS8 Control.
    '''</summary>
    Friend WithEvents I2SDATAS8 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATAS9 Control.
    '''</summary>
    Friend WithEvents I2SDATAS9 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASA Control.
    '''</summary>
    Friend WithEvents I2SDATASA As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASB Control.
    '''</summary>
    Friend WithEvents I2SDATASB As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASC Control.
    '''</summary>
    Friend WithEvents I2SDATASC As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASD Control.
    '''</summary>
    Friend WithEvents I2SDATASD As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASE Control.
    '''</summary>
    Friend WithEvents I2SDATASE As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASF Control.
    '''</summary>
    Friend WithEvents I2SDATASF As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASCH1 Control.
    '''</summary>
    Friend WithEvents I2SDATASCH1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SDATASCH2 Control.
    '''</summary>
    Friend WithEvents I2SDATASCH2 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SFalling Control.
    '''</summary>
    Friend WithEvents I2SFalling As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2S2Falling Control.
    '''</summary>
    Friend WithEvents I2S2Falling As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SLSBfirst Control.
    '''</summary>
    Friend WithEvents I2SLSBfirst As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SOffest Control.
    '''</summary>
    Friend WithEvents I2SOffest As System.Windows.Controls.ComboBox
    
    '''<summary>
    '''I2SHex Control.
    '''</summary>
    Friend WithEvents I2SHex As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SASCII Control.
    '''</summary>
    Friend WithEvents I2SASCII As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''I2SBinary Control.
    '''</summary>
    Friend WithEvents I2SBinary As System.Windows.Controls.RadioButton

#End Region
#Region "CANBus"

    '''<summary>
    '''CANBus Control.
    '''</summary>
    Friend WithEvents CANBus As System.Windows.Controls.TabItem
    
#End Region
End Class
