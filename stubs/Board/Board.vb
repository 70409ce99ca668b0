' STAND-IN for the board (a device can't be had here). It answers as Modbus RTU slave 1 on one end
' of a pseudo-terminal pair (socat pty,raw,echo=0 on both ends; the program opens the other end):
' holding registers 0 to 13 in a table; function 3 reads them, function 16 writes them, with the
' real CRC; an address outside 0 to 13 gets exception code 2, another function code 1. Register 3,
' the light reading, moves by itself within 0..1023; every other register holds what was last
' written. After each write it prints its table.
' Usage: mono Board.exe /path/of/pty
Module Board
    Private ReadOnly regs(13) As Integer
    Private port As FileStream

    Sub Main(ByVal args() As String)
        port = New FileStream(args(0), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim light As New Thread(AddressOf MoveLight)
        light.IsBackground = True
        light.Start()
        Console.WriteLine("board: slave 1 on " & args(0))
        Dim frame As New List(Of Byte)
        Dim last As Date = Date.Now
        Dim buf(255) As Byte
        Do
            Dim n As Integer = port.Read(buf, 0, buf.Length)
            If n = 0 Then Thread.Sleep(10) : Continue Do
            ' A silence ends a partial request.
            If (Date.Now - last).TotalMilliseconds > 50 Then frame.Clear()
            last = Date.Now
            For i As Integer = 0 To n - 1
                frame.Add(buf(i))
                Dim length As Integer = RequestLength(frame)
                If frame.Count = length Then
                    Dim request() As Byte = frame.ToArray
                    frame.Clear()
                    If Crc16(request, length - 2) = (request(length - 2) Or (CInt(request(length - 1)) << 8)) AndAlso request(0) = 1 Then
                        Answer(request)
                    End If
                End If
            Next
        Loop
    End Sub

    Private Sub MoveLight()
        Dim rnd As New Random
        Do
            SyncLock regs
                regs(3) = Math.Max(0, Math.Min(1023, regs(3) + rnd.Next(-40, 41)))
            End SyncLock
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' The whole length of the request begun in f, CRC included, or 0 while it is not known yet.
    ''' </summary>
    Private Function RequestLength(ByVal f As List(Of Byte)) As Integer
        If f.Count < 2 Then Return 0
        If f(1) <> 16 Then Return 8
        If f.Count < 7 Then Return 0
        Return 9 + f(6)
    End Function

    Private Sub Answer(ByVal request() As Byte)
        Dim func As Byte = request(1)
        Dim start As Integer = (CInt(request(2)) << 8) Or request(3)
        Dim count As Integer = (CInt(request(4)) << 8) Or request(5)
        Dim reply As New List(Of Byte) From {1, func}
        If func <> 3 AndAlso func <> 16 Then
            reply(1) = func Or CByte(&H80)
            reply.Add(1)
        ElseIf count < 1 OrElse start + count - 1 > regs.Length - 1 Then
            reply(1) = func Or CByte(&H80)
            reply.Add(2)
        ElseIf func = 3 Then
            reply.Add(CByte(2 * count))
            SyncLock regs
                For r As Integer = start To start + count - 1
                    reply.Add(CByte(regs(r) >> 8))
                    reply.Add(CByte(regs(r) And 255))
                Next
            End SyncLock
        Else
            SyncLock regs
                For r As Integer = 0 To count - 1
                    regs(start + r) = (CInt(request(7 + 2 * r)) << 8) Or request(8 + 2 * r)
                Next
            End SyncLock
            reply.AddRange(New Byte() {request(2), request(3), request(4), request(5)})
            Console.WriteLine("table: " & String.Join(" ", regs))
        End If
        Dim crc As Integer = Crc16(reply.ToArray, reply.Count)
        reply.Add(CByte(crc And 255))
        reply.Add(CByte(crc >> 8))
        port.Write(reply.ToArray, 0, reply.Count)
        port.Flush()
    End Sub

    Private Function Crc16(ByVal f() As Byte, ByVal length As Integer) As Integer
        Dim crc As Integer = &HFFFF
        For i As Integer = 0 To length - 1
            crc = crc Xor f(i)
            For bit As Integer = 1 To 8
                crc = If((crc And 1) <> 0, (crc >> 1) Xor &HA001, crc >> 1)
            Next
        Next
        Return crc
    End Function
End Module
