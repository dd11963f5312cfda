' Stand-in for the I-8120W CANopen master card and its driver library, since no card exists here.
' Each slot 0-7 holds, in memory, a card running a plain user-defined firmware that answers every
' command with the command's own bytes. Settings: I8120_SLOTS, the slots that hold a card (comma
' separated, "0" when unset); I8120_NODES, the node file that a hardware reset lays into DPRAM.
Public Class I8120

    Public Delegate Sub UserISR()

    Private Const NoCard As Integer = 1
    Private Const NotInitialised As Integer = 2
    Private Const NoReply As Integer = &H1A

    Private Class Card
        Public DPRAM(&HAFF) As Byte
        Public Reply As Byte()
        Public ISR As UserISR
    End Class

    Private Shared ReadOnly Cards(7) As Card

    Public Shared Function I8120_Init(ByVal Slot As Byte) As Integer
        Dim slots As String = If(Environment.GetEnvironmentVariable("I8120_SLOTS"), "0")
        If Not slots.Split(","c).Any(Function(s) s.Trim() = Slot.ToString()) Then Return NoCard
        Cards(Slot) = New Card()
        Return 0
    End Function

    ''' <summary>
    ''' Restarts the firmware: drops any pending reply and lays the node table from I8120_NODES
    ''' into DPRAM. Each line of that file: node number (decimal), then status, Type, VID, PCode,
    ''' RevNo and SN (hexadecimal); each node's record is 22 bytes at node*22.
    ''' </summary>
    Public Shared Function I8120_HardwareReset(ByVal Slot As Byte) As Integer
        Dim card As Card = Cards(Slot)
        If card Is Nothing Then Return NotInitialised
        card.Reply = Nothing
        Array.Clear(card.DPRAM, 0, card.DPRAM.Length)
        Dim path As String = Environment.GetEnvironmentVariable("I8120_NODES")
        If String.IsNullOrEmpty(path) Then Return 0
        For Each line As String In IO.File.ReadAllLines(path)
            Dim fields As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length = 0 Then Continue For
            Dim at As Integer = CInt(fields(0)) * 22
            card.DPRAM(at) = Convert.ToByte(fields(1), 16)
            For k As Integer = 0 To 4
                BitConverter.GetBytes(Convert.ToUInt32(fields(k + 2), 16)).CopyTo(card.DPRAM, at + 2 + k * 4)
            Next
        Next
        Return 0
    End Function

    Public Shared Function I8120_SendReceiveCmd(ByVal Slot As Byte, ByVal CmdType As Byte, ByVal SendBuf As Byte(), ByVal SendLen As UInt16,
                                                ByVal ReceiveBuf As Byte(), ByRef ReadLen As UInt16, ByVal TimeOut As UInt32) As Integer
        If Cards(Slot) Is Nothing Then Return NotInitialised
        Array.Copy(SendBuf, ReceiveBuf, SendLen)
        ReadLen = SendLen
        Return 0
    End Function

    ''' <summary>
    ''' Keeps the firmware's answer as the pending reply and, as the card's interrupt would, calls
    ''' the installed user ISR on another thread without waiting for it.
    ''' </summary>
    Public Shared Function I8120_SendCmd(ByVal Slot As Byte, ByVal SendBuf As Byte(), ByVal SendLen As UInt16) As Integer
        Dim card As Card = Cards(Slot)
        If card Is Nothing Then Return NotInitialised
        card.Reply = SendBuf.Take(SendLen).ToArray()
        Dim isr As UserISR = card.ISR
        If isr IsNot Nothing Then Threading.ThreadPool.QueueUserWorkItem(Sub(state) isr())
        Return 0
    End Function

    ''' <summary>
    ''' The user interrupt &amp;HD1 is pending while a reply waits to be read; else the type is 0.
    ''' </summary>
    Public Shared Function I8120_ReadUserInttType(ByVal Slot As Byte, ByRef InttType As Byte) As Integer
        Dim card As Card = Cards(Slot)
        If card Is Nothing Then Return NotInitialised
        InttType = If(card.Reply Is Nothing, CByte(0), CByte(&HD1))
        Return 0
    End Function

    Public Shared Function I8120_ReceiveCmd(ByVal Slot As Byte, ByVal ReceiveBuf As Byte(), ByRef ReadLen As UInt16) As Integer
        Dim card As Card = Cards(Slot)
        If card Is Nothing Then Return NotInitialised
        If card.Reply Is Nothing Then Return NoReply
        Array.Copy(card.Reply, ReceiveBuf, Math.Min(card.Reply.Length, ReceiveBuf.Length))
        ReadLen = CUShort(card.Reply.Length)
        card.Reply = Nothing
        Return 0
    End Function

    Public Shared Function I8120_DPRAMReadMultiByte(ByVal Slot As Byte, ByVal Offset As UInt16, ByVal Buf As Byte(), ByVal Length As UInt16) As Integer
        Dim card As Card = Cards(Slot)
        If card Is Nothing Then Return NotInitialised
        Array.Copy(card.DPRAM, Offset, Buf, 0, Length)
        Return 0
    End Function

    Public Shared Function I8120_InstallUserISR(ByVal Slot As Byte, ByVal ISR As UserISR) As Integer
        Dim card As Card = Cards(Slot)
        If card Is Nothing Then Return NotInitialised
        card.ISR = ISR
        Return 0
    End Function

    ''' <summary>
    ''' Drops the user ISR and leaves the card uninitialised.
    ''' </summary>
    Public Shared Function I8120_RestoreI8120(ByVal Slot As Byte) As Integer
        If Cards(Slot) Is Nothing Then Return NotInitialised
        Cards(Slot) = Nothing
        Return 0
    End Function

End Class
