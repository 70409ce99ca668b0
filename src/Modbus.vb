Imports System.IO.Ports
Imports System.Threading

Namespace Modbus_S
    ''' <summary>
    ''' Modbus RTU master on a serial port. Replies are read on a thread of its own, since Mono never
    ''' raises DataReceived; each whole reply frame whose CRC checks out is handed to MessageReceived
    ''' on that thread, which ends once the port is closed.
    ''' </summary>
    Public Class Modbus
        Inherits SerialPort

        ''' <summary>
        ''' b is the whole reply: address, function, then byte count and data (function 3), start
        ''' and count (function 16) or the exception code in b(2), and the CRC.
        ''' </summary>
        Public Event MessageReceived(ByVal b() As Byte)

        Public Sub Connect(ByVal port As String, ByVal baud As Integer, ByVal bits As Integer, ByVal par As Parity, ByVal stopBit As StopBits)
            PortName = port
            BaudRate = baud
            DataBits = bits
            Parity = par
            StopBits = stopBit
            ' A silence this long ends a partial frame.
            ReadTimeout = 50
            Open()
            DiscardInBuffer()
            Dim reader As New Thread(AddressOf ReadFrames)
            reader.IsBackground = True
            reader.Start()
        End Sub

        ''' <summary>
        ''' Read holding registers.
        ''' </summary>
        Public Sub SendFc3(ByVal slave As Byte, ByVal start As UShort, ByVal count As UShort)
            Send(New Byte() {slave, 3, CByte(start >> 8), CByte(start And 255), CByte(count >> 8), CByte(count And 255)})
        End Sub

        ''' <summary>
        ''' Write multiple registers, each value high byte first.
        ''' </summary>
        Public Sub SendFc16(ByVal slave As Byte, ByVal start As UShort, ByVal count As UShort, ByVal values() As UInt16)
            Dim f As New List(Of Byte) From {slave, 16, CByte(start >> 8), CByte(start And 255), CByte(count >> 8), CByte(count And 255), CByte(2 * count)}
            For i As Integer = 0 To count - 1
                f.Add(CByte(values(i) >> 8))
                f.Add(CByte(values(i) And 255))
            Next
            Send(f.ToArray)
        End Sub

        Private Sub Send(ByVal f() As Byte)
            Dim crc As Integer = Crc16(f, f.Length)
            Dim frame() As Byte = f.Concat(New Byte() {CByte(crc And 255), CByte(crc >> 8)}).ToArray
            Write(frame, 0, frame.Length)
        End Sub

        ''' <summary>
        ''' Held while a byte is read, so that the port is never closed under a read: Mono's port reads
        ''' by file number, which a socket opened after the close may already hold.
        ''' </summary>
        Private ReadOnly reading As New Object

        ''' <summary>
        ''' Close and Dispose wait for a read in progress (one ReadTimeout at most), never for the
        ''' handler of a reply.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            SyncLock reading
                MyBase.Dispose(disposing)
            End SyncLock
        End Sub

        Private Sub ReadFrames()
            Dim frame As New List(Of Byte)
            Do
                SyncLock reading
                    If Not IsOpen Then Exit Do
                    Try
                        frame.Add(CByte(ReadByte()))
                    Catch ex As TimeoutException
                        frame.Clear()
                        Continue Do
                    Catch ex As Exception
                        ' A port that fails ends the reading.
                        Exit Do
                    End Try
                End SyncLock
                Dim n As Integer = FrameLength(frame)
                If frame.Count = n Then
                    If Crc16(frame.ToArray, n - 2) = (frame(n - 2) Or (CInt(frame(n - 1)) << 8)) Then
                        RaiseEvent MessageReceived(frame.ToArray)
                    End If
                    frame.Clear()
                End If
            Loop
        End Sub

        ''' <summary>
        ''' The whole length of the reply begun in f, CRC included, or 0 while it is not known yet.
        ''' </summary>
        Private Shared Function FrameLength(ByVal f As List(Of Byte)) As Integer
            If f.Count < 3 Then Return 0
            If (f(1) And &H80) <> 0 Then Return 5
            If f(1) = 3 Then Return 5 + f(2)
            Return 8
        End Function

        Private Shared Function Crc16(ByVal f() As Byte, ByVal length As Integer) As Integer
            Dim crc As Integer = &HFFFF
            For i As Integer = 0 To length - 1
                crc = crc Xor f(i)
                For bit As Integer = 1 To 8
                    crc = If((crc And 1) <> 0, (crc >> 1) Xor &HA001, crc >> 1)
                Next
            Next
            Return crc
        End Function
    End Class
End Namespace
