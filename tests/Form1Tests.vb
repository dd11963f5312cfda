' Each job of Form1, run through the form as the program joins it, on the card stand-in in
' stubs/I8120net_PAC, which is set up only through its settings I8120_SLOTS and I8120_NODES.
Public Class Form1Tests

    ''' <summary>
    ''' The form shows this title before any card is initialised; the tests expect a successful init
    ''' to append " at Slot n".
    ''' </summary>
    Private Const StartTitle As String = "CANopen Demo For User-defined Firmware"

    Private Shared Function Shown(ByVal slots As String, Optional ByVal nodes As String = Nothing) As Form1
        ' The card library reads these settings itself: the slot list at I8120_Init, the node file
        ' at each hardware reset. Passing Nothing for nodes deletes the variable, so a reset
        ' leaves DPRAM all zero. Both are process-wide, so each test overwrites whatever an
        ' earlier test left.
        Environment.SetEnvironmentVariable("I8120_SLOTS", slots)
        Environment.SetEnvironmentVariable("I8120_NODES", nodes)
        Dim form As New Form1()
        form.Show()
        ' Runs the pending load and show messages before the test touches any control.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Initialised(ByVal slots As String, Optional ByVal nodes As String = Nothing) As Form1
        Dim form As Form1 = Shown(slots, nodes)
        form.Btn_Init.PerformClick()
        Return form
    End Function

    ''' <summary>
    ''' Sends the text and pumps messages until the receive box changes, for at most two seconds.
    ''' </summary>
    Private Shared Function Reply(ByVal form As Form1, ByVal text As String) As String
        Dim before As String = form.Text_Receive.Text
        form.Text_Send.Text = text
        form.Btn_Send.PerformClick()
        ' The loop ends when the box changes or after 2000 ms. A send that produces nothing waits
        ' the full two seconds and returns the old text, which is how the empty-box case is
        ' checked.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While form.Text_Receive.Text = before AndAlso watch.ElapsedMilliseconds < 2000
            ' SendCmd queues the user ISR on a pool thread without waiting, so messages must be
            ' pumped for the form's timer or posted updates to reach Text_Receive.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return form.Text_Receive.Text
    End Function

    ''' <summary>
    ''' A restored card takes no driver call until it is initialised again.
    ''' </summary>
    Private Shared Function Restored(ByVal slot As Byte) As Boolean
        ' Restoring sets the slot to Nothing, so every driver call then returns NotInitialised
        ' (2). On a live card this one-byte read at offset 0 returns 0.
        Return I8120_DPRAMReadMultiByte(slot, 0, New Byte(0) {}, 1) <> 0
    End Function

    Private Shared Sub AssertStartState(ByVal form As Form1)
        Assert.Equal(StartTitle, form.Text)
        Assert.True(form.Btn_Init.Enabled)
        Assert.False(form.Btn_Send.Enabled)
        Assert.False(form.Btn_Clear1.Enabled)
        Assert.False(form.Btn_Clear2.Enabled)
    End Sub

    <Fact>
    Public Sub Start_ListsTheSlotsWithOnlyInitEnabled()
        Dim form As Form1 = Shown("0")
        Try
            ' There are eight entries, one per slot 0-7 that the library can hold.
            Assert.Equal(8, form.Combo_Slot.Items.Count)
            Assert.Equal(0, form.Combo_Slot.SelectedIndex)
            AssertStartState(form)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Init_ShowsTheFirmwareAnswer_OrTheErrorOnASlotWithoutCard()
        Dim form As Form1 = Initialised("0,2")
        Try
            ' The firmware answers each command with its own bytes, so this is what Form1 itself
            ' sends during init.
            Assert.Equal("I" & vbCrLf, form.Text_Receive.Text)
            Assert.Equal(StartTitle & " at Slot 0", form.Text)
            Assert.True(form.Btn_Send.Enabled)
            Assert.False(form.Btn_Init.Enabled)
        Finally
            form.Close()
        End Try

        ' With only slot 2 listed, init on the default slot 0 gets NoCard (1) from I8120_Init.
        form = Shown("2")
        Dim dialogs As Integer = 0
        ' The error dialog is modal and blocks PerformClick. This timer ticks inside the dialog's
        ' message loop, counts and closes every modal form, and lets the click return.
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray()
                                       dialogs += 1
                                       dialog.Close()
                                   Next
                               End Sub
        Try
            timer.Start()
            form.Btn_Init.PerformClick()
            Assert.Equal(1, dialogs)
            AssertStartState(form)
        Finally
            timer.Dispose()
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Send_TextComesBackAsText_AndAnEmptyBoxSendsNothing()
        Dim form As Form1 = Initialised("0")
        Try
            Assert.Equal("hello" & vbCrLf, Reply(form, "hello"))
            form.Btn_Clear2.PerformClick()
            Assert.Equal("", Reply(form, ""))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Scan_ListsEachNode_OrSaysThatNoneIsDetected()
        Dim nodes As String = IO.Path.GetTempFileName()
        ' The first line lays a record at 3*22=66: status 05 at 66, then Type, VID, PCode, RevNo
        ' and SN as little-endian 32-bit values from 68. Node 127 starts at 2794 and ends at 2815,
        ' the last DPRAM byte.
        IO.File.WriteAllLines(nodes, {"3 05 191 5 12345678 10002 A1B2", "127 7F FFFFFFFF 0 1 20000 C0FFEE"})
        Dim form As Form1 = Initialised("0", nodes)
        Try
            Assert.Equal("Node[003]: NodeStatus[05], Type[00000191], VID[00000005], PCode[12345678], RevNo[00010002], SN[0000A1B2]" & vbCrLf &
                         "Node[127]: NodeStatus[7F], Type[FFFFFFFF], VID[00000000], PCode[00000001], RevNo[00020000], SN[00C0FFEE]" & vbCrLf,
                         Reply(form, "SCAN"))
        Finally
            form.Close()
            IO.File.Delete(nodes)
        End Try

        ' No node file means a zeroed DPRAM, and the expected text says no node is detected.
        form = Initialised("0")
        Try
            Assert.Equal("No CANopen node is detected!" & vbCrLf, Reply(form, "SCAN"))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ChangeSlot_RestoresTheOldCardAndTheStartState()
        Dim form As Form1 = Initialised("0,2")
        Try
            form.Combo_Slot.SelectedIndex = 2
            AssertStartState(form)
            Assert.False(form.Timer1.Enabled)
            ' Changing the slot must have restored slot 0's card, not just reset the buttons.
            Assert.True(Restored(0))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Clear_EmptiesItsOwnBox()
        Dim form As Form1 = Initialised("0")
        Try
            form.Text_Send.Text = "hello"
            form.Btn_Clear1.PerformClick()
            Assert.Equal("", form.Text_Send.Text)
            ' Clear1 leaves the receive box untouched.
            Assert.Equal("I" & vbCrLf, form.Text_Receive.Text)
            form.Btn_Clear2.PerformClick()
            Assert.Equal("", form.Text_Receive.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Close_RestoresTheCard()
        Dim form As Form1 = Initialised("0")
        ' The card must be live before Close, so that the later check shows closing the form
        ' restores it.
        Assert.False(Restored(0))
        form.Close()
        Assert.True(Restored(0))
    End Sub

End Class
