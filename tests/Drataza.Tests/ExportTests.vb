''' <summary>
''' The exporters opening their own connection, on a database whose names need quoting.
''' </summary>
Public Class ExportTests
    Private Shared ReadOnly Db As String = MakeDb()

    ''' <summary>
    ''' A table whose own name, a reserved and a mixed-case column name need quotes, with a quote
    ''' and a NULL in its rows.
    ''' </summary>
    Private Shared Function MakeDb() As String
        Dim path As String = NewDb()
        ScalarIn(path, "create table ""Order Lines"" (""Value"" integer, ""ORDER"" varchar(10), ID integer)")
        ScalarIn(path, "insert into ""Order Lines"" values (@p0, @p1, @p2)", 1, "O'Brien", 7)
        ScalarIn(path, "insert into ""Order Lines"" values (@p0, @p1, @p2)", 2, DBNull.Value, 8)
        Return path
    End Function

    Private Const Rows As String = "select list(""Value"" || '/' || coalesce(""ORDER"", 'null') || '/' || ID, ';') from ""Order Lines"""

    <Fact>
    Public Sub FirebirdToFirebirdScriptsTheTablesFromHostUserPasswordPortAndDatabase()
        Dim script As String = TempFile(".sql")
        File.WriteAllText(script, New FirebirdToFirebird("localhost", "SYSDBA", "masterkey", "3050", Db).Export)
        Assert.Contains("CREATE TABLE ""Order Lines"" (" & vbCrLf & """Value""  INTEGER  ," & vbCrLf & """ORDER""  VARCHAR(10)  ," & vbCrLf & "ID  INTEGER", File.ReadAllText(script))
        Assert.Equal(ScalarIn(Db, Rows), ScalarIn(Restore(script), Rows))
    End Sub

    <Fact>
    Public Sub FirebirdToExcelWritesTheTablesFromHostUserPasswordPortAndDatabase()
        Dim book As String = TempFile(".xlsx")
        Dim bu As New FirebirdToExcel("localhost", "SYSDBA", "masterkey", "3050", Db)
        bu.ExcelPath = book
        bu.Export()
        Assert.Equal({"Sheet" & vbTab & "Order Lines", "R1C1" & vbTab & "Value", "R1C2" & vbTab & "ORDER", "R1C3" & vbTab & "ID",
                      "R2C1" & vbTab & "1", "R2C2" & vbTab & "O'Brien", "R2C3" & vbTab & "7", "R3C1" & vbTab & "2", "R3C2" & vbTab, "R3C3" & vbTab & "8"},
                     File.ReadAllLines(book))
    End Sub
End Class
