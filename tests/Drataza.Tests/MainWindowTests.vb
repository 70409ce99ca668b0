Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' The main window as the program makes it, with the board stand-in at the far end of BOARD_PORT.
''' </summary>
Public Class MainWindowTests
    ''' <summary>
    ''' This names the pseudo-terminal end the program opens; the board answers as slave 1 on the
    ''' other end.
    ''' </summary>
    Private Shared ReadOnly Port As String = Environment.GetEnvironmentVariable("BOARD_PORT")

    ''' <summary>
    ''' Shows the main window connected to the board, runs use, then stops, disconnects and closes.
    ''' </summary>
    Private Shared Sub WithBoard(ByVal use As Action(Of frmMain))
        Using f As New frmMain
            Open(f)
            f.tscbCOMList.Text = Port
            f.tsbtnConnection.PerformClick()
            Try
                use(f)
            Finally
                ' Stopping the polling and pumping for 300 ms before disconnecting lets a last
                ' reply arrive while the port is still open.
                f.ToolStripButton3.PerformClick()
                Pump(300)
                ' The connection button toggles, so it is clicked only if still connected;
                ' ConnectAndDisconnect has already disconnected inside use.
                If f.tsbtnConnection.Text = "Disconnect" Then f.tsbtnConnection.PerformClick()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Polls until the board's table has changed writes times since before, and gives the table.
    ''' </summary>
    Private Shared Function NextTable(ByVal writesBefore As Integer) As Integer()
        Dim writes As Integer
        ' The write count is passed back through BoardTable's argument; a table read before the
        ' awaited write is rejected.
        Assert.True(WaitFor(Function() BoardTable(writes) IsNot Nothing AndAlso writes > writesBefore), "the board got no write")
        Return BoardTable(writes)
    End Function

    <Fact>
    Public Sub StartOpensTheLogAndDrawsTheChart()
        Using f As New frmMain
            Open(f)
            Assert.Equal(ConnectionState.Open, Field(Of FbConnection)(f, "cn").State)
            Assert.Equal(f.PictureBox1.Size, f.PictureBox1.Image.Size)
            ' Before any connection, the port box shows COM3 and the baud box 115200.
            Assert.Equal("COM3", f.tscbCOMList.Text)
            Assert.Equal("115200", f.tscbBaud.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectAndDisconnect()
        WithBoard(
            Sub(f)
                Assert.Equal(Port & " is connected", f.tslblStatus.Text)
                Assert.True(f.SplitContainer1.Panel1.Enabled)
                Assert.False(f.tscbCOMList.Enabled)
                f.tsbtnConnection.PerformClick()
                Assert.Equal("Connect", f.tsbtnConnection.Text)
                Assert.False(f.SplitContainer1.Panel1.Enabled)
                Assert.True(f.tsbtnConnection.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub NoPortNameDisablesConnectAndABadPortShowsItsError()
        Using f As New frmMain
            Open(f)
            ' An empty port name must disable Connect, and any non-empty text must enable it
            ' again.
            f.tscbCOMList.Text = ""
            Assert.False(f.tsbtnConnection.Enabled)
            f.tscbCOMList.Text = "/nonexistent/tty"
            Assert.True(f.tsbtnConnection.Enabled)
            Dim messages = Answering(Sub() f.tsbtnConnection.PerformClick())
            Assert.Single(messages)
            ' The operating system's open error is shown unchanged, and the button stays on
            ' Connect.
            Assert.Equal("No such file or directory", messages(0))
            Assert.Equal("Connect", f.tsbtnConnection.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BeginMsgFollowsTheBoardAndStopMsgStops()
        WithBoard(
            Sub(f)
                f.ToolStripButton1.PerformClick()
                Assert.True(WaitFor(Function() CInt(f.lblUpdates.Text) > 0))
                ' The progress bar and the analogue label must show the same reading.
                Assert.Equal(f.ProgressBar1.Value, CInt(f.lblAn.Text))
                ' The light reading's line is drawn in lime.
                Assert.True(Drawn(f.PictureBox1.Image, Color.Lime))
                f.ToolStripButton3.PerformClick()
                Pump(300)
                Dim shown As String = f.lblAn.Text
                ' After Stop Msg, the update counter falls back to 0 within 2.5 s while the shown
                ' reading stays as it was, so no later reply updated it.
                Assert.True(WaitFor(Function() f.lblUpdates.Text = "0", 2500))
                Assert.Equal(shown, f.lblAn.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveOnDbLogsSevenVariablesASecondAndNotSaveNone()
        WithBoard(
            Sub(f)
                Dim before As Integer = CInt(Scalar("select count(*) from dates"))
                f.rdSave.Checked = True
                f.ToolStripButton1.PerformClick()
                Pump(2500)
                f.rdNot.Checked = True
                Pump(300)
                Dim saved As Integer = CInt(Scalar("select count(*) from dates")) - before
                ' Each poll saves all seven variables together, so 2.5 s of saving gives one to
                ' three whole polls: 7, 14 or 21 rows, never a part of a poll.
                Assert.InRange(saved, 7, 21)
                Assert.Equal(0, saved Mod 7)
                ' Once Not Save is checked, a further 1.5 s must add no rows.
                Pump(1500)
                Assert.Equal(before + saved, CInt(Scalar("select count(*) from dates")))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnAndOffValuesAreWrittenToTheBoardAndAnOlderPollLeavesThem()
        WithBoard(
            Sub(f)
                ' One poll, as Begin Msg's timer makes it, shows the board's values in the boxes.
                Handle(f, "Timer1_Tick", f.Timer1, EventArgs.Empty)
                Pump(500)
                ' 301 + v mod 2 always differs from v (301 gives 302, 302 gives 301, and any other
                ' v gives 301 or 302), so the assignment is a real change; Off uses 201 and 202
                ' the same way.
                Dim onValue As Integer = 301 + CInt(f.nuOn.Value) Mod 2, offValue As Integer = 201 + CInt(f.nuOff.Value) Mod 2
                Dim writes As Integer
                BoardTable(writes)
                f.nuOn.Value = onValue
                ' Register 1 on the board holds the On value.
                Assert.Equal(onValue, NextTable(writes)(1))
                ' A poll sent before the change to Off Value is answered with the old values after it.
                BoardTable(writes)
                Handle(f, "Timer1_Tick", f.Timer1, EventArgs.Empty)
                f.nuOff.Value = offValue
                Pump(500)
                ' Registers 1 and 2 must keep both new values even though the earlier poll's reply
                ' still carried the old Off value.
                Assert.Equal({onValue, offValue}, NextTable(writes).Skip(1).Take(2))
            End Sub)
    End Sub

    <Fact>
    Public Sub ForceVarTogglesL1AndItsManualFlag()
        WithBoard(
            Sub(f)
                f.ToolStripButton1.PerformClick()
                Assert.True(WaitFor(Function() CInt(f.lblUpdates.Text) > 0))
                Dim wasOn As Boolean = f.tbONOFF.Text = "On"
                Dim writes As Integer
                BoardTable(writes)
                f.btActivate.PerformClick()
                Dim table() As Integer = NextTable(writes)
                Dim l1 As Integer = If(wasOn, 0, 1)
                ' Force Var writes the new L1 state to both register 4 and register 5: 0 if it was
                ' on, 1 if it was off.
                Assert.Equal({l1, l1}, {table(4), table(5)})
                Assert.True(WaitFor(Function() f.tbONOFF.Text = If(wasOn, "Off", "On")))
                ' The button is red while the state is forced on and returns to the system control
                ' colour when it is off.
                Assert.Equal(If(wasOn, SystemColors.Control, Color.Red), f.btActivate.BackColor)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveAndLoadEepromWriteOneToTheirRegisters()
        WithBoard(
            Sub(f)
                Dim writes As Integer
                BoardTable(writes)
                f.Button2.PerformClick()
                ' Save EEPROM writes 1 to register 12; Load EEPROM writes 1 to register 11.
                Assert.Equal(1, NextTable(writes)(12))
                BoardTable(writes)
                f.btLoad.PerformClick()
                Assert.Equal(1, NextTable(writes)(11))
            End Sub)
    End Sub

    <Fact>
    Public Sub DelaySetsThePollIntervalAndTheChartsTimeScale()
        WithBoard(
            Sub(f)
                f.TrackBar1.Value = 500
                ' The delay trackbar's value in milliseconds sets both the poll timer and the
                ' chart's time spacing.
                Assert.Equal(500, f.Timer1.Interval)
                Assert.Equal(500.0, f.dImg.TimeInterval)
            End Sub)
    End Sub

    <Fact>
    Public Sub AnExceptionReplyShowsTheModbusError()
        Using pty As New PtyPair, f As New frmMain
            Open(f)
            f.tscbCOMList.Text = pty.Port
            f.tsbtnConnection.PerformClick()
            ' Illegal data address (2) in answer to a read, with its CRC.
            Dim messages = Answering(Sub()
                                         ' A function byte with bit &H80 set makes the reader
                                         ' expect a 5-byte frame, so these five bytes form one
                                         ' whole reply; the 1.5 s wait gives the reader time to
                                         ' deliver it.
                                         pty.Send({1, &H83, 2, &HC0, &HF1})
                                         WaitFor(Function() False, 1500)
                                     End Sub)
            ' The exception code from the reply's third byte is shown after "ModBus error N:".
            Assert.Equal({"ModBus error N: 2"}, messages)
            f.tsbtnConnection.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub HistoryOpensFromItsButtonAndTheBoardConnectionLabel()
        Using f As New frmMain
            Open(f)
            ' The History button and the connection label must each open the window; Single also
            ' checks that the previous one was closed.
            For Each opener As ToolStripItem In {f.ToolStripButton2, f.ToolStripLabel1}
                opener.PerformClick()
                Dim history As frmHistory = Application.OpenForms.OfType(Of frmHistory).Single
                Assert.True(history.Visible)
                history.Close()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TheChartFollowsTheWindowsSize()
        Using f As New frmMain
            Open(f)
            ' After a resize, the chart's image must be rebuilt to the picture box's new size.
            f.Size = New Size(f.Width + 120, f.Height + 80)
            Pump(200)
            Assert.Equal(f.PictureBox1.Size, f.PictureBox1.Image.Size)
        End Using
    End Sub
End Class
