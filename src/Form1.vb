' A Windows Forms front end that drives an I-8120W card in the slot chosen in Combo_Slot through
' the I8120 driver library. Btn_Init initializes and resets the card and polls it with a one-byte
' command up to five times. Only then does it install MyDPRAMIntt as the user ISR and enable the
' timer and send controls. The ISR turns card replies into text in I8120W_Info, and Timer1_Tick
' moves that text to Text_Receive; both hold the lock on Me, as every driver call does. Changing
' the slot or closing the form restores the card on the current slot.
Imports System.ComponentModel
Imports System.Text
Imports I8120net_PAC
Imports I8120net_PAC.I8120

Public Class Form1

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    ''' <summary>
    ''' Card slot passed to every driver call; it follows Combo_Slot.SelectedIndex and starts at 0.
    ''' </summary>
    Private Slot As Byte
    ''' <summary>
    ''' Text that the ISR builds and Timer1_Tick drains, so only the UI thread writes to
    ''' Text_Receive.
    ''' </summary>
    Private I8120W_Info As String
    Private StrText As String

    ''' <summary>
    ''' Runs as the user ISR and handles only interrupt type &amp;HD1; other types fall through
    ''' without touching the card or I8120W_Info.
    ''' </summary>
    Public Sub MyDPRAMIntt()
        Dim receive_byte As Byte()
        Dim InttType As Byte
        Dim res As Integer
        Dim wReadLen As UInt16
        Dim NodeStatus As UInt16

        ReDim receive_byte(&HB00)
        I8120_ReadUserInttType(Slot, InttType)

        If (InttType = &HD1) Then
            ' Every driver call locks Me so the ISR and the button handlers never call the card at
            ' the same time. The reply is handled under the same lock, which Timer1_Tick takes too
            ' before it moves and clears I8120W_Info.
            SyncLock Me
                res = I8120_ReceiveCmd(Slot, receive_byte, wReadLen)

                Select Case res
                    ' Results 0 and &H1A produce no error text, and only 0 goes on to parse the
                    ' reply. Any other code replaces I8120W_Info, which discards text not yet
                    ' shown.
                    Case 0, &H1A
                    Case Else
                        I8120W_Info = "Recevie command from I-8120W fail, error code " + res.ToString() + vbCrLf
                End Select
                If (res = 0) Then

                    ' A reply whose second byte is 67 triggers the node-table read from DPRAM. Any
                    ' other reply is treated as ASCII text.
                    If (receive_byte(1) = 67) Then

                        res = I8120_DPRAMReadMultiByte(Slot, 0, receive_byte, &HB00)

                        If (res = 0) Then
                            ' res is reused as a flag here: it stays 1 only if every node status
                            ' byte is zero.
                            res = 1

                            ' Node i has a 22-byte record at i * 22, with a status byte at offset
                            ' 0 and UInt32 fields at offsets 2, 6, 10, 14 and 18. For example,
                            ' node 3's status is at byte 66 and its Type field spans bytes 68 to
                            ' 71. Record 0 is never read.
                            For i As Integer = 1 To 127
                                NodeStatus = receive_byte(i * 22)
                                If (NodeStatus <> 0) Then
                                    res = 0
                                    I8120W_Info += "Node[" + i.ToString("D3") + "]: NodeStatus[" + NodeStatus.ToString("X2") + "], Type[" + BitConverter.ToUInt32(receive_byte, (i * 22) + &H2).ToString("X8") + "], VID[" + BitConverter.ToUInt32(receive_byte, (i * 22) + &H6).ToString("X8") + "], PCode[" + BitConverter.ToUInt32(receive_byte, (i * 22) + &HA).ToString("X8") + "], RevNo[" + BitConverter.ToUInt32(receive_byte, (i * 22) + &HE).ToString("X8") + "], SN[" + BitConverter.ToUInt32(receive_byte, (i * 22) + &H12).ToString("X8") + "]" + vbCrLf
                                End If
                            Next


                            ' This message replaces any text queued earlier, not just appends to
                            ' it.
                            If (res = 1) Then
                                I8120W_Info = "No CANopen node is detected!" & vbCrLf
                            End If

                        Else
                            I8120W_Info = "Read DPRAM from I-8120W fail, error code " + res.ToString() + vbCrLf
                        End If
                    Else
                        ' Replies of &H200 bytes or more are dropped without a message. Shorter
                        ' ones get a zero byte at wReadLen and are appended as ASCII.
                        If (wReadLen < &H200) Then
                            receive_byte(wReadLen) = 0
                            I8120W_Info += System.Text.ASCIIEncoding.ASCII.GetString(receive_byte, 0, wReadLen) + vbCrLf
                        End If
                    End If

                End If
            End SyncLock

        End If


    End Sub

    ''' <summary>
    ''' A single delegate is held for the form's lifetime and is the one passed to
    ''' I8120_InstallUserISR.
    ''' </summary>
    Private MyIntt As I8120.UserISR = New I8120.UserISR(AddressOf MyDPRAMIntt)

    Private Sub Combo_Slot_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Slot.SelectedIndexChanged
        ' The old slot's card is restored before Slot changes. The timer and buttons then return
        ' to the pre-init state, so the new slot must be initialized again.
        If (Slot <> Combo_Slot.SelectedIndex) Then
            SyncLock Me
                I8120_RestoreI8120(Slot)
            End SyncLock
            Slot = CByte(Combo_Slot.SelectedIndex)
            Timer1.Enabled = False
            Me.Text = "CANopen Demo For User-defined Firmware"
            Btn_Init.Enabled = True
            Btn_Send.Enabled = False
            Btn_Clear1.Enabled = False
            Btn_Clear2.Enabled = False
        End If
    End Sub

    Private Sub Btn_Init_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Init.Click
        Dim res As Integer
        Dim SendBuf As Byte()
        Dim ReceiveBuf As Byte()
        Dim TimeOutCount As Integer
        ReDim SendBuf(10)
        ReDim ReceiveBuf(512)
        Dim ReadLen As UInt16

        SyncLock Me
            res = I8120_Init(Slot)
        End SyncLock
        If (res <> 0) Then
            MessageBox.Show("I-8120 Init Error, Error Code = " & Str(res))
            Return
        End If

        SyncLock Me
            res = I8120_HardwareReset(Slot)
        End SyncLock
        If (res <> 0) Then
            MessageBox.Show("I-8120 HardwareReset Error, Error Code = " & Str(res))
            Return
        End If

        ' Tries the single byte 73 up to five times, each with a 1000 timeout. The first reply
        ' with res 0 and fewer than &H200 bytes is shown and ends the loop.
        TimeOutCount = 5
        SendBuf(0) = 73
        While (TimeOutCount > 0)
            SyncLock Me
                res = I8120_SendReceiveCmd(Slot, 1, SendBuf, 1, ReceiveBuf, ReadLen, 1000)
            End SyncLock
            If (res = 0 AndAlso ReadLen < &H200) Then
                ReceiveBuf(ReadLen) = 0
                Text_Receive.Text = System.Text.ASCIIEncoding.ASCII.GetString(ReceiveBuf, 0, ReadLen) + vbCrLf
                Exit While
            End If
            TimeOutCount -= 1
        End While

        ' Exit While leaves the count above 0, so only five failed tries reach this branch.
        If (TimeOutCount = 0) Then
            MessageBox.Show("Check the firmware initialization of the slot " & Str(Slot) & " fail")
            SyncLock Me
                I8120_RestoreI8120(Slot)
            End SyncLock
            Return
        End If

        ' The ISR is installed only after the firmware has answered. Timer1 then starts draining
        ' I8120W_Info.
        SyncLock Me
            res = I8120_InstallUserISR(Slot, MyIntt)
        End SyncLock
        If (res <> 0) Then
            MessageBox.Show("I-8120 InstallUserISR Error, Error Code = " & Str(res))
            Return
        End If
        Timer1.Enabled = True
        Me.Text = "CANopen Demo For User-defined Firmware at Slot " + Slot.ToString()
        Btn_Init.Enabled = False
        Btn_Send.Enabled = True
        Btn_Clear1.Enabled = True
        Btn_Clear2.Enabled = True

    End Sub

    Private Sub Form1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        SyncLock Me
            I8120_RestoreI8120(Slot)
        End SyncLock
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Btn_Init.Enabled = True
        Btn_Send.Enabled = False
        Btn_Clear1.Enabled = False
        Btn_Clear2.Enabled = False
        ' This raises SelectedIndexChanged, but Slot is still 0, so that handler restores nothing.
        Combo_Slot.SelectedIndex = 0
        Slot = 0
        ' Starting from an empty string lets Timer1_Tick read Length and the ISR use +=.
        I8120W_Info = ""
    End Sub

    ''' <summary>
    ''' Each tick replaces Text_Receive with everything gathered since the last tick, then empties
    ''' the buffer.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        SyncLock Me
            If (I8120W_Info.Length <> 0) Then
                Text_Receive.Text = I8120W_Info
                I8120W_Info = ""
            End If
        End SyncLock
    End Sub

    Private Sub Btn_Send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Send.Click
        Dim res As Integer
        Dim SendBuf As Byte()

        ' ASCII gives one byte per character, so the text length equals the byte count.
        SendBuf = System.Text.ASCIIEncoding.ASCII.GetBytes(Text_Send.Text)
        ' res first holds the text length and then the driver result. For example, "AB" gives 2
        ' bytes, sent as UInt16 2.
        res = Text_Send.Text.Length

        If (res = 0) Then Exit Sub

        SyncLock Me
            res = I8120_SendCmd(Slot, SendBuf, CType(res, UInt16))
        End SyncLock
        If (res <> 0) Then
            MessageBox.Show("Send command to I-8120W Error, Error Code = " & Str(res))
            Return
        End If
    End Sub

    ''' <summary>
    ''' Clears only the outgoing text box; nothing is sent to the card.
    ''' </summary>
    Private Sub Btn_Clear1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Clear1.Click
        Text_Send.Text = ""
    End Sub

    Private Sub Btn_Clear2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Clear2.Click
        Text_Receive.Text = ""
    End Sub

End Class
