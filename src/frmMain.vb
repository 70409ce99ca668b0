' Polls a Modbus slave at address 1 over a serial port, shows its registers on the form and on a
' chart image, logs them to a Firebird table, and writes registers when the user edits values or
' presses buttons. Each Timer1 tick sends one function-3 read of all 13 registers and pushes ALL
' onto q. The reply comes back through com_MessageReceived, runs on the UI thread in
' ProcessMessage, and each register goes to an On_*_Read function that updates controls and dImg.
' SaveInDB stores values through one prepared command, and tmDatabase reopens the logging gate on
' each of its ticks, so at most one reply's values are stored per tick.
Imports System.IO.Ports
Imports FirebirdSql.Data.FirebirdClient
Public Class frmMain
    ''' <summary>
    ''' One connection, opened in Load and kept for the form's lifetime; cmd is the single insert
    ''' command reused for every logged value.
    ''' </summary>
    Private cn As FbConnection
    Private cmd As FbCommand
    ''' <summary>
    ''' Matches ProcessMessage's signature so com_MessageReceived can pass it to Invoke.
    ''' </summary>
    Public Delegate Sub MsgReceive(ByVal b() As Byte)
    ''' <summary>
    ''' Pairs function-3 replies with the requests that caused them, in order: each request pushes
    ''' one entry and each function-3 reply dequeues one. Function-16 replies dequeue nothing.
    ''' </summary>
    Dim q As Queue(Of variables)
    ''' <summary>
    ''' Last reported L1_MANUALLY and L1 bits (0 or 1), overwritten by each poll reply and toggled
    ''' by btActivate before a write.
    ''' </summary>
    Dim bManual As Byte = 0
    Dim bL1 As Byte = 0
    ''' <summary>
    ''' Logging gate: tmDatabase_Tick sets it to 1, and the ALL branch of ProcessMessage sets it to
    ''' 0 after one reply's values have been saved.
    ''' </summary>
    Private canInsert As Short = 1
    ''' <summary>
    ''' True while a poll reply sets nuOn or nuOff, so that their change handlers write nothing back.
    ''' </summary>
    Dim fromBoard As Boolean = False


    ''' <summary>
    ''' Values up to DELAY match register numbers; VARIABLES_COUNT (13) is the register count read
    ''' by each poll, and ALL is only a queue marker, not a register.
    ''' </summary>
    Public Enum variables
        SYSTEM = 0
        LIGHT_ON = 1
        LIGHT_OFF = 2
        LIGHT_READ = 3
        L1 = 4
        L1_MANUALLY = 5
        PRESSURE_ON = 6
        PRESSURE_OFF = 7
        PRESSURE_SETPOINT = 8
        DELAY = 9
        SAVE = 10
        LOAD = 11
        RESET_EEPROM = 12
        VARIABLES_COUNT = 13
        ALL = 14
    End Enum

    ''' <summary>
    ''' WithEvents lets com_MessageReceived handle the MessageReceived event by its Handles clause.
    ''' </summary>
    Private WithEvents com As New Modbus_S.Modbus
    ''' <summary>
    ''' Row index is the enum value. Column 0 is the start register and column 1 is the register
    ''' count. DELAY takes registers 9 and 10, so the rows after it start at 11, where the board
    ''' holds LOAD before SAVE, as map_Register lists them.
    ''' </summary>
    Private map_Variables(,) As Integer = {{variables.SYSTEM, 1}, _
                                           {variables.LIGHT_ON, 1}, _
                           {variables.LIGHT_OFF, 1}, _
                           {variables.LIGHT_READ, 1}, _
                           {variables.L1, 1}, _
                           {variables.L1_MANUALLY, 1}, _
                {variables.PRESSURE_ON, 1}, _
                 {variables.PRESSURE_OFF, 1}, _
                 {variables.PRESSURE_SETPOINT, 1}, _
                  {variables.DELAY, 2}, _
                {12, 1}, _
                {11, 1}, _
                {13, 1}}
    ''' <summary>
    ''' Inverse of map_Variables: index is a register number and the entry is the variable stored
    ''' there, so DELAY fills both registers 9 and 10.
    ''' </summary>
    Private map_Register() As Integer = {variables.SYSTEM, _
                   variables.LIGHT_ON, _
                   variables.LIGHT_OFF, _
                   variables.LIGHT_READ, _
                   variables.L1, _
                   variables.L1_MANUALLY, _
                    variables.PRESSURE_ON, _
                   variables.PRESSURE_OFF, _
                   variables.PRESSURE_SETPOINT, _
                     variables.DELAY, variables.DELAY, variables.LOAD, variables.SAVE, _
                  variables.RESET_EEPROM}
    ''' <summary>
    ''' Number of ALL replies decoded since the last tmDatabase tick.
    ''' </summary>
    Dim updates As Long
    Dim r As Boolean = False
    Dim MainBuffer As New ArrayList
    Dim BytesCount As Integer

    Private Sub tsbtnConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnConnection.Click
        Try
            ' The button text doubles as the connection state, kept in step by UpdateToolStrip.
            If tsbtnConnection.Text = "Connect" Then
                com.PortName = tscbCOMList.Text
                ' Text goes through an implicit string-to-integer conversion, so a non-numeric
                ' entry throws and is shown by the Catch.
                com.BaudRate = tscbBaud.Text
                com.Connect(tscbCOMList.Text, com.BaudRate, 8, Parity.Space, StopBits.One)
                UpdateToolStrip()
            Else
                ' Polling stops before the port closes, so no new request is sent to a closed
                ' port.
                Timer1.Stop()
                com.Close()
                UpdateToolStrip()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses one of three states: port closed with port and baud filled in (Connect enabled),
    ''' port open (controls panel enabled and logging timer running), or port closed with a field
    ''' empty (Connect disabled). In Load, setting tscbCOMList.Text to COM3 lands in the third state
    ''' while the baud is still empty; FillBaudCombo's default then moves it to the first.
    ''' </summary>
    Sub UpdateToolStrip() Handles tscbCOMList.TextChanged, tscbBaud.TextChanged
        If tscbCOMList.Text <> "" And tscbBaud.Text <> "" And com.IsOpen = False Then
            tsbtnConnection.Enabled = True
            SplitContainer1.Panel1.Enabled = False
            tmDatabase.Stop()
            tsbtnConnection.Text = "Connect"
            tslblStatus.Text = ""
            tslblStatus.BackColor = Color.Green
            tscbCOMList.Enabled = True
            tscbBaud.Enabled = True
        ElseIf com.IsOpen = True Then
            SplitContainer1.Panel1.Enabled = True
            tmDatabase.Start()
            tsbtnConnection.Enabled = True
            tsbtnConnection.Text = "Disconnect"
            tslblStatus.Text = com.PortName + " is connected"
            tslblStatus.BackColor = Color.LightPink
            tscbCOMList.Enabled = False
            tscbBaud.Enabled = False
        Else
            tmDatabase.Stop()
            SplitContainer1.Panel1.Enabled = False
            tsbtnConnection.Enabled = False
            tsbtnConnection.Text = "Connect"
            tslblStatus.Text = ""
            tslblStatus.BackColor = Color.Green
            tscbCOMList.Enabled = True
            tscbBaud.Enabled = True
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failure jumps to onError and skips every later step, so if the database can't be
        ' opened, cmd is never built.
        On Error GoTo onError
        ' Four series are registered before the first image is taken; the readers later feed
        ' points only to these four.
        dImg = New Display(PictureBox1.Width, PictureBox1.Height)
        dImg.AddVariable(variables.LIGHT_READ, Color.Lime, "Light Read")
        dImg.AddVariable(variables.LIGHT_OFF, "Light Off")
        dImg.AddVariable(variables.LIGHT_ON, "Light ON")
        dImg.AddVariable(variables.L1, "L1")
        PictureBox1.Image = dImg.GetImage
        q = New Queue(Of variables)
        tscbCOMList.Text = "COM3"
        FillBaudCombo()


        ProgressBar1.Minimum = 0
        ' Matches the 0 to 1023 range of LIGHT_READ. ProgressBar throws when Value is set above
        ' Maximum.
        ProgressBar1.Maximum = 1023
        ProgressBar1.Value = 0


        ' Poll period in milliseconds; TrackBar1 starts at the same value so the two agree.
        Timer1.Interval = 200
        TrackBar1.Value = 200

        Dim fconStrBuilder As New FbConnectionStringBuilder()



        fconStrBuilder.UserID = "SYSDBA"
        fconStrBuilder.Database = "localhost:" & Application.StartupPath & "\DataLog.fdb "
        fconStrBuilder.Password = "masterkey"

        cn = New FbConnection(fconStrBuilder.ConnectionString)
        cn.Open()

        ' Parameters are bound by position in SaveInDB (0 variable, 1 timestamp, 2 value), so the
        ' order of the three Add calls must stay as is.
        Dim sql As String = "Insert into dates values(@vrbl,@tim,@valore)"

        cmd = New FbCommand()
        cmd.Connection = cn
        cmd.CommandText = sql
        cmd.Parameters.Add("vrbl", FbDbType.Integer)
        cmd.Parameters.Add("tim", FbDbType.TimeStamp)
        cmd.Parameters.Add("valore", FbDbType.BigInt)

        Exit Sub
onError:
        MsgBox(Err.Description)
    End Sub

    Sub FillBaudCombo()
        tscbBaud.Items.AddRange(New String() {"300", "1200", "2400", "4800", "9600", "14400", "19200", "28800", "38400", "57600", "115200"})
        ' The Integer becomes Text through an implicit conversion and raises TextChanged, which
        ' runs UpdateToolStrip.
        tscbBaud.Text = 115200
    End Sub

    Private Sub ProcessMessage(ByVal b() As Byte)
        Dim s As New System.Text.StringBuilder
        Dim t As DateTime = Now
        Dim appBuffer As Byte() = New Byte(3) {}
        Dim num As Integer
        Dim funct As Byte


        ' Replies from any other slave address are ignored, though the image is still refreshed
        ' below.
        If b(0) = 1 Then 'Check Address

            funct = b(1)
            ' Function 3 is a read reply and 16 is a write acknowledgement, which needs no action.
            ' Any other code is treated as an error reply, whose code is in byte 2.
            If funct = 3 Then

                ' Every fc3 reply takes one queue entry. Only Timer1_Tick enqueues in this class,
                ' and it always pushes ALL.
                Select Case q.Dequeue

                    Case variables.LIGHT_OFF
                        appBuffer(0) = b(0)
                        appBuffer(1) = b(3)
                        s.Append(On_LIGHT_OFF_Read(appBuffer, t))
                    Case variables.LIGHT_ON
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        s.Append(On_LIGHT_ON_Read(appBuffer, t))

                    Case variables.L1
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        s.Append(On_L1_Read(appBuffer, t))
                    Case variables.L1_MANUALLY
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        On_L1_MANUALLY_Read(appBuffer, t)
                    Case variables.PRESSURE_OFF
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        s.Append(On_PRESSURE_OFF_Read(appBuffer, t))
                    Case variables.PRESSURE_ON
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        s.Append(On_PRESSURE_ON_Read(appBuffer, t))
                    Case variables.PRESSURE_SETPOINT
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        s.Append(On_PRESSURE_SETPOINT_Read(appBuffer, t))
                    Case variables.DELAY

                    Case variables.LIGHT_READ
                        appBuffer(0) = b(2)
                        appBuffer(1) = b(3)
                        s.Append(On_LIGHT_READ_Read(appBuffer, t))
                    Case variables.ALL
                        ' A full read's data starts at byte 3 (after address, function and byte
                        ' count), with two bytes per register, high byte first.
                        updates = updates + 1

                        ' Register 3 (LIGHT_READ) gives num = 3 + 2 * 3 = 9, so its bytes are b(9)
                        ' and b(10).
                        num = 3 + (2 * map_Variables(variables.LIGHT_READ, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.LIGHT_READ, t, On_LIGHT_READ_Read(appBuffer, t))

                        num = 3 + (2 * map_Variables(variables.LIGHT_OFF, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.LIGHT_OFF, t, On_LIGHT_OFF_Read(appBuffer, t))

                        num = 3 + (2 * map_Variables(variables.LIGHT_ON, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.LIGHT_ON, t, On_LIGHT_ON_Read(appBuffer, t))

                        num = 3 + (2 * map_Variables(variables.L1, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.L1, t, On_L1_Read(appBuffer, t))

                        num = 3 + (2 * map_Variables(variables.L1_MANUALLY, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        ' L1_MANUALLY only updates bManual and the button colours and is not
                        ' logged.
                        On_L1_MANUALLY_Read(appBuffer, t)

                        num = 3 + (2 * map_Variables(variables.PRESSURE_OFF, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.PRESSURE_OFF, t, On_PRESSURE_OFF_Read(appBuffer, t))

                        num = 3 + (2 * map_Variables(variables.PRESSURE_ON, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.PRESSURE_ON, t, On_PRESSURE_ON_Read(appBuffer, t))
                        num = 3 + (2 * map_Variables(variables.PRESSURE_SETPOINT, 0))
                        appBuffer(0) = b(num)
                        appBuffer(1) = b(num + 1)
                        SaveInDB(variables.PRESSURE_SETPOINT, t, On_PRESSURE_SETPOINT_Read(appBuffer, t))

                        ' All seven rows above share timestamp t. Closing the gate here means
                        ' later replies are only shown until the next tmDatabase tick.
                        canInsert = 0
                End Select

            ElseIf funct = 16 Then

            Else
                MsgBox("ModBus error N: " & b(2))
            End If

        End If

        ' Redrawn after every reply, including ignored and error replies.
        PictureBox1.Image = dImg.GetImage

    End Sub

    Private Sub SaveInDB(ByVal var As Integer, ByVal t As DateTime, ByVal val As Long)
        ' Skips silently when the gate is closed or the rdNot option is checked. A failed insert
        ' is reported for each value, so one bad reply can show up to seven messages.
        If canInsert = 0 Or rdNot.Checked = True Then Exit Sub
        Try

            cmd.Parameters(0).Value = var
            cmd.Parameters(1).Value = t
            cmd.Parameters(2).Value = val

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Reads 13 registers starting at register 0 from slave 1. The ALL marker must be queued
        ' for every request sent, or later replies are decoded against the wrong entry.
        com.SendFc3(1, variables.SYSTEM, variables.VARIABLES_COUNT)
        q.Enqueue(variables.ALL)


    End Sub

    Private Sub nuOff_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nuOff.ValueChanged
        If fromBoard Then Exit Sub
        ' Writes the new value to the single LIGHT_OFF register, register 2. CUShort throws if the
        ' Decimal value is outside 0 to 65535.
        com.SendFc16(1, map_Variables(variables.LIGHT_OFF, 0), map_Variables(variables.LIGHT_OFF, 1), New UInt16() {CUShort(nuOff.Value)})

    End Sub

    Private Sub nuOn_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nuOn.ValueChanged
        If fromBoard Then Exit Sub
        ' Writes the new value to the single LIGHT_ON register, register 1.
        com.SendFc16(1, map_Variables(variables.LIGHT_ON, 0), map_Variables(variables.LIGHT_ON, 1), New UInt16() {CUShort(nuOn.Value)})
    End Sub

    Private Sub com_MessageReceived(ByVal b() As Byte) Handles com.MessageReceived
        ' Invoke runs ProcessMessage on the form's thread, where the controls may be touched, and
        ' waits for it to finish before the handler returns.
        Me.Invoke(New MsgReceive(AddressOf ProcessMessage), New Object() {b})
    End Sub

    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        If com.IsOpen Then
            ' The slider changes the poll period only while the port is open; moves made while the
            ' port is closed are not applied later.
            Timer1.Interval = TrackBar1.Value
            dImg.TimeInterval = TrackBar1.Value
        End If
    End Sub
    Private Sub PictureBox1_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.SizeChanged
        ' Skips every SizeChanged before Load has created dImg: the designer's and, under Mono,
        ' the auto-scaling's.
        If dImg IsNot Nothing Then
            dImg.Resize(PictureBox1.Size.Width, PictureBox1.Size.Height)
            PictureBox1.Image = dImg.GetImage
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Row SAVE (10) of map_Variables is {12, 1}, so this writes 1 to register 12.
        com.SendFc16(1, map_Variables(variables.SAVE, 0), map_Variables(variables.SAVE, 1), New UInt16() {1})
    End Sub

    Private Sub btLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLoad.Click
        ' Row LOAD (11) is {11, 1}, so this writes 1 to register 11.
        com.SendFc16(1, map_Variables(variables.LOAD, 0), map_Variables(variables.LOAD, 1), New UInt16() {1})
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ' Polling runs only between this button and ToolStripButton3 or a disconnect; connecting
        ' alone does not start it.
        Timer1.Start()
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        frmHistory.Show()
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        Timer1.Stop()
    End Sub

    Private Sub btActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btActivate.Click
        bManual = (bManual Xor 1)
        bL1 = (bL1 Xor 1)
        ' Writes two registers from L1 (register 4): L1 and then L1_MANUALLY, count 1 + 1 = 2. If
        ' the last poll reported both as 0, one click writes {1, 1}; the next poll then reports
        ' the new state back.
        com.SendFc16(1, map_Variables(variables.L1, 0), map_Variables(variables.L1, 1) + map_Variables(variables.L1_MANUALLY, 1), New UInt16() {bL1, bManual})
    End Sub

#Region "Funzioni Analisi Variabili"

    Private Function On_SYSTEM_Read(ByVal b() As Byte, ByVal t As DateTime) As String

        Return ""
    End Function

    Private Function On_LIGHT_ON_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        ' High byte first: bytes 1 and 244 give (1 << 8) Or 244 = 500.
        Dim val As Long = (CLng(b(0)) << 8) Or b(1)
        nuOn.Tag = t
        ' Setting Value raises nuOn_ValueChanged when it differs, which writes nothing back, so a
        ' reply sent before the user's change can't undo it. A value above Maximum (1023) throws.
        fromBoard = True
        nuOn.Value = val
        fromBoard = False
        dImg.NewPoint(variables.LIGHT_ON, t, val)
        Return val
    End Function

    Private Function On_LIGHT_OFF_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        Dim val As Long = (CLng(b(0)) << 8) Or b(1)
        nuOff.Tag = t
        ' Setting Value raises nuOff_ValueChanged when it differs, which writes nothing back, so a
        ' reply sent before the user's change can't undo it. A value above Maximum (1023) throws.
        fromBoard = True
        nuOff.Value = val
        fromBoard = False
        dImg.NewPoint(variables.LIGHT_OFF, t, val)
        Return val
    End Function

    Private Function On_LIGHT_READ_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        Dim val As Long = (CLng(b(0)) << 8) Or b(1)
        ' Throws on a value above ProgressBar1's Maximum of 1023.
        ProgressBar1.Value = val
        lblAn.Text = val
        dImg.NewPoint(variables.LIGHT_READ, t, val)
        Return val

    End Function

    Private Function On_L1_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        ' The two bytes are ORed without a shift, and only val = 1 counts as On; any other value
        ' shows Off.
        Dim val As Long = b(0) Or b(1)
        bL1 = val And 1
        If val = 1 Then
            tbONOFF.Text = "On"
            tbONOFF.ForeColor = Color.Red
            tbONOFF.BackColor = Color.Yellow

        Else
            tbONOFF.Text = "Off"
            tbONOFF.ForeColor = SystemColors.WindowText
            tbONOFF.BackColor = SystemColors.Control
        End If
        ' Plotted as 0 for off or 500 for on, stamped with Now rather than with t.
        dImg.NewPoint(variables.L1, Now, 500 * val)
        Return val

    End Function

    Private Function On_L1_MANUALLY_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        Dim val As Long = b(0) Or b(1)
        ' Keeps only the low bit, so the next btActivate toggle starts from the board's reported
        ' state.
        bManual = val And 1
        If bManual = 1 Then
            btActivate.ForeColor = Color.LightYellow
            btActivate.BackColor = Color.Red
        Else
            btActivate.ForeColor = SystemColors.WindowText
            btActivate.BackColor = SystemColors.Control
        End If
        Return val
    End Function

    Private Function On_PRESSURE_ON_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        ' These three only decode the value; nothing on the form shows it, and the caller logs it.
        Dim val As Long = (CLng(b(0)) << 8) Or b(1)
        Return val
    End Function

    Private Function On_PRESSURE_OFF_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        Dim val As Long = (CLng(b(0)) << 8) Or b(1)
        Return val
    End Function
    Private Function On_PRESSURE_SETPOINT_Read(ByVal b() As Byte, ByVal t As DateTime) As Long
        Dim val As Long = (CLng(b(0)) << 8) Or b(1)
        Return val
    End Function

    Private Function On_DELAY_Read(ByVal b() As Byte, ByVal t As DateTime) As String

        Return ""
    End Function

    Private Function On_LOAD_Read(ByVal b() As Byte, ByVal t As DateTime) As String

        Return ""
    End Function

    Private Function On_SAVE_Read(ByVal b() As Byte, ByVal t As DateTime) As String

        Return ""
    End Function

    Private Function On_RESET_EEPROM_Read(ByVal b() As Byte, ByVal t As DateTime) As String

        Return ""
    End Function
#End Region

    Private Sub ToolStripLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel1.Click
        frmHistory.Show()
    End Sub

    ''' <summary>
    ''' Runs every 1000 ms, so updates is the number of ALL replies per second.
    ''' </summary>
    Private Sub tmDatabase_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmDatabase.Tick
        ' Reopens the logging gate, so the next ALL reply is saved.
        canInsert = 1
        lblUpdates.Text = updates
        updates = 0
    End Sub
End Class
