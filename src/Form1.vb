' Reads three 16-bit values from a serial device and sends it one command, using request/reply
' packets that end in a Modbus-style CRC. Form1_Load fills the port list. Each button then opens
' the form's port Ser on the chosen name, sends a packet built by AddCheckSum, polls for a
' fixed-length reply and accepts it only when ValidatePacket confirms its CRC. Each request is
' retried at most 10 times before a TimeoutException is shown, and the port is closed in a Finally
' block.
Imports System.IO.Ports

Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Ser.Open sits outside the Try, so an error while opening propagates to the caller and
        ' does not reach the Finally that closes the port.
        If ComboBox1.SelectedItem Is Nothing Then Exit Sub
        Ser.PortName = CStr(ComboBox1.SelectedItem)
        Ser.Open()

        Try
            ' AddCheckSum appends two CRC bytes to this five-byte request, so seven bytes are
            ' sent.
            Dim CommandPacket1 As Byte() = {&HFE, &H44, &H0, &H8, &H2}
            AddCheckSum(CommandPacket1)
            ' This repeats until a reply passes its checksum, and gives up after 10 attempts. Each
            ' attempt waits up to 90 ms, checking every 5 ms.
            Dim Attempts As Integer = 0
            Do
                If Attempts = 10 Then Throw New TimeoutException("The sensor does not answer.")
                Attempts += 1
                ' Discarding old input before each write stops a late reply to an earlier attempt
                ' from being read as the answer to this one.
                Ser.DiscardInBuffer()
                Ser.Write(CommandPacket1, 0, CommandPacket1.Length)

                Dim TimeStamp As DateTime = Now

                ' Polling BytesToRead instead of blocking on Read makes the 90 ms limit apply; the
                ' reply is a fixed seven bytes, with the CRC in bytes 5 and 6.
                Do While Ser.BytesToRead < 7
                    If Now - TimeStamp > TimeSpan.FromMilliseconds(90) Then Exit Do
                    System.Threading.Thread.Sleep(5)
                Loop

                ' If fewer than seven bytes arrive in time, or the CRC fails, the attempt is
                ' wasted and the outer loop sends the request again.
                If Ser.BytesToRead >= 7 Then
                    Dim ReceivedPacket(6) As Byte
                    Ser.Read(ReceivedPacket, 0, 7)

                    If ValidatePacket(ReceivedPacket) Then
                        ' Bytes 3 and 4 hold the value, high byte first; for example 0x01, 0x2C
                        ' gives 300.
                        Label4.Text = GetInteger(ReceivedPacket, 3)
                        Exit Do
                    End If
                End If
            Loop While True


            ' Same exchange as the first request with a different request packet; the result goes
            ' to Label5.
            Dim CommandPacket2 As Byte() = {&HFE, &H44, &H0, &H12, &H2}
            AddCheckSum(CommandPacket2)
            Attempts = 0
            Do
                If Attempts = 10 Then Throw New TimeoutException("The sensor does not answer.")
                Attempts += 1
                Ser.DiscardInBuffer()
                Ser.Write(CommandPacket2, 0, CommandPacket2.Length)

                Dim TimeStamp As DateTime = Now

                Do While Ser.BytesToRead < 7
                    If Now - TimeStamp > TimeSpan.FromMilliseconds(90) Then Exit Do
                    System.Threading.Thread.Sleep(5)
                Loop

                If Ser.BytesToRead >= 7 Then
                    Dim ReceivedPacket(6) As Byte
                    Ser.Read(ReceivedPacket, 0, 7)

                    If ValidatePacket(ReceivedPacket) Then
                        Label5.Text = GetInteger(ReceivedPacket, 3)
                        Exit Do
                    End If
                End If
            Loop While True

            ' Third exchange of the same form; the result goes to Label6.
            Dim CommandPacket3 As Byte() = {&HFE, &H44, &H0, &H14, &H2}
            AddCheckSum(CommandPacket3)
            Attempts = 0
            Do
                If Attempts = 10 Then Throw New TimeoutException("The sensor does not answer.")
                Attempts += 1
                Ser.DiscardInBuffer()
                Ser.Write(CommandPacket3, 0, CommandPacket3.Length)

                Dim TimeStamp As DateTime = Now

                Do While Ser.BytesToRead < 7
                    If Now - TimeStamp > TimeSpan.FromMilliseconds(90) Then Exit Do
                    System.Threading.Thread.Sleep(5)
                Loop

                If Ser.BytesToRead >= 7 Then
                    Dim ReceivedPacket(6) As Byte
                    Ser.Read(ReceivedPacket, 0, 7)

                    If ValidatePacket(ReceivedPacket) Then
                        Label6.Text = GetInteger(ReceivedPacket, 3)
                        Exit Do
                    End If
                End If
            Loop While True
        Catch Ex As TimeoutException
            ' Only timeouts are caught here; any other exception leaves the handler after the
            ' Finally runs.
            MsgBox(Ex.Message)
        Finally
            ' Closing the port after each click lets the next click set PortName and open it
            ' again.
            Ser.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Pair is filled in reverse so that BitConverter, which reads index 0 as the low byte on
    ''' little-endian machines, treats Bytes(Offset) as the high byte. A high byte of 0x80 or more
    ''' gives a negative result; for example 0xFF, 0xFE gives -2.
    ''' </summary>
    Protected Function GetInteger(ByRef Bytes() As Byte, ByRef Offset As Integer) As System.Int16
        ' Return a 16bit integer from two bytes
        Dim Pair(1) As Byte
        Pair(0) = Bytes(Offset + 1)
        Pair(1) = Bytes(Offset)
        Return System.BitConverter.ToInt16(Pair, 0)
    End Function

    ''' <summary>
    ''' Starts from 0xFFFF and, for each of the first mNum bytes, XORs the byte into the low bits.
    ''' It then shifts right eight times, XORing 0xA001 after each shift that drops a 1 bit.
    ''' </summary>
    Private Function CRC16(ByVal MB_aray() As Byte, ByVal mNum As Integer) As Int64

        Dim lNum As Int64
        '=============================================


        ' This procedure takes calculates the CRC checksum of a 
        ' packet according to the Modbus protocol.  The CRC
        ' check value is a two byte or Int16 value found at the
        ' end of the message and is used to detect errors in
        ' the packet.
        ' VB 2005 update

        ' ByVal MB_aray() As Byte     ' array containing packet to be checked
        ' ByVal mNum As Integer       ' length of packet to be checked 
        ' Returns the CRC value as type Int64

        Dim lCount As Integer
        Dim lTemp As UInt32
        '=============================================


        lTemp = 65535

        ' added UInt32 cast to support > 128

        For lNum = 0 To mNum - 1

            lTemp = lTemp Xor MB_aray(lNum)

            For lCount = 0 To 7

                If lTemp And 1 Then

                    lTemp = (lTemp >> 1) Xor &HA001

                Else

                    lTemp = lTemp >> 1

                End If

            Next

        Next

        Return lTemp And 65535

    End Function

    ''' <summary>
    ''' Computes the CRC over everything except the last two bytes and compares it with those bytes
    ''' read low byte first. This matches the order AddCheckSum writes. The packet needs at least
    ''' two bytes.
    ''' </summary>
    Private Function ValidatePacket(ByVal Packet() As Byte) As Boolean
        Dim CalculatedCheckSum As Integer = CRC16(Packet, Packet.Length - 2)
        Dim PacketCheckSum As Integer
        PacketCheckSum = BitConverter.ToUInt16(Packet, Packet.Length - 2)

        If CalculatedCheckSum <> PacketCheckSum Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The CRC always fits in 16 bits, so narrowing it to UInt16 loses nothing. Because Packet is
    ''' ByRef, the caller's variable is replaced by a new array two bytes longer, low CRC byte
    ''' first; a five-byte request becomes seven bytes.
    ''' </summary>
    Private Sub AddCheckSum(ByRef Packet() As Byte)
        Dim CheckSumInt16 As UInt16
        Dim CheckSum() As Byte

        CheckSumInt16 = CRC16(Packet, Packet.Length)
        CheckSum = BitConverter.GetBytes(CheckSumInt16)

        Dim NewPacket(Packet.Length + 1) As Byte
        Packet.CopyTo(NewPacket, 0)
        CheckSum.CopyTo(NewPacket, Packet.Length)
        Packet = NewPacket
    End Sub

    ''' <summary>
    ''' The list is filled only here, so the available ports are those present when the form loads.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim PortNames() As String
        Dim PortNumber As Integer

        PortNames = System.IO.Ports.SerialPort.GetPortNames()
        For PortNumber = 0 To PortNames.Length - 1
            ComboBox1.Items.Add(PortNames(PortNumber))
        Next
    End Sub

    ''' <summary>
    ''' Sends a single six-byte command, eight bytes with its CRC, and treats any four-byte reply
    ''' whose CRC is valid as the answer. The reply bytes are otherwise not used.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If ComboBox1.SelectedItem Is Nothing Then Exit Sub
        Ser.PortName = CStr(ComboBox1.SelectedItem)
        Ser.Open()

        Try
            Dim CommandPacket1 As Byte() = {&HFE, &H41, &H0, &H60, &H1, &H35}
            AddCheckSum(CommandPacket1)
            Dim Attempts As Integer = 0
            Do
                If Attempts = 10 Then Throw New TimeoutException("The sensor does not answer.")
                Attempts += 1
                Ser.DiscardInBuffer()
                Ser.Write(CommandPacket1, 0, CommandPacket1.Length)

                Dim TimeStamp As DateTime = Now

                ' The reply here is four bytes: two data bytes followed by the CRC.
                Do While Ser.BytesToRead < 4
                    If Now - TimeStamp > TimeSpan.FromMilliseconds(90) Then Exit Do
                    System.Threading.Thread.Sleep(5)
                Loop

                If Ser.BytesToRead >= 4 Then
                    Dim ReceivedPacket(3) As Byte
                    Ser.Read(ReceivedPacket, 0, 4)

                    If ValidatePacket(ReceivedPacket) Then
                        Exit Do
                    End If
                End If
            Loop While True
        Catch Ex As TimeoutException
            MsgBox(Ex.Message)
        Finally
            Ser.Close()
        End Try
    End Sub
End Class
