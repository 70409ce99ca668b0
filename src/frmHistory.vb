' Lets the user run SQL against a local Firebird database, show the rows in a grid, draw them into
' a picture box, and export the database as an SQL script or selected queries to Excel. Load opens
' one connection, cn, which every handler reuses until FormClosed disposes it. Query results go
' both to DataGridView1 and to the Display object img, whose image is copied into picturebox1
' after each change. The SQL text lives in TextBox1, so the canned query, the INSERT wrapper and
' the exports all read or rewrite that box.
Imports FirebirdSql.Data.FirebirdClient
Public Class frmHistory
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Dim cn As FirebirdSql.Data.FirebirdClient.FbConnection
    Dim img As Display

    Private Sub frmHistory_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            Me.TextBox1.Text = "Select trim(name),qryString from queries"
            Dim cnb As New FirebirdSql.Data.FirebirdClient.FbConnectionStringBuilder
            cnb.UserID = "SYSDBA"
            ' The "localhost:" prefix makes the client reach the database through a server on this
            ' machine, using the file beside the executable.
            cnb.Database = "localhost:" & Application.StartupPath & "\DataLog.fdb "
            cnb.Password = "masterkey"
            cn = New FbConnection(cnb.ConnectionString)
            cn.Open()
            ' img starts at the picture box's size, so its first image fills the control.
            img = New Display(picturebox1.Width, picturebox1.Height)
            picturebox1.Image = img.GetImage
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub frmHistory_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        cn.Dispose()
    End Sub
    ''' <summary>
    ''' Skips every SizeChanged that fires before Load has created img (during InitializeComponent,
    ''' and under Mono once more from auto-scaling); resizing then would act on Nothing.
    ''' </summary>
    Private Sub PictureBox1_SizeChanged(sender As Object, e As EventArgs) Handles picturebox1.SizeChanged
        If img IsNot Nothing Then
            img.Resize(picturebox1.Size.Width, picturebox1.Size.Height)

            ' Reassigning Image after Resize makes the box show what GetImage returns for the new
            ' size.
            picturebox1.Image = img.GetImage
        End If
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Me.TextBox1.Text = "Select trim(name),qryString from queries"
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Try

            Dim SQL As String = Me.TextBox1.Text
            ' Whatever text is in TextBox1 runs as-is on the already open cn.
            Dim da As New FirebirdSql.Data.FirebirdClient.FbDataAdapter(SQL, cn)
            Dim dt As New System.Data.DataTable
            da.Fill(dt)
            DataGridView1.DataSource = dt

            ' The same DataTable feeds the grid and img, so the drawing shows the rows on screen.
            img.setDataTable(dt)
            picturebox1.Image = img.GetImage

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        ' Doubling quotes turns the current query into a valid string literal, e.g. where n='x'
        ' becomes 'where n=''x'';', stored under the placeholder name the user must edit before
        ' running it.
        Me.TextBox1.Text = "insert into queries(name,qrystring)" & vbCrLf & "values('NAME HERE'," & vbCrLf & "'" & Me.TextBox1.Text.Replace("'", "''") & ";');"
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        SaveFileDialog1.Filter = "sql file|*.sql"
        SaveFileDialog1.Title = "Save File"
        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        If SaveFileDialog1.FileName <> "" Then
            ' OpenFile only creates the file, and it is closed at once; the content is written in
            ' full later by WriteAllText.
            Dim fs As IO.Stream = SaveFileDialog1.OpenFile()
            Dim file As String = SaveFileDialog1.FileName

            fs.Close()

            Dim bu As New FirebirdToFirebird(cn)
            ' Every table is selected, so the script carries definitions and data for the whole
            ' database.
            For Each kvp In bu.Tables
                bu.SetTables(kvp.Value.Name) = True
            Next
            bu.Definition = True
            bu.Data = True
            ' Both lookups use exact upper-case names and set the first column of QUERIES and
            ' VARIABLES before Export builds the script.
            bu.Tables("QUERIES").Columns(0).IsAutoincrement = True
            bu.Tables("VARIABLES").Columns(0).IsAutoincrement = True
            Dim m As String = bu.Export
            ' The index and COMMIT are appended after the generated script.
            m &= vbCrLf & "CREATE INDEX ixVal on dates(val);" & "COMMIT;"
            IO.File.WriteAllText(file, m)

        End If

    End Sub

    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        SaveFileDialog1.Filter = "Excel File (*.xlsx)|*.xlsx|Excel File (*.xls)|*.xls"
        SaveFileDialog1.Title = "Save File"
        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        If SaveFileDialog1.FileName <> "" Then
            Dim file As String = SaveFileDialog1.FileName

            Dim bu As New FirebirdToExcel(cn)
            bu.ExcelPath = file
            ' All tables are deselected, so only the named query added below is selected.
            For Each kvp In bu.Tables
                bu.SetTables(kvp.Value.Name) = False
            Next
            bu.Definition = True
            bu.Data = True
            ' Repeats until the name is new or empty; an empty name (Cancel) adds nothing, yet
            ' Export still runs.
            Do
                Dim s As String = InputBox("Insert Name Query", "Name Query")
                If s = "" Then Exit Do
                If bu.Tables.ContainsKey(s) Then
                    MsgBox("Name not unique")
                Else
                    bu.AddQueries(s, TextBox1.Text)
                    bu.Tables(s).IsSelected = True
                    Exit Do
                End If
            Loop While True
            bu.Export()

        End If
    End Sub
End Class
