Imports System.Reflection
Imports FirebirdSql.Data.FirebirdClient

' WinForms, the board and the database are shared: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the message loop, modal dialogs, DataLog.fdb, the board stand-in and pty
''' pairs.
''' </summary>
Friend Module Support
    ''' <summary>
    ''' Runs the message loop until done gives True or ms have passed; gives done's last answer.
    ''' </summary>
    Function WaitFor(ByVal done As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            If done() Then Return True
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
        Return done()
    End Function

    Sub Pump(ByVal ms As Integer)
        WaitFor(Function() False, ms)
    End Sub

    ''' <summary>
    ''' The answer that presses a dialog's cancel button.
    ''' </summary>
    Public Const Cancel As String = Nothing

    ''' <summary>
    ''' Runs act while a timer on this thread answers the modal dialogs it opens: a message box gets
    ''' its first button and its text is kept; any other dialog gets the next answer typed into its
    ''' first text or editable combo box, then its accept button, or for Cancel its cancel button.
    ''' Gives the message boxes' texts.
    ''' </summary>
    Function Answering(ByVal act As Action, ParamArray answers() As String) As List(Of String)
        Dim messages As New List(Of String)
        Dim pending As New Queue(Of String)(answers)
        Dim done As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                        If Not f.Modal OrElse Not f.Visible OrElse done.Contains(f) Then Continue For
                        done.Add(f)
                        Dim accept As Button
                        If f.GetType.Name = "MessageBoxForm" Then
                            messages.Add(Field(Of String)(f, "msgbox_text"))
                            accept = Field(Of Button())(f, "buttons")(0)
                        ElseIf pending.Peek Is Nothing Then
                            pending.Dequeue()
                            accept = CType(f.CancelButton, Button)
                        Else
                            Find(f, Function(c) TypeOf c Is TextBox OrElse TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown).Text = pending.Dequeue
                            accept = CType(f.AcceptButton, Button)
                        End If
                        ' Pressed after this tick, so that a dialog it opens is answered too.
                        f.BeginInvoke(New Action(AddressOf accept.PerformClick))
                    Next
                End Sub
            t.Start()
            act()
        End Using
        Return messages
    End Function

    ''' <summary>
    ''' Shows f; its Load must show no message.
    ''' </summary>
    Sub Open(ByVal f As Form)
        Assert.Empty(Answering(Sub() f.Show()))
    End Sub

    Private Function Find(ByVal parent As Control, ByVal fits As Func(Of Control, Boolean)) As Control
        For Each c As Control In parent.Controls
            If fits(c) Then Return c
            Dim inner As Control = Find(c, fits)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether any pixel of image has colour c.
    ''' </summary>
    Function Drawn(ByVal image As Image, ByVal c As Color) As Boolean
        Dim b As New Bitmap(image)
        Return Enumerable.Range(0, b.Width).Any(Function(x) Enumerable.Range(0, b.Height).Any(Function(y) b.GetPixel(x, y).ToArgb = c.ToArgb))
    End Function

    ''' <summary>
    ''' Calls a private event handler of the program's own, as its event would.
    ''' </summary>
    Sub Handle(ByVal owner As Object, ByVal handler As String, ByVal sender As Object, ByVal e As EventArgs)
        owner.GetType.GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(owner, {sender, e})
    End Sub

    ''' <summary>
    ''' A private field of the program's own, as the form holds it.
    ''' </summary>
    Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return CType(owner.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' DataLog.fdb where the forms open it.
    ''' </summary>
    ReadOnly Property DbPath As String
        Get
            Return Application.StartupPath & "\DataLog.fdb"
        End Get
    End Property

    Private Function ConnectionString(ByVal db As String) As String
        Return New FbConnectionStringBuilder With {.DataSource = "localhost", .Database = db, .UserID = "SYSDBA", .Password = "masterkey"}.ConnectionString
    End Function

    Function Connect(ByVal db As String) As FbConnection
        Dim cn As New FbConnection(ConnectionString(db))
        cn.Open()
        Return cn
    End Function

    Function Scalar(ByVal sql As String, ParamArray values() As Object) As Object
        Return ScalarIn(DbPath, sql, values)
    End Function

    Function ScalarIn(ByVal db As String, ByVal sql As String, ParamArray values() As Object) As Object
        Using cn As FbConnection = Connect(db), cmd As New FbCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar
        End Using
    End Function

    Function TempFile(ByVal extension As String) As String
        Return Path.Combine(Path.GetTempPath, Path.GetRandomFileName & extension)
    End Function

    ''' <summary>
    ''' A new empty database; gives its path.
    ''' </summary>
    Function NewDb() As String
        Dim db As String = TempFile(".fdb")
        FbConnection.CreateDatabase(ConnectionString(db))
        Return db
    End Function

    ''' <summary>
    ''' A new empty database, rebuilt from script with isql as a user would; gives its path.
    ''' </summary>
    Function Restore(ByVal script As String) As String
        Dim db As String = NewDb()
        Using isql As Process = Process.Start(New ProcessStartInfo("isql-fb", String.Format("-q -user SYSDBA -password masterkey -i ""{0}"" ""localhost:{1}""", script, db)) With {.UseShellExecute = False, .RedirectStandardError = True})
            isql.StandardError.ReadToEnd()
            isql.WaitForExit()
        End Using
        Return db
    End Function

    ''' <summary>
    ''' The board's table as it printed it after its last write, and how many writes it printed.
    ''' </summary>
    Function BoardTable(ByRef writes As Integer) As Integer()
        Dim lines() As String = Array.FindAll(ReadShared(Environment.GetEnvironmentVariable("BOARD_LOG")).Split(ControlChars.Lf), Function(l) l.StartsWith("table: "))
        writes = lines.Length
        If writes = 0 Then Return Nothing
        Return lines.Last.Substring(7).Trim.Split(" "c).Select(Function(v) CInt(v)).ToArray
    End Function

    Function ReadShared(ByVal path As String) As String
        Using r As New StreamReader(New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return r.ReadToEnd
        End Using
    End Function

    ''' <summary>
    ''' A pseudo-terminal pair made by socat: Port is opened as the serial port, Other plays the
    ''' device at the far end.
    ''' </summary>
    Friend Class PtyPair
        Implements IDisposable
        Private ReadOnly socat As Process
        Private ReadOnly dir As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Public ReadOnly Port As String = Path.Combine(dir, "port")
        Public ReadOnly Other As FileStream

        Public Sub New()
            Directory.CreateDirectory(dir)
            socat = Process.Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}/other", Port, dir))
            WaitFor(Function() File.Exists(Path.Combine(dir, "other")) AndAlso File.Exists(Port))
            Other = New FileStream(Path.Combine(dir, "other"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        End Sub

        ''' <summary>
        ''' The next count bytes that reach the far end.
        ''' </summary>
        Public Function Receive(ByVal count As Integer) As Byte()
            Dim read = Threading.Tasks.Task.Run(
                Function()
                    Dim b(count - 1) As Byte
                    Dim n As Integer = 0
                    Do While n < count
                        n += Other.Read(b, n, count - n)
                    Loop
                    Return b
                End Function)
            Assert.True(WaitFor(Function() read.IsCompleted), "nothing reached the far end")
            Return read.Result
        End Function

        Public Sub Send(ByVal b() As Byte)
            Other.Write(b, 0, b.Length)
            Other.Flush()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Other.Dispose()
            socat.Kill()
            socat.WaitForExit()
        End Sub
    End Class
End Module
