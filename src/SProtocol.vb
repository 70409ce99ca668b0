''' <summary>
''' Extends SerialPort to exchange fixed 8-byte frames with a microcontroller. SendMessage builds
''' each frame from F0, the sOa kind, the variable code, a 32-bit value with the most significant
''' byte first, and F7. The DataReceived handler gathers bytes in MainBuffer and counts the bytes
''' still needed in BytesCount, so a frame can span calls. It then decodes the value with bToI and
''' raises MessageReceive. Connect closes an already open port before reopening it and empties both
''' port buffers.
''' </summary>
Public Class SProtocol
    Inherits System.IO.Ports.SerialPort
    Event MessageReceive(var As variables, type As msg_Type, val As Long)

    Private Event CanClose()
    Private CClose As Boolean
    Private d As Long
    Private r As Boolean = False
    Private MainBuffer As ArrayList = New ArrayList()

    Public Sub Connect()
        Try
            If IsOpen = True Then
                Disconnect()
            End If
            Open()
            DiscardInBuffer()
            DiscardOutBuffer()
            DiscardNull = False
            CClose = False
        Catch ex As Exception
            MessageBox.Show("Problem opening COM port" & vbCrLf & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so MessageReceive handlers run off the UI thread. Collects
    ''' 8-byte frames and waits up to 200 ms after the last byte for the rest; a frame still partial
    ''' then is completed by the next call. A failure drops the frame begun and shows its message.
    ''' </summary>
    Private Sub SProtocol_DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles MyClass.DataReceived
        On Error GoTo onError
        Dim i As Integer
        Dim Tout As TimeSpan
        Dim lastByteTime As Date
        ' Counts only what the frame still lacks: with 3 bytes kept from an earlier call, 5 more
        ' are read.
        BytesCount = 8 - MainBuffer.Count
        lastByteTime = Now()
        Tout = lastByteTime.Subtract(Now())
        While BytesCount > 0 And Tout.TotalMilliseconds < 200

            While sender.BytesToRead > 0
                lastByteTime = Now()
                MainBuffer.Add(sender.ReadByte())
                BytesCount = BytesCount - 1
                If BytesCount = 0 Then
                    Dim tBuf As Byte() = New Byte(3) {}
                    Dim result As Long
                    ' Bytes 3 to 6 hold the value, most significant first.
                    For i = 3 To 6
                        tBuf(i - 3) = CType(MainBuffer(i), Byte)
                    Next i
                    result = bToI(tBuf)
                    ' Byte 1 is passed as the variable and byte 2 as the message type, the reverse
                    ' of the positions SendMessage writes them to.
                    RaiseEvent MessageReceive(CInt(MainBuffer(1)), CInt(MainBuffer(2)), result)
                    If CClose = True Then
                        RaiseEvent CanClose()
                        GoTo Exit_DataReceived
                    End If
                    ' Starting a fresh list lets bytes still waiting in the port open the next
                    ' frame within this same call.
                    MainBuffer = New ArrayList()
                    BytesCount = 8
                End If
            End While
            Tout = Now().Subtract(lastByteTime)
        End While
Exit_DataReceived:
        Exit Sub
onError:
        MainBuffer = New ArrayList()
        MsgBox(Err.Description)
    End Sub

    Private Sub SProtocol_CanClose() Handles MyClass.CanClose
        Close()
    End Sub

    Public Sub SendMessage(var As Byte, SetOrAsk As sOa, value As Long)
        ' Outgoing frames have a fixed layout; a write failure, such as on a closed port, is shown
        ' and the frame is dropped.
        Dim buff As Byte() = New Byte(7) {}
        Dim tBuf As Byte() = New Byte(3) {}
        Dim ex As Exception

        buff(0) = &HF0
        buff(1) = SetOrAsk
        buff(2) = var
        iToB(value, tBuf)
        buff(3) = tBuf(0)
        buff(4) = tBuf(1)
        buff(5) = tBuf(2)
        buff(6) = tBuf(3)
        buff(7) = &HF7
        Try
            Write(buff, 0, 8)
        Catch ex
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub Disconnect()
        Try
            If IsOpen = True Then
                Close()
            End If
        Catch ex As Exception
            MessageBox.Show("Problem closing COM port" & vbCrLf & ex.ToString())
        End Try
    End Sub

    Private Sub SProtocol_Disposed(sender As Object, e As EventArgs) Handles MyClass.Disposed
    End Sub

#Disable Warning IDE1006 ' naming style
    Private Function bToI(b() As Byte) As Long
#Enable Warning IDE1006 ' naming style
        Dim val As Long

        ' Rebuilds a big-endian unsigned value in a Long: 00 00 01 2C gives 300, and the result is
        ' never negative.
        val = CLng(b(0)) << 24
        val = val Or (CLng(b(1)) << 16)
        val = val Or (CLng(b(2)) << 8)
        val = val Or (CLng(b(3)))
        Return val
    End Function

#Disable Warning IDE1006 ' naming style
    Private Sub iToB(val As Long, b() As Byte)
#Enable Warning IDE1006 ' naming style
        ' Keeps only the low 32 bits: 300 gives 00 00 01 2C, while -1 gives FF FF FF FF, which
        ' bToI reads back as 4294967295.
        b(0) = CByte((val >> 24) And 255)
        b(1) = CByte((val >> 16) And 255)
        b(2) = CByte((val >> 8) And 255)
        b(3) = CByte((val) And 255)
    End Sub

    Private BytesCount As Integer

    Public Enum variables As Integer
        [SYSTEM] = 0
        [LIGHT_ON] = 1
        [LIGHT_OFF] = 2
        [LIGHT_READ] = 3
        [L1] = 4
        [PRESSURE_ON] = 5
        [PRESSURE_OFF] = 6
        [PRESSURE_SETPOINT] = 7
        [DELAY] = 8
    End Enum

    Public Enum msg_Type As Integer
        [ask_REPORT] = 0
        [ask_CHANGE_VARIABLE] = 1
        [ask_WARNING] = 2
        [ask_ERRORS] = 3
        ''' <summary>
        ''' The COMMAND_ members reuse the values 0 to 3 of the ask_ members, so a type byte by
        ''' itself cannot tell the two sets apart.
        ''' </summary>
        [COMMAND_SAVE] = 0
        [COMMAND_LOAD] = 1
        [COMMAND_STARTMESSAGING] = 2
        [COMMAND_STOPMESSAGING] = 3
    End Enum

    Public Enum sOa As Integer
        [ASK] = 0
        [sSet] = 1
        [COMMAND] = 2
    End Enum

    ' Contains a command to or response from the
    ' microcontroller.
    Public Structure token
        Public var As variables
        Public type As msg_Type
        Public value As Long

    End Structure

End Class
