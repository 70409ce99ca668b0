Imports System.IO.Ports

''' <summary>
''' The serial protocols over a pty pair, the test playing the device.
''' </summary>
Public Class SerialTests
    <Fact>
    Public Sub ModbusDropsRepliesWithABadCrcOrCutOffBySilence()
        Using pty As New PtyPair, com As New Drataza.Modbus_S.Modbus
            Dim replies As New Concurrent.ConcurrentQueue(Of Byte())
            AddHandler com.MessageReceived, Sub(b) replies.Enqueue(b)
            com.Connect(pty.Port, 115200, 8, Parity.Space, StopBits.One)
            pty.Send({1, 3, 2, 0, 5, &H78, &H48})
            pty.Send({1, 3, 2})
            Pump(300)
            pty.Send({1, 3, 2, 0, 5, &H78, &H47})
            Assert.True(WaitFor(Function() replies.Count > 0))
            Pump(300)
            Assert.Equal({New Byte() {1, 3, 2, 0, 5, &H78, &H47}}, replies.ToArray)
            com.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Its MessageReceive hangs on SerialPort.DataReceived, which Mono never raises, so the test
    ''' calls the handler of that event itself, once for each part of a frame that arrives split.
    ''' </summary>
    <Fact>
    Public Sub SProtocolSendsWholeFramesAndReadsASplitOneBack()
        Using pty As New PtyPair, port As New SProtocol
            port.PortName = pty.Port
            ' Mono's SerialPort has no DiscardNull setter: Connect opens the port, then shows "Problem
            ' opening COM port" for that line.
            Answering(Sub() port.Connect())
            Assert.True(port.IsOpen)
            port.SendMessage(3, SProtocol.sOa.sSet, 258)
            Assert.Equal(New Byte() {&HF0, 1, 3, 0, 0, 1, 2, &HF7}, pty.Receive(8))
            Dim got As New List(Of Long)
            AddHandler port.MessageReceive, Sub(var, type, val) got.AddRange({CLng(var), CLng(type), val})
            For Each part As Byte() In {New Byte() {&HF0, 3, 1}, New Byte() {1, 2, 3, 4, &HF7}}
                pty.Send(part)
                Pump(100)
                Handle(port, "SProtocol_DataReceived", port, Nothing)
            Next
            Assert.Equal({3L, 1L, &H1020304L}, got)
            port.Disconnect()
            Assert.False(port.IsOpen)
        End Using
    End Sub
End Class
