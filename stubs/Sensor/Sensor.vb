' Stand-in for the CO2 / temperature / humidity sensor, which is a device: a console program that
' answers AN105's requests on its standard input and output; stubs/serial joins it to a
' pseudo-terminal with socat. Arguments: the CO2, temperature and RH readings that its next
' measurement takes, then optionally "noise".

Module Sensor
    Private Ram(255) As Byte
    Private Readings(2) As Integer
    Private ReadingAddresses() As Integer = {&H8, &H12, &H14}

    Sub Main(ByVal Args() As String)
        For Index = 0 To 2
            Readings(Index) = CInt(Args(Index))
        Next
        Dim Noise As Boolean = Args.Length > 3 AndAlso Args(3) = "noise"
        Dim Replies As Integer = 0
        Dim Input As IO.Stream = Console.OpenStandardInput()
        Dim Output As IO.Stream = Console.OpenStandardOutput()
        Dim Request As New List(Of Byte)

        ' A request: address, function, register address high and low, byte count, for a write
        ' that many data bytes, then the CRC low byte first.
        Do While Take(Input, Request, 5) AndAlso Take(Input, Request, If(Request(1) = &H41, Request(4), 0) + 2)
            Dim Length As Integer = Request.Count - 2
            If CRC16(Request, Length) = Request(Length) + Request(Length + 1) * 256 Then
                Dim Start As Integer = Request(2) * 256 + Request(3)
                Dim Reply As New List(Of Byte) From {Request(0), Request(1)}
                If Request(1) = &H44 Then
                    Reply.Add(Request(4))
                    For Index = 0 To Request(4) - 1
                        Reply.Add(Ram(Start + Index))
                    Next
                Else
                    For Index = 0 To Request(4) - 1
                        Ram(Start + Index) = Request(5 + Index)
                    Next
                    If Start = &H60 AndAlso Ram(&H60) = &H35 Then Measure()
                End If

                Dim CheckSum As Integer = CRC16(Reply, Reply.Count)
                Replies += 1
                ' As over a noisy line: every second reply arrives with one bit flipped.
                If Noise AndAlso Replies Mod 2 = 0 Then Reply(Reply.Count - 1) = Reply(Reply.Count - 1) Xor CByte(1)
                Reply.Add(CByte(CheckSum And 255))
                Reply.Add(CByte(CheckSum >> 8))
                Output.Write(Reply.ToArray(), 0, Reply.Count)
                Output.Flush()
            End If
            Request.Clear()
        Loop
    End Sub

    ' Stores each reading, high byte first, as a signed 16-bit value.
    Private Sub Measure()
        For Index = 0 To 2
            Dim Value As Integer = Readings(Index) And &HFFFF
            Ram(ReadingAddresses(Index)) = CByte(Value >> 8)
            Ram(ReadingAddresses(Index) + 1) = CByte(Value And 255)
        Next
    End Sub

    ' Adds Count bytes from the input to the packet; False once the input has ended.
    Private Function Take(ByVal Input As IO.Stream, ByVal Packet As List(Of Byte), ByVal Count As Integer) As Boolean
        For Index = 1 To Count
            Dim Value As Integer = Input.ReadByte()
            If Value < 0 Then Return False
            Packet.Add(CByte(Value))
        Next
        Return True
    End Function

    ' Modbus CRC-16 of the first Count bytes: FFFF shifted out low bit first against A001.
    Private Function CRC16(ByVal Packet As List(Of Byte), ByVal Count As Integer) As Integer
        Dim CheckSum As Integer = &HFFFF
        For Index = 0 To Count - 1
            CheckSum = CheckSum Xor Packet(Index)
            For Bit = 1 To 8
                CheckSum = If((CheckSum And 1) = 1, (CheckSum >> 1) Xor &HA001, CheckSum >> 1)
            Next
        Next
        Return CheckSum
    End Function
End Module
