Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Partial Public Class ChannelSettings
	Inherits Window

    ''' <summary>
    ''' These fields are Friend WithEvents, so any Handles clause that names them is attached when
    ''' the field is assigned. Assigning a different control moves those handlers to it, and
    ''' assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents SPILCH3 As Label
    ''' <summary>
    ''' SPILCH4 is Nothing until something assigns it, as is every field declared here, so reading
    ''' its Content or any other member before then throws a NullReferenceException. Because it is
    ''' Friend, any code in the same assembly can read or replace it, not just this window.
    ''' </summary>
    Friend WithEvents SPILCH4 As Label
    ''' <summary>
    ''' ChannelRadio1 through ChannelRadio107 are 107 separate fields rather than an array or list,
    ''' so code that picks a button by channel number cannot index into them. It has to name each
    ''' field or find the control another way, and each added channel needs its own field here.
    ''' </summary>
    Friend WithEvents ChannelRadio1 As RadioButton
    Friend WithEvents ChannelRadio2 As RadioButton
    Friend WithEvents ChannelRadio3 As RadioButton
    Friend WithEvents ChannelRadio4 As RadioButton
    Friend WithEvents ChannelRadio5 As RadioButton
    Friend WithEvents ChannelRadio6 As RadioButton
    Friend WithEvents ChannelRadio7 As RadioButton
    Friend WithEvents ChannelRadio8 As RadioButton
    Friend WithEvents ChannelRadio9 As RadioButton
    Friend WithEvents ChannelRadio10 As RadioButton
    Friend WithEvents ChannelRadio11 As RadioButton
    Friend WithEvents ChannelRadio12 As RadioButton
    Friend WithEvents ChannelRadio13 As RadioButton
    Friend WithEvents ChannelRadio14 As RadioButton
    Friend WithEvents ChannelRadio15 As RadioButton
    Friend WithEvents ChannelRadio16 As RadioButton
    Friend WithEvents ChannelRadio17 As RadioButton
    Friend WithEvents ChannelRadio18 As RadioButton
    Friend WithEvents ChannelRadio19 As RadioButton
    Friend WithEvents ChannelRadio20 As RadioButton
    Friend WithEvents ChannelRadio21 As RadioButton
    Friend WithEvents ChannelRadio22 As RadioButton
    Friend WithEvents ChannelRadio23 As RadioButton
    Friend WithEvents ChannelRadio24 As RadioButton
    Friend WithEvents ChannelRadio25 As RadioButton
    Friend WithEvents ChannelRadio26 As RadioButton
    Friend WithEvents ChannelRadio27 As RadioButton
    Friend WithEvents ChannelRadio28 As RadioButton
    Friend WithEvents ChannelRadio29 As RadioButton
    Friend WithEvents ChannelRadio30 As RadioButton
    Friend WithEvents ChannelRadio31 As RadioButton
    Friend WithEvents ChannelRadio32 As RadioButton
    Friend WithEvents ChannelRadio33 As RadioButton
    Friend WithEvents ChannelRadio34 As RadioButton
    Friend WithEvents ChannelRadio35 As RadioButton
    Friend WithEvents ChannelRadio36 As RadioButton
    Friend WithEvents ChannelRadio37 As RadioButton
    Friend WithEvents ChannelRadio38 As RadioButton
    Friend WithEvents ChannelRadio39 As RadioButton
    Friend WithEvents ChannelRadio40 As RadioButton
    Friend WithEvents ChannelRadio41 As RadioButton
    Friend WithEvents ChannelRadio42 As RadioButton
    Friend WithEvents ChannelRadio43 As RadioButton
    Friend WithEvents ChannelRadio44 As RadioButton
    Friend WithEvents ChannelRadio45 As RadioButton
    Friend WithEvents ChannelRadio46 As RadioButton
    Friend WithEvents ChannelRadio47 As RadioButton
    Friend WithEvents ChannelRadio48 As RadioButton
    Friend WithEvents ChannelRadio49 As RadioButton
    ''' <summary>
    ''' In WPF, radio buttons with no GroupName are mutually exclusive only with sibling buttons in
    ''' the same parent panel. Whether checking one numbered button clears another therefore depends
    ''' on where each is placed and which GroupName it gets, not on these declarations.
    ''' </summary>
    Friend WithEvents ChannelRadio50 As RadioButton
    Friend WithEvents ChannelRadio51 As RadioButton
    Friend WithEvents ChannelRadio52 As RadioButton
    Friend WithEvents ChannelRadio53 As RadioButton
    Friend WithEvents ChannelRadio54 As RadioButton
    Friend WithEvents ChannelRadio55 As RadioButton
    Friend WithEvents ChannelRadio56 As RadioButton
    Friend WithEvents ChannelRadio57 As RadioButton
    Friend WithEvents ChannelRadio58 As RadioButton
    Friend WithEvents ChannelRadio59 As RadioButton
    Friend WithEvents ChannelRadio60 As RadioButton
    Friend WithEvents ChannelRadio61 As RadioButton
    Friend WithEvents ChannelRadio62 As RadioButton
    Friend WithEvents ChannelRadio63 As RadioButton
    Friend WithEvents ChannelRadio64 As RadioButton
    Friend WithEvents ChannelRadio65 As RadioButton
    Friend WithEvents ChannelRadio66 As RadioButton
    Friend WithEvents ChannelRadio67 As RadioButton
    Friend WithEvents ChannelRadio68 As RadioButton
    Friend WithEvents ChannelRadio69 As RadioButton
    Friend WithEvents ChannelRadio70 As RadioButton
    Friend WithEvents ChannelRadio71 As RadioButton
    Friend WithEvents ChannelRadio72 As RadioButton
    ''' <summary>
    ''' IsChecked on each of these buttons is a Nullable(Of Boolean). A VB If treats Nothing as
    ''' False, but CBool or .Value throws when the value is Nothing, so code reading the channel
    ''' state should allow for the unset case.
    ''' </summary>
    Friend WithEvents ChannelRadio73 As RadioButton
    Friend WithEvents ChannelRadio74 As RadioButton
    Friend WithEvents ChannelRadio75 As RadioButton
    Friend WithEvents ChannelRadio76 As RadioButton
    Friend WithEvents ChannelRadio77 As RadioButton
    Friend WithEvents ChannelRadio78 As RadioButton
    Friend WithEvents ChannelRadio79 As RadioButton
    Friend WithEvents ChannelRadio80 As RadioButton
    Friend WithEvents ChannelRadio81 As RadioButton
    Friend WithEvents ChannelRadio82 As RadioButton
    Friend WithEvents ChannelRadio83 As RadioButton
    Friend WithEvents ChannelRadio84 As RadioButton
    Friend WithEvents ChannelRadio85 As RadioButton
    Friend WithEvents ChannelRadio86 As RadioButton
    Friend WithEvents ChannelRadio87 As RadioButton
    Friend WithEvents ChannelRadio88 As RadioButton
    Friend WithEvents ChannelRadio89 As RadioButton
    Friend WithEvents ChannelRadio90 As RadioButton
    Friend WithEvents ChannelRadio91 As RadioButton
    Friend WithEvents ChannelRadio92 As RadioButton
    Friend WithEvents ChannelRadio93 As RadioButton
    Friend WithEvents ChannelRadio94 As RadioButton
    Friend WithEvents ChannelRadio95 As RadioButton
    Friend WithEvents ChannelRadio96 As RadioButton
    Friend WithEvents ChannelRadio97 As RadioButton
    Friend WithEvents ChannelRadio98 As RadioButton
    Friend WithEvents ChannelRadio99 As RadioButton
    Friend WithEvents ChannelRadio100 As RadioButton
    Friend WithEvents ChannelRadio101 As RadioButton
    Friend WithEvents ChannelRadio102 As RadioButton
    Friend WithEvents ChannelRadio103 As RadioButton
    Friend WithEvents ChannelRadio104 As RadioButton
    Friend WithEvents ChannelRadio105 As RadioButton
    Friend WithEvents ChannelRadio106 As RadioButton
    Friend WithEvents ChannelRadio107 As RadioButton
    ''' <summary>
    ''' SDIOFalling has the same RadioButton type but sits outside the numbered run, so a scan by
    ''' name from ChannelRadio1 to ChannelRadio107 skips it. If it shares a parent panel or
    ''' GroupName with those buttons, checking it still unchecks them under the WPF grouping rule.
    ''' </summary>
    Friend WithEvents SDIOFalling As RadioButton
End Class
