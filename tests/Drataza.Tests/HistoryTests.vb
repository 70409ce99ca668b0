Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' The History window as the program makes it, on DataLog.fdb.
''' </summary>
Public Class HistoryTests
    Private Const SavedQueries As String = "Select trim(name),qryString from queries"
    Private Const LightQuery As String = "select tim, val from dates where vrbl = 99 order by tim"

    ''' <summary>
    ''' Puts three readings of variable 99 into DATES, in place of any earlier ones.
    ''' </summary>
    Private Shared Sub LogReadings()
        ' Clearing variable 99 first keeps reruns from piling up readings, so later checks can
        ' expect exactly three rows for this variable.
        Scalar("delete from dates where vrbl = 99")
        For i As Integer = 0 To 2
            ' The times are now minus 3, 2 and 1 seconds and the values are 100 + 300·i, so
            ' LightQuery, ordered by tim, yields 100, 400, 700 in that order.
            Scalar("insert into dates values (99, @p0, @p1)", Date.Now.AddSeconds(i - 3), 100 + 300 * i)
        Next
    End Sub

    ''' <summary>
    ''' The grid is bound to a DataTable, so the query's result is read back from it rather than
    ''' from the grid's cells.
    ''' </summary>
    Private Shared Function Rows(ByVal f As frmHistory) As DataTable
        Return CType(f.DataGridView1.DataSource, DataTable)
    End Function

    <Fact>
    Public Sub OpensOnTheLogWithTheSavedQueriesQueryAndAnEmptyChart()
        Using f As New frmHistory
            Open(f)
            ' The form's own cn connection must already be open once the form is shown, before any
            ' button is pressed.
            Assert.Equal(ConnectionState.Open, Field(Of FbConnection)(f, "cn").State)
            Assert.Equal(SavedQueries, f.TextBox1.Text)
            ' An empty chart has no red pixels; the later runs check for red to prove a series was
            ' drawn.
            Assert.False(Drawn(f.picturebox1.Image, Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub QueriesPutsTheSavedQueriesQueryBack()
        Using f As New frmHistory
            Open(f)
            f.TextBox1.Text = LightQuery
            ' The Queries button replaces whatever SQL is in the box with the saved-queries
            ' select.
            f.ToolStripButton1.PerformClick()
            Assert.Equal(SavedQueries, f.TextBox1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RunFillsTheGridAndChartsItAndBadSqlShowsItsError()
        LogReadings()
        Using f As New frmHistory
            Open(f)
            f.TextBox1.Text = "select tim, val from nowhere"
            Dim messages = Answering(Sub() f.ToolStripButton2.PerformClick())
            Assert.Single(messages)
            ' Firebird upper-cases unquoted identifiers, so the error text names the table as
            ' NOWHERE.
            Assert.Contains("NOWHERE", messages(0))
            ' A TIME first column is charted too, and a single row keeps the chart's time scale.
            f.TextBox1.Text = "select time '10:00:00', 100 from rdb$database union all select time '10:00:05', 600 from rdb$database"
            Assert.Empty(Answering(Sub() f.ToolStripButton2.PerformClick()))
            Assert.True(Drawn(f.picturebox1.Image, Color.Red))
            f.TextBox1.Text = "select tim, val from dates where vrbl = 99 rows 1"
            Assert.Empty(Answering(Sub() f.ToolStripButton2.PerformClick()))
            ' The previous query's two rows were 5 seconds apart, which set 5000 ms; a single row
            ' gives no spacing, so the earlier 5000 must remain.
            Assert.Equal(5000.0, Field(Of Display)(f, "img").TimeInterval)
            f.TextBox1.Text = LightQuery
            f.ToolStripButton2.PerformClick()
            Assert.Equal({100L, 400L, 700L}, Rows(f).Rows.Cast(Of DataRow).Select(Function(r) CLng(r("VAL"))))
            Assert.True(Drawn(f.picturebox1.Image, Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub QuotaQryMakesTheInsertThatSavesTheQuery()
        ' Ticks make the name new on every run, so the lookup at the end cannot match a query
        ' saved by an earlier run.
        Dim name As String = "q" & Date.Now.Ticks
        Using f As New frmHistory
            Open(f)
            f.TextBox1.Text = "select 'it''s' from rdb$database"
            f.ToolStripButton3.PerformClick()
            ' The query's one quote pair becomes '' inside a SQL literal, so 'it''s' becomes
            ' ''it''''s''; a semicolon is appended and NAME HERE is left to be filled in.
            Assert.Equal("insert into queries(name,qrystring)" & vbCrLf & "values('NAME HERE'," & vbCrLf & "'select ''it''''s'' from rdb$database;');", f.TextBox1.Text)
            f.TextBox1.Text = f.TextBox1.Text.Replace("NAME HERE", name)
            Assert.Empty(Answering(Sub() f.ToolStripButton2.PerformClick()))
            ' After the insert runs, the saved-queries select is put back and run, listing the new
            ' row with its semicolon kept.
            f.ToolStripButton1.PerformClick()
            f.ToolStripButton2.PerformClick()
            Assert.Contains(Rows(f).Rows.Cast(Of DataRow), Function(r) CStr(r(0)) = name AndAlso CStr(r(1)) = "select 'it''s' from rdb$database;")
        End Using
    End Sub

    <Fact>
    Public Sub BackUpSavesAScriptThatRebuildsTheDatabaseAndCancelSavesNothing()
        Dim script As String = TempFile(".sql")
        Using f As New frmHistory
            Open(f)
            Answering(Sub() f.ToolStripButton4.PerformClick(), script)
            ' An old write time marks the file, so a cancelled save that rewrote it would show a
            ' newer time.
            File.SetLastWriteTime(script, New Date(2000, 1, 1))
            Answering(Sub() f.ToolStripButton4.PerformClick(), Cancel)
            Assert.Equal(New Date(2000, 1, 1), File.GetLastWriteTime(script))
        End Using
        Dim copy As String = Restore(script)
        ' The script must recreate the IXVAL index, not only the tables and rows.
        Assert.Equal(1, CInt(ScalarIn(copy, "select count(*) from rdb$indices where rdb$index_name = 'IXVAL'")))
        ' Row counts, sums of ids and values, seconds since 2000-01-01 and the lists of text give
        ' one string that differs if any row of the three tables was lost or altered.
        Dim same As String = "select (select count(*) || ' ' || sum(val) || ' ' || sum(vrbl) || ' ' || sum(datediff(second from timestamp '2000-01-01' to tim)) from dates)" &
            " || (select ' ' || count(*) || ' ' || sum(id) || ' ' || list(qrystring) from queries) || (select ' ' || sum(id) || ' ' || list(name) from variables) from rdb$database"
        Assert.Equal(Scalar(same), ScalarIn(copy, same))
        Dim max As Integer = CInt(ScalarIn(copy, "select max(id) from variables"))
        ' Ids handed out by the copy must continue just past the largest restored id rather than
        ' restart.
        Assert.Equal(max + 1, CInt(ScalarIn(copy, "insert into variables (name) values ('RESTORED') returning id")))
    End Sub

    <Fact>
    Public Sub ExportToExcelAddsTheQueryAsASheetUnderAUniqueName()
        LogReadings()
        Dim book As String = TempFile(".xlsx"), other As String = TempFile(".xlsx")
        Using f As New frmHistory
            Open(f)
            f.TextBox1.Text = LightQuery
            ' The assertion expects exactly one "Name not unique" message for DATES, after which
            ' Light is taken as the sheet name.
            Assert.Equal({"Name not unique"}, Answering(Sub() f.ToolStripButton5.PerformClick(), book, "DATES", "Light"))
            Answering(Sub() f.ToolStripButton5.PerformClick(), book, "Light again")
            ' A cancelled dialog exports nothing; a sheet name the book holds leaves that sheet as it was.
            Answering(Sub() f.ToolStripButton5.PerformClick(), Cancel, "Cancelled")
            f.TextBox1.Text = "select 1 as one from rdb$database"
            Answering(Sub() f.ToolStripButton5.PerformClick(), book, "Light")
            Answering(Sub() f.ToolStripButton5.PerformClick(), other, "")
        End Using
        Dim lines() As String = File.ReadAllLines(book)
        Assert.Equal({"Sheet" & vbTab & "Light", "Sheet" & vbTab & "Light again", "Sheet" & vbTab & "Sheet3"}, lines.Where(Function(l) l.StartsWith("Sheet")))
        Assert.Equal({"R1C1" & vbTab & "ONE", "R2C1" & vbTab & "1"}, lines.SkipWhile(Function(l) l <> "Sheet" & vbTab & "Sheet3").Skip(1))
        Assert.Equal({"R1C1" & vbTab & "TIM", "R1C2" & vbTab & "VAL"}, lines.Skip(1).Take(2))
        Assert.Equal("R4C2" & vbTab & "700", lines(8))
        ' The book exported with an empty sheet name must hold no cell lines.
        Assert.DoesNotContain(File.ReadAllLines(other), Function(l) l.StartsWith("R"))
    End Sub
End Class
