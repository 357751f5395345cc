' Lets the user manage the channel groups of a cSequence. setSequence must be called first: it
' stores the sequence and fills three lists, which hold the group names, the channels of the
' selected group and the ungrouped channels. The button handlers then change the sequence through
' addGroup, setChannelGroup and deleteGroup, mirror each change in the lists and set mustSave. A
' position in listGroups is passed to the sequence as its group index, and -1 stands for the
' ungrouped set.
Imports System.Windows

Public Class dlgGroups
    ''' <summary>
    ''' Becomes True after any change made through this dialog; closing with OK or Escape does not
    ''' reset it.
    ''' </summary>
    Public mustSave As Boolean = False
    Private mSeq As cSequence

    Public Sub setSequence(ByVal sequence As cSequence)
        mSeq = sequence
        Dim group, chl As Integer
        ' Skips the final slot and any unset or empty names, so only named groups get list
        ' entries.
        For group = 0 To mSeq.Groups.Length - 2 'last is reserved for ungrouped channels !
            If mSeq.Groups(group) IsNot Nothing And mSeq.Groups(group) <> "" Then
                listGroups.Items.Add(mSeq.Groups(group))
            End If
        Next
        If listGroups.Items.Count > 0 Then
            listGroups.SelectedIndex = 0 'autoselect first
            ' Fills the channel list for group 0 directly, matching the auto-selected first entry.
            Dim chns() As String = mSeq.getChannelNamesByGroup(0)
            listGroupChannels.Items.Clear()
            For chl = 0 To chns.Length - 1
                If chns(chl) IsNot Nothing And chns(chl) <> "" Then
                    listGroupChannels.Items.Add(chns(chl))
                End If
            Next
        End If
        ' Index -1 asks the sequence for the channels that belong to no group.
        Dim ungchns() As String = mSeq.getChannelNamesByGroup(-1)
        If ungchns.Length > 0 Then
            listUngroupedChannels.Items.Clear()
            For chl = 0 To ungchns.Length - 1
                If ungchns(chl) IsNot Nothing And ungchns(chl) <> "" Then
                    listUngroupedChannels.Items.Add(ungchns(chl))
                End If
            Next
        End If
    End Sub

    Private Sub cmdCreate_Click(sender As Object, e As RoutedEventArgs) Handles cmdCreate.Click
        If txtName.Text = "" Then Return
        Dim cGroup As Integer
        Dim bFound As Boolean = False
        ' Searches every slot, including the reserved last one, so a name equal to any stored
        ' group name is refused.
        For cGroup = 0 To mSeq.Groups.Length - 1
            If txtName.Text = mSeq.Groups(cGroup) Then
                bFound = True
                Exit For
            End If
        Next
        If bFound Then
            MessageBox.Show(lang.rm.GetString("msgBoxText13"), lang.rm.GetString("msgBoxTitle1"), System.Windows.MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If
        listGroups.Items.Add(txtName.Text)
        mSeq.addGroup(txtName.Text)
        txtName.Text = ""
        mustSave = True
    End Sub

    Private Sub cmdAddToGroup_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddToGroup.Click
        If listUngroupedChannels.SelectedIndex = -1 Then Return
        If listGroups.SelectedIndex < 0 Then Return
        ' The selected list position is used as the group index. A non-zero return is treated as a
        ' refusal and leaves both lists unchanged.
        If mSeq.setChannelGroup(CStr(listUngroupedChannels.SelectedItem), listGroups.SelectedIndex) = 0 Then
            listGroupChannels.Items.Add(listUngroupedChannels.SelectedItem)
            listUngroupedChannels.Items.RemoveAt(listUngroupedChannels.SelectedIndex)
            mustSave = True
        Else
            MessageBox.Show(lang.rm.GetString("msgBoxText15"), lang.rm.GetString("msgBoxTitle1"), System.Windows.MessageBoxButton.OK)
        End If
    End Sub

    Private Sub cmdQuitFromGroup_Click(sender As Object, e As RoutedEventArgs) Handles cmdQuitFromGroup.Click
        If listGroupChannels.SelectedIndex = -1 Then Return
        ' Moves the channel back to the ungrouped set (-1). The return value is not checked, so
        ' the lists are updated either way.
        mSeq.setChannelGroup(CStr(listGroupChannels.Items.Item(listGroupChannels.SelectedIndex)), -1)
        listUngroupedChannels.Items.Add(listGroupChannels.SelectedItem)
        listGroupChannels.Items.RemoveAt(listGroupChannels.SelectedIndex)
        mustSave = True
    End Sub

    Private Sub listGroups_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles listGroups.SelectionChanged
        ' Cleared before the -1 check, so deselecting a group leaves the channel list empty.
        listGroupChannels.Items.Clear()
        If listGroups.SelectedIndex = -1 Then Return
        Dim chns() As String = mSeq.getChannelNamesByGroup(listGroups.SelectedIndex)
        listGroupChannels.Items.Clear()
        Dim chl As Integer
        For chl = 0 To chns.Length - 1
            If chns(chl) IsNot Nothing And chns(chl) <> "" Then
                listGroupChannels.Items.Add(chns(chl))
            End If
        Next
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        DialogResult = True
        Close()
    End Sub

    Private Sub cmdDel_Click(sender As Object, e As RoutedEventArgs) Handles cmdDel.Click
        Dim groupIx As Integer = -1
        Dim seqGroupIx As Integer = -1
        If listGroups.SelectedIndex = -1 Then Return
        ' The check uses the displayed channel list, which listGroups_SelectionChanged keeps in
        ' step with the selected group.
        If listGroupChannels.Items.Count > 0 Then 'nie mo¿na usuwaæ niepustych grup
            MessageBox.Show(lang.rm.GetString("msgBoxText14"), lang.rm.GetString("msgBoxTitle1"), System.Windows.MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If
        ' Matches the selected group name against the stored names to find its index in the
        ' sequence.
        For groupIx = 0 To mSeq.Groups.Length
            If listGroups.Items.Item(listGroups.SelectedIndex) = mSeq.Groups(groupIx) Then
                ' seqGroupIx is set only when getChannelNamesByGroup returns a non-empty array. An
                ' empty array shows the same message as above and stops.
                If mSeq.getChannelNamesByGroup(groupIx).Length > 0 Then 'je¿eli jakikolwiek kana³ nale¿y do grupy...
                    seqGroupIx = groupIx 'to pozwalamy usun¹æ miejsce w tablicy
                Else 'je¿eli ¿aden kana³ nie nale¿y do grupy....
                    MessageBox.Show(lang.rm.GetString("msgBoxText14"), lang.rm.GetString("msgBoxTitle1"), System.Windows.MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Return
                End If
                Exit For
            End If
        Next
        ' If no stored name matched, seqGroupIx is still -1, so nothing is deleted.
        If seqGroupIx = -1 Then Return
        mSeq.deleteGroup(seqGroupIx)
        listGroups.Items.RemoveAt(listGroups.SelectedIndex)
        mustSave = True
    End Sub

    Private Sub Window_KeyDown(sender As Object, e As Input.KeyEventArgs)
        ' Escape closes the dialog without setting DialogResult.
        If e.Key = Input.Key.Escape Then Me.Close()
    End Sub
End Class
