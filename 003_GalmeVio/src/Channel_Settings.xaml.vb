Imports System.Windows
Imports System.Windows.Controls


Partial Public Class ChannelSettings
    Inherits Window

    'CAN Tab

    Friend WithEvents CANL1 As Label
    ''' <summary>
    ''' The label suffixes run 1 to 9 and then A to F, which gives fifteen fields in this series.
    ''' The CH labels below follow it. Each field is declared WithEvents, so a Handles clause in
    ''' this class can attach to its events. If a field is later given a different Label, those
    ''' handlers move to the new object.
    ''' </summary>
    Friend WithEvents CANL2 As Label
    Friend WithEvents CANL3 As Label
    Friend WithEvents CANL4 As Label
    Friend WithEvents CANL5 As Label
    Friend WithEvents CANL6 As Label
    Friend WithEvents CANL7 As Label
    Friend WithEvents CANL8 As Label
    Friend WithEvents CANL9 As Label
    Friend WithEvents CANLA As Label
    Friend WithEvents CANLB As Label
    Friend WithEvents CANLC As Label
    Friend WithEvents CANLD As Label
    Friend WithEvents CANLE As Label
    Friend WithEvents CANLF As Label

    ''' <summary>
    ''' These two CH labels stand apart from the fifteen-member series and use their own suffix
    ''' form.
    ''' </summary>
    Friend WithEvents CANLCH1 As Label
    Friend WithEvents CANLCH2 As Label

    ''' <summary>
    ''' These seventeen buttons use the same 1 to F suffixes plus CH1 and CH2. In WPF, radio buttons
    ''' that share a parent panel or a GroupName uncheck one another. Which of these buttons exclude
    ''' each other depends on how they are laid out, not on these declarations.
    ''' </summary>
    Friend WithEvents CANDATAS1 As RadioButton
    Friend WithEvents CANDATAS2 As RadioButton
    Friend WithEvents CANDATAS3 As RadioButton
    Friend WithEvents CANDATAS4 As RadioButton
    Friend WithEvents CANDATAS5 As RadioButton
    Friend WithEvents CANDATAS6 As RadioButton
    Friend WithEvents CANDATAS7 As RadioButton
    Friend WithEvents CANDATAS8 As RadioButton
    Friend WithEvents CANDATAS9 As RadioButton
    Friend WithEvents CANDATASA As RadioButton
    Friend WithEvents CANDATASB As RadioButton
    Friend WithEvents CANDATASC As RadioButton
    Friend WithEvents CANDATASD As RadioButton
    Friend WithEvents CANDATASE As RadioButton
    Friend WithEvents CANDATASF As RadioButton
    Friend WithEvents CANDATASCH1 As RadioButton
    Friend WithEvents CANDATASCH2 As RadioButton

    ''' <summary>
    ''' These are plain TextBoxes, so whatever the user types arrives as a string. Any numeric
    ''' reading or min-to-max range check has to be done by code that reads their Text.
    ''' </summary>
    Friend WithEvents CANMinID As TextBox
    Friend WithEvents CANMaxID As TextBox
    ''' <summary>
    ''' These three format buttons are separate objects. Only WPF grouping by a shared parent or
    ''' GroupName makes checking one clear the others.
    ''' </summary>
    Friend WithEvents CANHex As RadioButton
    Friend WithEvents CANASCII As RadioButton
    Friend WithEvents CANBinary As RadioButton


    'Serial Bus Tab


    Friend WithEvents SerialL1 As Label
    ''' <summary>
    ''' The serial labels repeat the CAN label pattern: fifteen suffixes from 1 to 9 and then A to
    ''' F.
    ''' </summary>
    Friend WithEvents SerialL2 As Label
    Friend WithEvents SerialL3 As Label
    Friend WithEvents SerialL4 As Label
    Friend WithEvents SerialL5 As Label
    Friend WithEvents SerialL6 As Label
    Friend WithEvents SerialL7 As Label
    Friend WithEvents SerialL8 As Label
    Friend WithEvents SerialL9 As Label
    Friend WithEvents SerialLA As Label
    Friend WithEvents SerialLB As Label
    Friend WithEvents SerialLC As Label
    Friend WithEvents SerialLD As Label
    Friend WithEvents SerialLE As Label
    Friend WithEvents SerialLF As Label

    Friend WithEvents SerialLCH1 As Label
    Friend WithEvents SerialLCH2 As Label

    ''' <summary>
    ''' This row mirrors CANDATAS with seventeen buttons: fifteen suffixed 1 to F, then CH1 and CH2.
    ''' </summary>
    Friend WithEvents SerialS1 As RadioButton
    Friend WithEvents SerialS2 As RadioButton
    Friend WithEvents SerialS3 As RadioButton
    Friend WithEvents SerialS4 As RadioButton
    Friend WithEvents SerialS5 As RadioButton
    Friend WithEvents SerialS6 As RadioButton
    Friend WithEvents SerialS7 As RadioButton
    Friend WithEvents SerialS8 As RadioButton
    Friend WithEvents SerialS9 As RadioButton
    Friend WithEvents SerialSA As RadioButton
    Friend WithEvents SerialSB As RadioButton
    Friend WithEvents SerialSC As RadioButton
    Friend WithEvents SerialSD As RadioButton
    Friend WithEvents SerialSE As RadioButton
    Friend WithEvents SerialSF As RadioButton
    Friend WithEvents SerialSCH1 As RadioButton
    Friend WithEvents SerialSCH2 As RadioButton

    ''' <summary>
    ''' A further parallel row of seventeen buttons uses the same suffix sequence as SerialS.
    ''' </summary>
    Friend WithEvents SerialSCKS1 As RadioButton
    Friend WithEvents SerialSCKS2 As RadioButton
    Friend WithEvents SerialSCKS3 As RadioButton
    Friend WithEvents SerialSCKS4 As RadioButton
    Friend WithEvents SerialSCKS5 As RadioButton
    Friend WithEvents SerialSCKS6 As RadioButton
    Friend WithEvents SerialSCKS7 As RadioButton
    Friend WithEvents SerialSCKS8 As RadioButton
    Friend WithEvents SerialSCKS9 As RadioButton
    Friend WithEvents SerialSCKSA As RadioButton
    Friend WithEvents SerialSCKSB As RadioButton
    Friend WithEvents SerialSCKSC As RadioButton
    Friend WithEvents SerialSCKSD As RadioButton
    Friend WithEvents SerialSCKSE As RadioButton
    Friend WithEvents SerialSCKSF As RadioButton
    Friend WithEvents SerialSCKSCH1 As RadioButton
    Friend WithEvents SerialSCKSCH2 As RadioButton

    ''' <summary>
    ''' This series declares seven buttons, with suffixes 1 to 7.
    ''' </summary>
    Friend WithEvents SerialDATAS1 As RadioButton
    Friend WithEvents SerialDATAS2 As RadioButton
    Friend WithEvents SerialDATAS3 As RadioButton
    Friend WithEvents SerialDATAS4 As RadioButton
    Friend WithEvents SerialDATAS5 As RadioButton
    Friend WithEvents SerialDATAS6 As RadioButton
    Friend WithEvents SerialDATAS7 As RadioButton

End Class
