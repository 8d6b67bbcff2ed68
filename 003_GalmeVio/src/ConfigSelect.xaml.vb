' A WPF window lets the user pick a debug center configuration by its image. On load it fills the
' list with one gradient-backed image item for each number from 1 to 1000 that Proto reports as
' existing, tags each item with that number, and preselects the item matching
' Globals.GlobalConfiguration. Choosing an item shows its RTF description and large image and
' records its number. OK then reconfigures through Proto only when that number is set and differs
' from the current global.
Imports System.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Public Class ConfigSelect

    Private Sub Window1_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Try
            ' If the glass extension throws for any reason, a plain gray background is used and
            ' loading continues.
            VistaGlassHelper.ExtendGlass(Me, -1, -1, -1, -1)

        Catch ex As Exception
            Me.Background = Brushes.Gray

        End Try

        Me.ImageListBox.Items.Clear() 'clear the item list

        Dim i As Integer

        For i = 1 To 1000 'add valid debug center images into the listbox
            If Proto.ifDebugCenterConfigExists(i) = True Then
                Dim ln1 As New ListBoxItem
                Dim imn As New Image
                imn.Source = Proto.GetDebugCenterBitmapImage(i)
                ' Width comes from the list's ActualWidth at load time, less 50 units.
                imn.Width = ImageListBox.ActualWidth - 50
                imn.Margin = New Thickness(7)
                imn.HorizontalAlignment = Windows.HorizontalAlignment.Center
                ln1.Content = imn
                Dim LGB1 As New LinearGradientBrush
                LGB1.StartPoint = New Point(0, 0)
                LGB1.EndPoint = New Point(0, 1)
                LGB1.GradientStops.Clear()
                LGB1.GradientStops.Add(New GradientStop(Color.FromArgb(255, 211, 211, 211), 0.0))
                LGB1.GradientStops.Add(New GradientStop(Color.FromArgb(255, 105, 105, 105), 1))
                ln1.Background = LGB1
                ln1.HorizontalContentAlignment = Windows.HorizontalAlignment.Center
                ' The config number kept in Tag drives the initial selection, the description and
                ' image lookup, and SelectedConfig.
                ln1.Tag = i
                Me.ImageListBox.Items.Add(ln1)
            End If
        Next i


        Dim btem As Object

        For Each btem In Me.ImageListBox.Items
            ' If no tag matches, nothing is selected and SelectedConfig stays 0.
            If btem.Tag = Globals.GlobalConfiguration Then  'search the listbox for the config item that matches the global config and show that one
                Me.ImageListBox.SelectedItem = btem
                Me.ImageListBox.Focus()
                Exit Sub
            End If
        Next

    End Sub

    Private SelectedConfig As Integer
    Private Sub ImageListBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ImageListBox.SelectionChanged
        Dim senderListBox As System.Windows.Controls.ListBox = DirectCast(sender, System.Windows.Controls.ListBox)
        Dim TextFile As String = Proto.GetDebugCenterTextFilename(senderListBox.SelectedItem.Tag)

        ' Without a description file, the previously shown text stays in place.
        If IO.File.Exists(TextFile) = True Then
            Dim tr As TextRange = New TextRange(TextDescription.Document.ContentStart, TextDescription.Document.ContentEnd)
            Using fs As IO.FileStream = New IO.FileStream(TextFile, IO.FileMode.Open, IO.FileAccess.Read)
                ' The range spans the whole document, so the loaded RTF replaces its content.
                tr.Load(fs, DataFormats.Rtf)
            End Using
        End If

        LargeImage.Source = Proto.GetDebugCenterBitmapImage(senderListBox.SelectedItem.Tag)

        SelectedConfig = senderListBox.SelectedItem.Tag
    End Sub

    Private Sub Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub OK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OK.Click
        Me.Close()
        ' Zero means nothing was chosen. For example, with global 3 and item 5 picked, Proto
        ' reconfigures to 5 and the global becomes 5.
        If SelectedConfig <> 0 AndAlso SelectedConfig <> Globals.GlobalConfiguration Then
            Proto.ProtoReconfigure(SelectedConfig)
            Globals.GlobalConfiguration = SelectedConfig
        End If

    End Sub
End Class
