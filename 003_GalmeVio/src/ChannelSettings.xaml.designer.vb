Option Strict On
Option Explicit On


Partial Public Class ChannelSettings
    Inherits System.Windows.Window
    
    Friend WithEvents ASYNCLE As System.Windows.Controls.Label
    
    Friend WithEvents ASYNCLF As System.Windows.Controls.Label
    
    Friend WithEvents ASYNCLCH1 As System.Windows.Controls.Label
    
    Friend WithEvents ASYNCLCH2 As System.Windows.Controls.Label
    
    Friend WithEvents ASYNCDATAS1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS2 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS3 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS4 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS5 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS6 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS7 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS8 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATAS9 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASA As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASB As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASC As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASD As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASE As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASF As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASCH1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATASCH2 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S2 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S3 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S4 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S5 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S6 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S7 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S8 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2S9 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SA As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SB As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SC As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SD As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SE As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SF As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SCH1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCDATA2SCH2 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNC7 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNC8 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNC9 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNC10 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNC20 As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCParityEven As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCParityOdd As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCParityMark As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCParitySpace As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCHex As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCASCII As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCBinary As System.Windows.Controls.RadioButton
    
    Friend WithEvents ASYNCInvertOff As System.Windows.Controls.RadioButton
    
    Friend WithEvents Baud As System.Windows.Controls.TextBox
    
    Friend WithEvents SerialLSBfirst1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OneWireBus As System.Windows.Controls.TabItem
    
    Friend WithEvents OWL1 As System.Windows.Controls.Label
    
    Friend WithEvents OWL2 As System.Windows.Controls.Label
    
    Friend WithEvents OWL3 As System.Windows.Controls.Label
    
    Friend WithEvents OWL4 As System.Windows.Controls.Label
    
    Friend WithEvents OWL5 As System.Windows.Controls.Label
    
    Friend WithEvents OWL6 As System.Windows.Controls.Label
    
    Friend WithEvents OWL7 As System.Windows.Controls.Label
    
    Friend WithEvents OWL8 As System.Windows.Controls.Label
    
    Friend WithEvents OWL9 As System.Windows.Controls.Label
    
    Friend WithEvents OWLA As System.Windows.Controls.Label
    
    Friend WithEvents OWLB As System.Windows.Controls.Label
    
    Friend WithEvents OWLC As System.Windows.Controls.Label
    
    Friend WithEvents OWLD As System.Windows.Controls.Label
    
    Friend WithEvents OWLE As System.Windows.Controls.Label
    
    Friend WithEvents OWLF As System.Windows.Controls.Label
    
    Friend WithEvents OWLCH1 As System.Windows.Controls.Label
    
    Friend WithEvents OWLCH2 As System.Windows.Controls.Label
    
    Friend WithEvents OWS1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS2 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS3 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS4 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS5 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS6 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS7 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS8 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWS9 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSA As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSB As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSC As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSD As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSE As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSF As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSCH1 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OWSCH2 As System.Windows.Controls.RadioButton
    
    Friend WithEvents OneWireHex As System.Windows.Controls.RadioButton
    
    Friend WithEvents OneWireASCII As System.Windows.Controls.RadioButton
    
    Friend WithEvents OneWireBinary As System.Windows.Controls.RadioButton
End Class
