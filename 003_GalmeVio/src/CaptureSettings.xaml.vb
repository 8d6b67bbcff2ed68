' Loads the capture trigger settings from SavedVariable into this window's controls and writes
' them back. On load, SetGUIforTrigger fills check boxes, combo boxes, text boxes and four rows of
' sixteen digital labels. On Save or Apply, SaveTriggerSettingFromGUI reads everything back into
' SavedVariable and then calls RxControlPanel.SetTriggersNew. Each digital label cycles through X,
' 1 and 0 when clicked; X leaves its channel out of the mask. SavedVariable is touched only by a
' load or a save, so closing through Cancel leaves it as it was.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Math
Imports System.Windows.DataObject

''' <summary>
''' Window whose trigger controls mirror the trigger fields of SavedVariable. The label grid keeps
''' no state of its own beyond the Content strings "X", "1" and "0". The fill and read methods below
''' convert between those strings and 16-bit masks, where label n of a row always pairs with bit
''' 2^n.
''' </summary>
Public Class CaptureSettingsWindow

    ''' <summary>
    ''' Writes the X trigger's From row. For each label n from 0 to 15 it tests bit 2^n. A clear
    ''' mask bit shows X; a set one shows 1 or 0 from the same bit of TrigX_DigitalQualifierFrom.
    ''' Example: mask 5 and From 4 give Fromx0 = 0, Fromx1 = X, Fromx2 = 1, and X on labels 3 to 15.
    ''' Bits above 15 are never looked at. The return value is always the empty string, so callers
    ''' use the method only for its effect on the labels.
    ''' </summary>
    Public Function FillGUIDigitalXFrom() As String

        ' Both fields are copied into locals once, so all sixteen blocks below test the same pair
        ' of values.
        Dim ChMask As Integer = SavedVariable.TrigX_DigitalQualifierChannelMask
        Dim Values As Integer = SavedVariable.TrigX_DigitalQualifierFrom

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Fromx0
        ' Option Strict is off, so the Integer result of And is read as a Boolean: any nonzero
        ' result, meaning this channel's bit is set, counts as True.
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                ' Reached only for channels in the mask, so a value bit whose mask bit is clear is
                ' never shown.
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            ' X marks a channel outside the mask; GetMaskfromGUIFromX turns exactly these labels
            ' back into clear mask bits.
            CheckBoxLabel.Content = "X"
        End If

        ' Each following block repeats the test with the next power of two and the next label.
        ChannelNumber = 2
        CheckBoxLabel = Fromx1
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4
        CheckBoxLabel = Fromx2
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8
        CheckBoxLabel = Fromx3
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16
        CheckBoxLabel = Fromx4
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32
        CheckBoxLabel = Fromx5
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 64
        CheckBoxLabel = Fromx6
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 128
        CheckBoxLabel = Fromx7
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ' Bits 8 to 15 follow the same pattern on Fromx8 to Fromx15; for example, mask 256 with
        ' From 256 shows 1 on Fromx8.
        ChannelNumber = 256
        CheckBoxLabel = Fromx8
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 512
        CheckBoxLabel = Fromx9
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Fromx10
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Fromx11
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Fromx12
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Fromx13
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Fromx14
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ' Bit 15, value 32768, is the last one; a mask of 65535 would put every label under the
        ' value test.
        ChannelNumber = 32768
        CheckBoxLabel = Fromx15
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Applies the X From row mapping to the Fromy labels, using TrigY_DigitalQualifierChannelMask
    ''' and TrigY_DigitalQualifierFrom. Example: mask 32768 and From 0 show 0 on Fromy15 and X on
    ''' the other fifteen labels.
    ''' </summary>
    Public Function FillGUIDigitalYFrom() As String


        ' The Y trigger has its own mask, shared by both Y rows, just as both X rows share the X
        ' mask.
        Dim ChMask As Integer = SavedVariable.TrigY_DigitalQualifierChannelMask
        Dim Values As Integer = SavedVariable.TrigY_DigitalQualifierFrom

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Fromy0
        ' As in the X rows, the nonzero And result for the current ChannelNumber alone decides
        ' this branch.
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If

        ' Fromy1 pairs with bit value 2; with Y mask 2 and From 0, this label shows 0.
        ChannelNumber = 2
        CheckBoxLabel = Fromy1
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4
        CheckBoxLabel = Fromy2
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8
        CheckBoxLabel = Fromy3
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16
        CheckBoxLabel = Fromy4
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32
        CheckBoxLabel = Fromy5
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 64
        CheckBoxLabel = Fromy6
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 128
        CheckBoxLabel = Fromy7
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 256
        CheckBoxLabel = Fromy8
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 512
        CheckBoxLabel = Fromy9
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Fromy10
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Fromy11
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Fromy12
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Fromy13
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Fromy14
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Fromy15
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Fills the Tox row from TrigX_DigitalQualifierTo under the same X mask as the From row, so
    ''' after a load a channel shows X in both X rows or in neither. Example: mask 3 and To 2 give
    ''' Tox0 = 0, Tox1 = 1 and X on the rest.
    ''' </summary>
    Public Function FillGUIDigitalXto() As String

        Dim ChMask As Integer = SavedVariable.TrigX_DigitalQualifierChannelMask
        ' Only the value field differs from FillGUIDigitalXFrom; the mask is the same
        ' SavedVariable field.
        Dim Values As Integer = SavedVariable.TrigX_DigitalQualifierTo

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Tox0
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If

        ' Tox1 tests bit 1, value 2; with mask 3 and To 2 it shows 1.
        ChannelNumber = 2
        CheckBoxLabel = Tox1
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4
        CheckBoxLabel = Tox2
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8
        CheckBoxLabel = Tox3
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16
        CheckBoxLabel = Tox4
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32
        CheckBoxLabel = Tox5
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 64
        CheckBoxLabel = Tox6
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 128
        CheckBoxLabel = Tox7
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 256
        CheckBoxLabel = Tox8
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 512
        CheckBoxLabel = Tox9
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Tox10
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Tox11
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Tox12
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Tox13
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Tox14
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Tox15
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Fills the Toy labels the same way, from TrigY_DigitalQualifierTo under the Y mask;
    ''' SetGUIforTrigger calls it right after FillGUIDigitalYFrom.
    ''' </summary>
    Public Function FillGUIDigitalYto() As String


        ' This is the same Y mask as in FillGUIDigitalYFrom, so right after loading both Y rows
        ' agree on which channels show X.
        Dim ChMask As Integer = SavedVariable.TrigY_DigitalQualifierChannelMask
        Dim Values As Integer = SavedVariable.TrigY_DigitalQualifierTo

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Toy0
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If

        ' Toy1 pairs with bit value 2, Toy2 with 4, and so on up to Toy15 with 32768.
        ChannelNumber = 2
        CheckBoxLabel = Toy1
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4
        CheckBoxLabel = Toy2
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8
        CheckBoxLabel = Toy3
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16
        CheckBoxLabel = Toy4
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32
        CheckBoxLabel = Toy5
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 64
        CheckBoxLabel = Toy6
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 128
        CheckBoxLabel = Toy7
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 256
        CheckBoxLabel = Toy8
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 512
        CheckBoxLabel = Toy9
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Toy10
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Toy11
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Toy12
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Toy13
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Toy14
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Toy15
        If ChMask And ChannelNumber Then
            If Values And ChannelNumber Then
                CheckBoxLabel.Content = "1"
            Else
                CheckBoxLabel.Content = "0"
            End If
        Else
            CheckBoxLabel.Content = "X"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Rebuilds the X channel mask from the Fromx labels alone. Every label whose text is not X
    ''' sets bit 2^n, whether it shows 1 or 0. Example: Fromx0 = 1, Fromx1 = X, Fromx2 = 0 and the
    ''' rest X give 1 Or 4 = 5. All sixteen at X give 0; none at X gives 65535. The Tox labels are
    ''' not read, so their X marks have no effect on the mask.
    ''' </summary>
    Public Function GetMaskfromGUIFromX() As Integer


        ' Bits are only ever added with Or, so the blocks could run in any order and give the same
        ' result.
        Dim ChMask As Integer = 0

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Fromx0
        ' Content is an Object, so this is a late-bound string comparison. Any text other than X
        ' counts as a selected channel.
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If

        ' Fromx1 adds 2; the later labels add 4, 8 and so on up to 32768.
        ChannelNumber = 2
        CheckBoxLabel = Fromx1
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 4
        CheckBoxLabel = Fromx2
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 8
        CheckBoxLabel = Fromx3
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 16
        CheckBoxLabel = Fromx4
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 32
        CheckBoxLabel = Fromx5
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 64
        CheckBoxLabel = Fromx6
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 128
        CheckBoxLabel = Fromx7
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 256
        CheckBoxLabel = Fromx8
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 512
        CheckBoxLabel = Fromx9
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Fromx10
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Fromx11
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Fromx12
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Fromx13
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Fromx14
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Fromx15
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ' The result lies between 0 and 65535.
        Return ChMask

    End Function

    ''' <summary>
    ''' Reads only the Fromy labels, like GetMaskfromGUIFromX does for X. SaveTriggerSettingFromGUI
    ''' stores the result in TrigY_DigitalQualifierChannelMask. Example: if only Fromy3 is not X,
    ''' the result is 8.
    ''' </summary>
    Public Function GetMaskfromGUIFromY() As Integer


        Dim ChMask As Integer = 0

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Fromy0
        ' A label showing 1 and a label showing 0 both set the bit, because the mask records which
        ' channels take part, not their level.
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If

        ChannelNumber = 2
        CheckBoxLabel = Fromy1
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 4
        CheckBoxLabel = Fromy2
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 8
        CheckBoxLabel = Fromy3
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 16
        CheckBoxLabel = Fromy4
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 32
        CheckBoxLabel = Fromy5
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 64
        CheckBoxLabel = Fromy6
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 128
        CheckBoxLabel = Fromy7
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 256
        CheckBoxLabel = Fromy8
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 512
        CheckBoxLabel = Fromy9
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Fromy10
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Fromy11
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Fromy12
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Fromy13
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Fromy14
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Fromy15
        If CheckBoxLabel.Content <> "X" Then
            ChMask = ChMask Or ChannelNumber
        End If
        Return ChMask

    End Function

    ''' <summary>
    ''' Builds the X From value: each Fromx label whose text is not 0 sets bit 2^n, so a label
    ''' showing X sets its bit too. Example: Fromx0 = 1, Fromx1 = X, Fromx2 = 0 and the rest X give
    ''' 65535 minus 4, which is 65531. Under mask 5, only bit 0 (set) and bit 2 (clear) are then
    ''' shown by FillGUIDigitalXFrom after a reload.
    ''' </summary>
    Public Function GetValuefromGUIFromX() As Integer

        Dim val As Integer = 0

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Fromx0
        ' The test is against 0 rather than 1, which is why X labels become set bits here.
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If

        ChannelNumber = 2
        CheckBoxLabel = Fromx1
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4
        CheckBoxLabel = Fromx2
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8
        CheckBoxLabel = Fromx3
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16
        CheckBoxLabel = Fromx4
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32
        CheckBoxLabel = Fromx5
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 64
        CheckBoxLabel = Fromx6
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 128
        CheckBoxLabel = Fromx7
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 256
        CheckBoxLabel = Fromx8
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 512
        CheckBoxLabel = Fromx9
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Fromx10
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Fromx11
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Fromx12
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Fromx13
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Fromx14
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Fromx15
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ' The result lies between 0 and 65535 and does not depend on the mask.
        Return val

    End Function

    ''' <summary>
    ''' Packs the Tox labels into TrigX_DigitalQualifierTo with the same not-0 test. The mask for
    ''' these bits still comes from the From row only. So a Tox label set to 1 on a channel whose
    ''' Fromx label is X is stored, but shows as X after a reload.
    ''' </summary>
    Public Function GetValuefromGUIToX() As Integer

        Dim val As Integer = 0

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Tox0
        ' Example: Tox4 showing 1 or X adds 16, while Tox4 showing 0 adds nothing.
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If

        ChannelNumber = 2
        CheckBoxLabel = Tox1
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4
        CheckBoxLabel = Tox2
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8
        CheckBoxLabel = Tox3
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16
        CheckBoxLabel = Tox4
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32
        CheckBoxLabel = Tox5
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 64
        CheckBoxLabel = Tox6
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 128
        CheckBoxLabel = Tox7
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 256
        CheckBoxLabel = Tox8
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 512
        CheckBoxLabel = Tox9
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Tox10
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Tox11
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Tox12
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Tox13
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Tox14
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Tox15
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        Return val

    End Function

    ''' <summary>
    ''' Collects TrigY_DigitalQualifierFrom from the Fromy labels with the same not-0 test. Example:
    ''' Fromy15 = 0 and all others X give 32767.
    ''' </summary>
    Public Function GetValuefromGUIFromY() As Integer

        Dim val As Integer = 0

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Fromy0
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If

        ChannelNumber = 2
        CheckBoxLabel = Fromy1
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4
        CheckBoxLabel = Fromy2
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8
        CheckBoxLabel = Fromy3
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16
        CheckBoxLabel = Fromy4
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32
        CheckBoxLabel = Fromy5
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 64
        CheckBoxLabel = Fromy6
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 128
        CheckBoxLabel = Fromy7
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 256
        CheckBoxLabel = Fromy8
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 512
        CheckBoxLabel = Fromy9
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Fromy10
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Fromy11
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Fromy12
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Fromy13
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Fromy14
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Fromy15
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        Return val

    End Function

    ''' <summary>
    ''' Collects TrigY_DigitalQualifierTo from the Toy labels. If every Toy label shows 0 the result
    ''' is 0; if none does, it is 65535.
    ''' </summary>
    Public Function GetValuefromGUIToY() As Integer

        Dim val As Integer = 0

        Dim ChannelNumber As Integer
        Dim CheckBoxLabel As Label

        ChannelNumber = 1
        CheckBoxLabel = Toy0
        ' The bit order matches FillGUIDigitalYto, so a save followed by a reload puts each level
        ' back on the same Toy label.
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If

        ChannelNumber = 2
        CheckBoxLabel = Toy1
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4
        CheckBoxLabel = Toy2
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8
        CheckBoxLabel = Toy3
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16
        CheckBoxLabel = Toy4
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32
        CheckBoxLabel = Toy5
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 64
        CheckBoxLabel = Toy6
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 128
        CheckBoxLabel = Toy7
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 256
        CheckBoxLabel = Toy8
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 512
        CheckBoxLabel = Toy9
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 1024
        CheckBoxLabel = Toy10
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 2048
        CheckBoxLabel = Toy11
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 4096
        CheckBoxLabel = Toy12
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 8192
        CheckBoxLabel = Toy13
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 16384
        CheckBoxLabel = Toy14
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        ChannelNumber = 32768
        CheckBoxLabel = Toy15
        If CheckBoxLabel.Content <> "0" Then
            val = val Or ChannelNumber
        End If
        Return val

    End Function

    ''' <summary>
    ''' Copies every trigger control into SavedVariable in a fixed order: mode flags, then the X
    ''' trigger, then the Y trigger, then RxControlPanel.SetTriggersNew. Check boxes become Boolean
    ''' flags and combo box indexes become inversion flags or channel numbers. Voltage text is
    ''' parsed with Val, the label rows are packed by the GetMask and GetValue helpers, and time
    ''' text is scaled and clamped. The Save button calls it before closing; ApplyButton_Click calls
    ''' it without closing.
    ''' </summary>
    Public Sub SaveTriggerSettingFromGUI()

        ' All six mode flags are cleared first, so a mode unchecked since the last save does not
        ' stay enabled. TrigNow has no flag of its own, so with it chosen all six stay False.
        SavedVariable.TrigXEnabled = False
        SavedVariable.TrigYEnabled = False
        SavedVariable.TrigXorYEnabled = False
        SavedVariable.TrigXandYEnabled = False
        SavedVariable.TrigXthenYEnabled = False
        SavedVariable.TrigYthenXEnabled = False

        ' update trig X settings
        If TriggerSettings.TrigNow.IsChecked Then
            TriggerSettings.TrigNow.IsChecked = True
        End If

        If TriggerSettings.TrigX.IsChecked Then
            SavedVariable.TrigXEnabled = True
        End If

        If TriggerSettings.TrigY.IsChecked Then
            SavedVariable.TrigYEnabled = True
        End If

        If TriggerSettings.TrigXorY.IsChecked Then
            SavedVariable.TrigXorYEnabled = True
        End If

        If TriggerSettings.TrigXandY.IsChecked Then
            SavedVariable.TrigXandYEnabled = True
        End If

        If TriggerSettings.TrigXthenY.IsChecked Then
            SavedVariable.TrigXthenYEnabled = True
        End If

        If TriggerSettings.TrigYthenX.IsChecked Then
            SavedVariable.TrigYthenXEnabled = True
        End If

        ' Each X option below is written in both branches, so nothing from an earlier save carries
        ' over unless the control still holds it.
        If TriggerSettings.TimeRangeEnable_1.IsChecked Then
            SavedVariable.TrigX_QualifyTimeEnabled = True
        Else
            SavedVariable.TrigX_QualifyTimeEnabled = False
        End If

        ' Index 0 of a compare combo box stores False and any other index stores True;
        ' SetGUIforTrigger maps True back to index 1.
        If TriggerSettings.TimeQualOccurs.SelectedIndex = 0 Then
            SavedVariable.TrigX_InvertTimeQualifierEnabled = False
        Else
            SavedVariable.TrigX_InvertTimeQualifierEnabled = True
        End If

        If TriggerSettings.DigitalEdgeEnable1.IsChecked Then
            SavedVariable.TrigX_DigitalEdgeEnabled = True
        Else
            SavedVariable.TrigX_DigitalEdgeEnabled = False
        End If

        If TriggerSettings.AnalogEdgeEnable1.IsChecked Then
            SavedVariable.TrigX_AnalogEdgeEnabled = True
        Else
            SavedVariable.TrigX_AnalogEdgeEnabled = False
        End If

        If TriggerSettings.DigitalStatesEnable1.IsChecked Then
            SavedVariable.TrigX_QualifyDigitalEnabled = True
        Else
            SavedVariable.TrigX_QualifyDigitalEnabled = False
        End If

        If TriggerSettings.AnalogRangeEnable1.IsChecked Then
            SavedVariable.TrigX_QualifyAnalogEnabled = True
        Else
            SavedVariable.TrigX_QualifyAnalogEnabled = False
        End If

        If TriggerSettings.DigitalStateCompare1.SelectedIndex = 0 Then
            SavedVariable.TrigX_InvertDigitalQualifierEnabled = False
        Else
            SavedVariable.TrigX_InvertDigitalQualifierEnabled = True
        End If

        If TriggerSettings.AnalogCompare1.SelectedIndex = 0 Then
            SavedVariable.TrigX_InvertAnalogQualifierEnabled = False
        Else
            SavedVariable.TrigX_InvertAnalogQualifierEnabled = True
        End If

        ' The "pick one" entry added by SetGUIforTrigger has tag -1, so leaving it selected keeps
        ' the previously saved edge channel instead of overwriting it. Other entries carry a
        ' WaveSignals value as their tag, read here late-bound.
        If TriggerSettings.DigitalSignalName1.SelectedItem.tag >= 0 Then
            SavedVariable.TrigX_DigitalEdgeChannel = TriggerSettings.DigitalSignalName1.SelectedItem.tag
        End If

        ' Index 0 stores -1, the Integer value of True in Visual Basic, and any other index stores
        ' 0. SetGUIforTrigger tests the field as a Boolean, so -1 selects index 0 again on load.
        If TriggerSettings.DigitalEdge1.SelectedIndex = 0 Then
            SavedVariable.TrigX_DigitalEdgeRising = -1
        Else
            SavedVariable.TrigX_DigitalEdgeRising = 0
        End If

        ' Stored one-based: index 0 becomes channel 1 and index 1 becomes channel 2. On load,
        ' channel 1 maps back to index 0 and any other number, including 0 from an empty selection
        ' (index -1), to index 1.
        SavedVariable.TrigX_AnalogEdgeChannel = TriggerSettings.AnalogSignalNameEdge1.SelectedIndex + 1

        If TriggerSettings.AnalogEdge1.SelectedIndex = 0 Then
            SavedVariable.TrigX_AnalogEdgeRising = -1
        Else
            SavedVariable.TrigX_AnalogEdgeRising = 0
        End If

        ' Val reads the leading number of the text, always with a period as the decimal point, and
        ' returns 0 when there is none. So "abc" stores 0 and "2.5V" stores 2.5. The threshold is
        ' stored as typed, while the range bounds below go through CountGivenVolts.
        SavedVariable.TrigX_AnalogTriggerLevel = Val(TriggerSettings.VoltageThreshold1.Text)

        ' The mask is taken from the From row only. Both values use the same bit layout, so bit n
        ' of all three fields refers to one channel.
        SavedVariable.TrigX_DigitalQualifierChannelMask = GetMaskfromGUIFromX()
        SavedVariable.TrigX_DigitalQualifierFrom = GetValuefromGUIFromX()
        SavedVariable.TrigX_DigitalQualifierTo = GetValuefromGUIToX()

        ' The field is zero-based, 0 or 1. CountGivenVolts and VoltsGivenADCCount receive it plus
        ' one, 1 or 2, which is the same numbering as the analog edge channel.
        If TriggerSettings.AnalogSignalNameRange1.SelectedIndex = 0 Then
            SavedVariable.TrigX_AnalogQualifierChannel = 0
        Else
            SavedVariable.TrigX_AnalogQualifierChannel = 1
        End If

        ' Both bounds are converted with the channel just stored, so the counts follow the range
        ' channel chosen above.
        SavedVariable.TrigX_AnalogQualifierFrom = CountGivenVolts(Val(TriggerSettings.VoltageFrom1.Text), SavedVariable.TrigX_AnalogQualifierChannel + 1)
        SavedVariable.TrigX_AnalogQualifierTo = CountGivenVolts(Val(TriggerSettings.VoltageTo1.Text), SavedVariable.TrigX_AnalogQualifierChannel + 1)

        Dim tmp As Integer
        ' The bounds are ordered by their converted counts, so entering them in reverse is
        ' accepted. If From converts to 900 and To to 100, From ends up 100 and To 900. Equal
        ' counts are left as they are.
        If SavedVariable.TrigX_AnalogQualifierFrom > SavedVariable.TrigX_AnalogQualifierTo Then
            tmp = SavedVariable.TrigX_AnalogQualifierFrom
            SavedVariable.TrigX_AnalogQualifierFrom = SavedVariable.TrigX_AnalogQualifierTo
            SavedVariable.TrigX_AnalogQualifierTo = tmp
        End If

        Dim valD As Double

        ' The time text is scaled by 100,000,000 into a Double. Example: "0.5" gives 50,000,000,
        ' and "25" gives 2,500,000,000, which the next check cuts to 2,000,000,000.
        valD = Val(TriggerSettings.TimeFrom.Text) * 100000000
        Dim valD2 As Double = Val(TriggerSettings.TimeTo.Text) * 100000000

        ' Clamping to the range 0 to 2,000,000,000 keeps the value below the Integer maximum of
        ' 2,147,483,647; text above 20 is stored as that upper bound.
        If valD > 2000000000 Then
            valD = 2000000000
        End If

        If valD2 > 2000000000 Then
            valD2 = 2000000000
        End If


        ' Negative text such as "-1" becomes 0.
        If valD < 0 Then
            valD = 0
        End If

        If valD2 < 0 Then
            valD2 = 0
        End If

        ' Unlike the analog bounds, the start and end are not reordered, so a start above the end
        ' is stored as entered.
        SavedVariable.TrigX_TimeQualifierStart = valD
        SavedVariable.TrigX_TimeQualifierEnd = valD2

        ' update trig Y settings


        If TriggerSettings.DigitalEdgeEnable2.IsChecked Then
            ' The Y section repeats the X steps, using the controls numbered 2 and the TrigY
            ' fields.
            SavedVariable.TrigY_DigitalEdgeEnabled = True
        Else
            SavedVariable.TrigY_DigitalEdgeEnabled = False
        End If

        If TriggerSettings.AnalogEdgeEnable2.IsChecked Then
            SavedVariable.TrigY_AnalogEdgeEnabled = True
        Else
            SavedVariable.TrigY_AnalogEdgeEnabled = False
        End If

        If TriggerSettings.DigitalStatesEnable2.IsChecked Then
            SavedVariable.TrigY_QualifyDigitalEnabled = True
        Else
            SavedVariable.TrigY_QualifyDigitalEnabled = False
        End If

        If TriggerSettings.AnalogRangeEnable2.IsChecked Then
            SavedVariable.TrigY_QualifyAnalogEnabled = True
        Else
            SavedVariable.TrigY_QualifyAnalogEnabled = False
        End If

        If TriggerSettings.DigitalStateCompare2.SelectedIndex = 0 Then
            SavedVariable.TrigY_InvertDigitalQualifierEnabled = False
        Else
            SavedVariable.TrigY_InvertDigitalQualifierEnabled = True
        End If

        If TriggerSettings.AnalogCompare2.SelectedIndex = 0 Then
            SavedVariable.TrigY_InvertAnalogQualifierEnabled = False
        Else
            SavedVariable.TrigY_InvertAnalogQualifierEnabled = True
        End If

        ' As for X, a "pick one" selection with tag -1 leaves TrigY_DigitalEdgeChannel unchanged.
        If TriggerSettings.DigitalSignalName2.SelectedItem.tag >= 0 Then
            SavedVariable.TrigY_DigitalEdgeChannel = TriggerSettings.DigitalSignalName2.SelectedItem.tag
        End If

        If TriggerSettings.DigitalEdge2.SelectedIndex = 0 Then
            SavedVariable.TrigY_DigitalEdgeRising = -1
        Else
            SavedVariable.TrigY_DigitalEdgeRising = 0
        End If

        ' Uses the same one-based numbering as the X analog edge channel.
        SavedVariable.TrigY_AnalogEdgeChannel = TriggerSettings.AnalogSignalNameEdge2.SelectedIndex + 1

        If TriggerSettings.AnalogEdge2.SelectedIndex = 0 Then
            SavedVariable.TrigY_AnalogEdgeRising = -1
        Else
            SavedVariable.TrigY_AnalogEdgeRising = 0
        End If

        SavedVariable.TrigY_AnalogTriggerLevel = Val(TriggerSettings.VoltageThreshold2.Text)

        ' The Y rows are packed with the Y helpers; the X helpers would store the X grid in these
        ' fields.
        SavedVariable.TrigY_DigitalQualifierChannelMask = GetMaskfromGUIFromY()
        SavedVariable.TrigY_DigitalQualifierFrom = GetValuefromGUIFromY()
        SavedVariable.TrigY_DigitalQualifierTo = GetValuefromGUIToY()

        If TriggerSettings.AnalogSignalNameRange2.SelectedIndex = 0 Then
            SavedVariable.TrigY_AnalogQualifierChannel = 0
        Else
            SavedVariable.TrigY_AnalogQualifierChannel = 1
        End If

        ' The Y bounds use the Y range channel plus one, and the check below swaps them into
        ' ascending count order, as for X.
        SavedVariable.TrigY_AnalogQualifierFrom = CountGivenVolts(Val(TriggerSettings.VoltageFrom2.Text), SavedVariable.TrigY_AnalogQualifierChannel + 1)
        SavedVariable.TrigY_AnalogQualifierTo = CountGivenVolts(Val(TriggerSettings.VoltageTo2.Text), SavedVariable.TrigY_AnalogQualifierChannel + 1)

        ' tmp is shared with the X section and only holds one value during the swap.
        If SavedVariable.TrigY_AnalogQualifierFrom > SavedVariable.TrigY_AnalogQualifierTo Then
            tmp = SavedVariable.TrigY_AnalogQualifierFrom
            SavedVariable.TrigY_AnalogQualifierFrom = SavedVariable.TrigY_AnalogQualifierTo
            SavedVariable.TrigY_AnalogQualifierTo = tmp
        End If

        ' Same scaling by 100,000,000 and the same clamping to 0 through 2,000,000,000 as for the
        ' X time bounds.
        valD = Val(TriggerSettings.TimeFrom.Text) * 100000000
        valD2 = Val(TriggerSettings.TimeTo.Text) * 100000000

        If valD > 2000000000 Then
            valD = 2000000000
        End If

        If valD2 > 2000000000 Then
            valD2 = 2000000000
        End If

        If valD < 0 Then
            valD = 0
        End If

        If valD2 < 0 Then
            valD2 = 0
        End If

        SavedVariable.TrigY_TimeQualifierStart = valD
        SavedVariable.TrigY_TimeQualifierEnd = valD2

        ' Runs only after every X and Y field has been written, so it sees the complete new set of
        ' values.
        RxControlPanel.SetTriggersNew()

    End Sub

    ''' <summary>
    ''' Loads SavedVariable into the controls in this order: mode choice, X flags, the digital
    ''' signal lists, X edges, levels, label rows and ranges, then the same for Y. Check boxes are
    ''' only ever checked here, never cleared, so an unset flag leaves a box as it already was. Each
    ''' call appends a "pick one" entry and the signal entries to both signal combo boxes. It runs
    ''' from the window's Loaded event.
    ''' </summary>
    Public Sub SetGUIforTrigger()

        ' set trig X variables
        TriggerSettings.TrigNow.IsChecked = True

        ' TrigNow is checked before the six mode flags are applied, so it is the mode shown when
        ' none of them is set.
        If SavedVariable.TrigXEnabled Then
            TriggerSettings.TrigX.IsChecked = True
        End If

        If SavedVariable.TrigYEnabled Then
            TriggerSettings.TrigY.IsChecked = True
        End If

        If SavedVariable.TrigXorYEnabled Then
            TriggerSettings.TrigXorY.IsChecked = True
        End If

        If SavedVariable.TrigXandYEnabled Then
            TriggerSettings.TrigXandY.IsChecked = True
        End If

        If SavedVariable.TrigXthenYEnabled Then
            TriggerSettings.TrigXthenY.IsChecked = True
        End If

        If SavedVariable.TrigYthenXEnabled Then
            TriggerSettings.TrigYthenX.IsChecked = True
        End If

        If SavedVariable.TrigX_QualifyTimeEnabled Then
            TriggerSettings.TimeRangeEnable_1.IsChecked = True
        End If

        ' True maps to index 1 and False to index 0, the reverse of the index-0 test in
        ' SaveTriggerSettingFromGUI.
        If SavedVariable.TrigX_InvertTimeQualifierEnabled Then
            TriggerSettings.TimeQualOccurs.SelectedIndex = 1
        Else
            TriggerSettings.TimeQualOccurs.SelectedIndex = 0
        End If
        TriggerSettings.TimeFrom.Text = Format(SavedVariable.TrigX_TimeQualifierStart, "0.0#########")
        TriggerSettings.TimeTo.Text = Format(SavedVariable.TrigX_TimeQualifierEnd, "0.0#########")

        If SavedVariable.TrigX_DigitalEdgeEnabled Then
            TriggerSettings.DigitalEdgeEnable1.IsChecked = True
        End If

        If SavedVariable.TrigX_AnalogEdgeEnabled Then
            TriggerSettings.AnalogEdgeEnable1.IsChecked = True
        End If

        If SavedVariable.TrigX_QualifyDigitalEnabled Then
            TriggerSettings.DigitalStatesEnable1.IsChecked = True
        End If

        If SavedVariable.TrigX_QualifyAnalogEnabled Then
            TriggerSettings.AnalogRangeEnable1.IsChecked = True
        End If

        If SavedVariable.TrigX_InvertDigitalQualifierEnabled Then
            TriggerSettings.DigitalStateCompare1.SelectedIndex = 1
        Else
            TriggerSettings.DigitalStateCompare1.SelectedIndex = 0
        End If

        If SavedVariable.TrigX_InvertAnalogQualifierEnabled Then
            TriggerSettings.AnalogCompare1.SelectedIndex = 1
        Else
            TriggerSettings.AnalogCompare1.SelectedIndex = 0
        End If

        ' A placeholder with tag -1 is added first and selected, so it stays selected when no
        ' listed signal matches the saved edge channel. A later save then sees the negative tag
        ' and keeps the old channel.
        Dim NotSelected As New ComboBoxItem()
        NotSelected.Content = "pick one"
        NotSelected.tag = -1

        TriggerSettings.DigitalSignalName1.Items.Add(NotSelected)
        TriggerSettings.DigitalSignalName1.SelectedItem = NotSelected

        ' The second list needs its own ComboBoxItem, because a WPF element can have only one
        ' logical parent.
        Dim NotSelected2 As New ComboBoxItem()
        NotSelected2.Content = "pick one"
        NotSelected2.tag = -1

        TriggerSettings.DigitalSignalName2.Items.Add(NotSelected2)
        TriggerSettings.DigitalSignalName2.SelectedItem = NotSelected2

        ' Scans wave slots 0 to 31 and offers a wave only when it is in use, its BusType is UART,
        ' and at most one of its 18 signal slots (0 to 17) is set. Each such wave adds one entry
        ' to each list.
        For WaveNumber As Integer = 0 To 31
            If SavedVariable.WaveInUse(WaveNumber) Then
                If SavedVariable.BusType(WaveNumber) = BusClass.BusTypes.UART Then
                    ' Counts the set flags in SignalsInWave for this wave; for example, slots 0
                    ' and 5 set give 2, and the wave is skipped.
                    Dim SignalCount As Integer = 0
                    Dim CurrentWaveSignals As Integer
                    For CurrentWaveSignals = 0 To 17
                        If SavedVariable.SignalsInWave(WaveNumber, CurrentWaveSignals) Then
                            SignalCount += 1
                        End If
                    Next
                    If SignalCount <= 1 Then
                        Dim DigitalChoice1 As New ComboBoxItem()
                        ' The entry text comes from SignalNameOnScreen indexed by the wave's
                        ' WaveSignals value. That same value becomes the Tag that the save reads
                        ' back.
                        DigitalChoice1.Content = SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(WaveNumber))
                        TriggerSettings.DigitalSignalName1.Items.Add(DigitalChoice1)
                        DigitalChoice1.tag = SavedVariable.WaveSignals(WaveNumber)
                        ' An entry whose signal equals the saved X edge channel replaces the
                        ' placeholder as the selection; if several waves share that value, the
                        ' last one scanned wins.
                        If SavedVariable.TrigX_DigitalEdgeChannel = SavedVariable.WaveSignals(WaveNumber) Then
                            TriggerSettings.DigitalSignalName1.SelectedItem = DigitalChoice1
                        End If

                        ' The Y list gets its own entry, matched against TrigY_DigitalEdgeChannel.
                        Dim DigitalChoice2 As New ComboBoxItem()
                        DigitalChoice2.Content = SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(WaveNumber))
                        TriggerSettings.DigitalSignalName2.Items.Add(DigitalChoice2)
                        DigitalChoice2.tag = SavedVariable.WaveSignals(WaveNumber)
                        If SavedVariable.TrigY_DigitalEdgeChannel = SavedVariable.WaveSignals(WaveNumber) Then
                            TriggerSettings.DigitalSignalName2.SelectedItem = DigitalChoice2
                        End If
                    End If
                End If
            End If
        Next

        ' Any nonzero value counts as rising and selects index 0. The save writes -1 for index 0
        ' and 0 otherwise, so the pair round-trips.
        If SavedVariable.TrigX_DigitalEdgeRising Then
            TriggerSettings.DigitalEdge1.SelectedIndex = 0
        Else
            TriggerSettings.DigitalEdge1.SelectedIndex = 1
        End If

        ' Channel 1 selects index 0; any other value, including 0, selects index 1.
        If SavedVariable.TrigX_AnalogEdgeChannel = 1 Then
            TriggerSettings.AnalogSignalNameEdge1.SelectedIndex = 0
        Else
            TriggerSettings.AnalogSignalNameEdge1.SelectedIndex = 1
        End If

        If SavedVariable.TrigX_AnalogEdgeRising Then
            TriggerSettings.AnalogEdge1.SelectedIndex = 0
        Else
            TriggerSettings.AnalogEdge1.SelectedIndex = 1
        End If

        ' Shown with one decimal digit; the next save parses this text, not the stored field.
        TriggerSettings.VoltageThreshold1.Text = Format(SavedVariable.TrigX_AnalogTriggerLevel, "0.0")

        ' Both X rows are filled from the same X mask, so each channel shows X in both rows or in
        ' neither.
        FillGUIDigitalXFrom()

        FillGUIDigitalXto()

        ' The qualifier channel is read as a Boolean: 0 selects index 0 and any nonzero value
        ' selects index 1, mirroring the 0 or 1 that the save writes.
        If SavedVariable.TrigX_AnalogQualifierChannel Then
            TriggerSettings.AnalogSignalNameRange1.SelectedIndex = 1
        Else
            TriggerSettings.AnalogSignalNameRange1.SelectedIndex = 0
        End If

        ' Counts are turned back into volts with the channel plus one, the same argument
        ' CountGivenVolts got on save, and shown with one decimal digit.
        TriggerSettings.VoltageFrom1.Text = Format(VoltsGivenADCCount(SavedVariable.TrigX_AnalogQualifierFrom, SavedVariable.TrigX_AnalogQualifierChannel + 1), "0.0")
        TriggerSettings.VoltageTo1.Text = Format(VoltsGivenADCCount(SavedVariable.TrigX_AnalogQualifierTo, SavedVariable.TrigX_AnalogQualifierChannel + 1), "0.0")

        ' Divides by the 100,000,000 used on save: a stored 50,000,000 shows as 0.5 and
        ' 200,000,000 as 2.0. The pattern keeps at least one decimal and drops trailing zeros
        ' after it.
        TriggerSettings.TimeFrom.Text = Format(SavedVariable.TrigX_TimeQualifierStart / 100000000, "0.0##########")
        TriggerSettings.TimeTo.Text = Format(SavedVariable.TrigX_TimeQualifierEnd / 100000000, "0.0##########")

        ' set trig Y variables
        If SavedVariable.TrigY_DigitalEdgeEnabled Then
            ' The Y section sets only the edge, qualifier and range controls numbered 2, following
            ' the same rules as X.
            TriggerSettings.DigitalEdgeEnable2.IsChecked = True
        End If

        If SavedVariable.TrigY_AnalogEdgeEnabled Then
            TriggerSettings.AnalogEdgeEnable2.IsChecked = True
        End If

        If SavedVariable.TrigY_QualifyDigitalEnabled Then
            TriggerSettings.DigitalStatesEnable2.IsChecked = True
        End If

        If SavedVariable.TrigY_QualifyAnalogEnabled Then
            TriggerSettings.AnalogRangeEnable2.IsChecked = True
        End If

        If SavedVariable.TrigY_InvertDigitalQualifierEnabled Then
            TriggerSettings.DigitalStateCompare2.SelectedIndex = 1
        Else
            TriggerSettings.DigitalStateCompare2.SelectedIndex = 0
        End If

        If SavedVariable.TrigY_InvertAnalogQualifierEnabled Then
            TriggerSettings.AnalogCompare2.SelectedIndex = 1
        Else
            TriggerSettings.AnalogCompare2.SelectedIndex = 0
        End If

        ' The Y rows are filled from the Y mask and the Y From and To values.
        FillGUIDigitalYFrom()

        FillGUIDigitalYto()

        If SavedVariable.TrigY_DigitalEdgeRising Then
            TriggerSettings.DigitalEdge2.SelectedIndex = 0
        Else
            TriggerSettings.DigitalEdge2.SelectedIndex = 1
        End If

        ' Same rule as for X: channel 1 selects index 0.
        If SavedVariable.TrigY_AnalogEdgeChannel = 1 Then
            TriggerSettings.AnalogSignalNameEdge2.SelectedIndex = 0
        Else
            TriggerSettings.AnalogSignalNameEdge2.SelectedIndex = 1
        End If

        If SavedVariable.TrigY_AnalogEdgeRising Then
            TriggerSettings.AnalogEdge2.SelectedIndex = 0
        Else
            TriggerSettings.AnalogEdge2.SelectedIndex = 1
        End If

        TriggerSettings.VoltageThreshold2.Text = Format(SavedVariable.TrigY_AnalogTriggerLevel, "0.0")

        If SavedVariable.TrigY_AnalogQualifierChannel Then
            TriggerSettings.AnalogSignalNameRange2.SelectedIndex = 1
        Else
            TriggerSettings.AnalogSignalNameRange2.SelectedIndex = 0
        End If

        TriggerSettings.VoltageFrom2.Text = Format(SavedVariable.TrigY_AnalogQualifierFrom, "0.0")
        TriggerSettings.VoltageTo2.Text = Format(SavedVariable.TrigY_AnalogQualifierTo, "0.0")

        ' Counts are converted back to volts with the Y range channel plus one, as for X.
        TriggerSettings.VoltageFrom2.Text = Format(VoltsGivenADCCount(SavedVariable.TrigY_AnalogQualifierFrom, SavedVariable.TrigY_AnalogQualifierChannel + 1), "0.0")
        TriggerSettings.VoltageTo2.Text = Format(VoltsGivenADCCount(SavedVariable.TrigY_AnalogQualifierTo, SavedVariable.TrigY_AnalogQualifierChannel + 1), "0.0")

    End Sub


    ''' <summary>
    ''' Shared handler for all 64 digital labels, four rows of sixteen. Each mouse-up moves the
    ''' clicked label one step through X, 1, 0 and back to X; three clicks on a label showing X give
    ''' 1, then 0, then X. Only the label text changes. Nothing reaches SavedVariable until a save
    ''' packs the labels with the GetMask and GetValue methods.
    ''' </summary>
    Private Sub DigLabel_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles _
        Fromx15.MouseUp, Fromx14.MouseUp, Fromx13.MouseUp, Fromx12.MouseUp,
        Fromx11.MouseUp, Fromx10.MouseUp, Fromx9.MouseUp, Fromx8.MouseUp,
        Fromx7.MouseUp, Fromx6.MouseUp, Fromx5.MouseUp, Fromx4.MouseUp,
        Fromx3.MouseUp, Fromx2.MouseUp, Fromx1.MouseUp, Fromx0.MouseUp,
        Tox15.MouseUp, Tox14.MouseUp, Tox13.MouseUp, Tox12.MouseUp,
        Tox11.MouseUp, Tox10.MouseUp, Tox9.MouseUp, Tox8.MouseUp,
        Tox7.MouseUp, Tox6.MouseUp, Tox5.MouseUp, Tox4.MouseUp,
        Tox3.MouseUp, Tox2.MouseUp, Tox1.MouseUp, Tox0.MouseUp,
        Fromy15.MouseUp, Fromy14.MouseUp, Fromy13.MouseUp, Fromy12.MouseUp,
        Fromy11.MouseUp, Fromy10.MouseUp, Fromy9.MouseUp, Fromy8.MouseUp,
        Fromy7.MouseUp, Fromy6.MouseUp, Fromy5.MouseUp, Fromy4.MouseUp,
        Fromy3.MouseUp, Fromy2.MouseUp, Fromy1.MouseUp, Fromy0.MouseUp,
        Toy15.MouseUp, Toy14.MouseUp, Toy13.MouseUp, Toy12.MouseUp,
        Toy11.MouseUp, Toy10.MouseUp, Toy9.MouseUp, Toy8.MouseUp,
        Toy7.MouseUp, Toy6.MouseUp, Toy5.MouseUp, Toy4.MouseUp,
        Toy3.MouseUp, Toy2.MouseUp, Toy1.MouseUp, Toy0.MouseUp

        ' sender is held as Object, so Content is read and written late-bound; the same code
        ' serves every listed label without knowing which one was clicked.
        Dim lbb = sender


        ' Any text other than X or 1 goes to X, so an unexpected value restarts the cycle.
        If lbb.Content = "X" Then
            lbb.Content = "1"
        ElseIf lbb.Content = "1" Then
            lbb.Content = "0"
        Else
            lbb.Content = "X"
        End If

    End Sub

    ''' <summary>
    ''' Fills the controls from SavedVariable each time the window raises Loaded.
    ''' </summary>
    Private Sub TriggerSettings_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetGUIforTrigger()

    End Sub

    ''' <summary>
    ''' Saves first and closes afterwards, so SetTriggersNew runs while the window still exists.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles SaveButton.Click
        SaveTriggerSettingFromGUI()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves like Save but leaves the window open for further edits.
    ''' </summary>
    Private Sub ApplyButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        SaveTriggerSettingFromGUI()
    End Sub

    ''' <summary>
    ''' Closes without saving, so edits made since loading never reach SavedVariable.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub TriggerSettings_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.LostFocus
    End Sub

    ''' <summary>
    ''' Keeps the X digital and analog edge boxes exclusive through clicks: clicking the digital box
    ''' clears the analog one, whatever state the digital box ends in.
    ''' </summary>
    Private Sub DigitalEdgeEnable1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles DigitalEdgeEnable1.Click
        AnalogEdgeEnable1.IsChecked = False
    End Sub

    ''' <summary>
    ''' The same exclusion for Y: clicking the digital edge box clears the analog edge box of
    ''' trigger 2.
    ''' </summary>
    Private Sub DigitalEdgeEnable2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles DigitalEdgeEnable2.Click
        AnalogEdgeEnable2.IsChecked = False
    End Sub

    ''' <summary>
    ''' The reverse direction for X. Click comes only from user action, so the checks made in
    ''' SetGUIforTrigger do not pass through these handlers.
    ''' </summary>
    Private Sub AnalogEdgeEnable1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles AnalogEdgeEnable1.Click
        DigitalEdgeEnable1.IsChecked = False
    End Sub

    ''' <summary>
    ''' The reverse direction for Y: clicking the analog edge box clears the digital one.
    ''' </summary>
    Private Sub AnalogEdgeEnable2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles AnalogEdgeEnable2.Click
        DigitalEdgeEnable2.IsChecked = False
    End Sub

End Class
