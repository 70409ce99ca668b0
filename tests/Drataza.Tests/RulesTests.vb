''' <summary>
''' The rules the charts and exports rest on.
''' </summary>
Public Class RulesTests
    ''' <summary>
    ''' Boolean, Int64, String(50), String, DateTime and Guid columns; Boolean alone is quoted for
    ''' SQL Server.
    ''' </summary>
    <Theory>
    <InlineData("Postgres", "boolean|bigint|text|text|Timestamp|UUID", False)>
    <InlineData("MySQL", "boolean|bigint|text|text|Timestamp|BINARY(16)", False)>
    <InlineData("Firebird", "bool|bigint|VARCHAR(50) |BLOB sub_type 1 segment size 80|Timestamp|char(38)", False)>
    <InlineData("Excel", "YesNo|Long|Memo|Memo|DateTime|ReplicationID", False)>
    <InlineData("SQLServer", "bit|bigint|VARCHAR(50) |text|Datetime|uniqueidentifier", True)>
    Public Sub TranslateToTableGivesEachTargetsColumnTypes(ByVal target As String, ByVal types As String, ByVal boolQuoted As Boolean)
        ' Each InlineData row picks a target; the test fills its Datatable and reads back what
        ' TranslateToTable derived per column.
        Dim t As New DBTable With {.DBTarget = target}
        Dim dt As DataTable = CType(t.Datatable, DataTable)
        ' Names come from the running count, c0 to c5, so each name is unique.
        For Each c As Type In {GetType(Boolean), GetType(Long), GetType(String), GetType(String), GetType(Date), GetType(Guid)}
            dt.Columns.Add("c" & dt.Columns.Count, c)
        Next
        ' Only the first String column gets a length, so the rows can tell a sized string
        ' (VARCHAR(50) on SQL Server) from an unsized one (text).
        dt.Columns(2).MaxLength = 50
        t.TranslateToTable()
        ' Exact match in column order, trailing space of "VARCHAR(50) " included.
        Assert.Equal(types.Split("|"c), Enumerable.Range(0, 6).Select(Function(i) t.Columns(i).Type))
        Assert.Equal({boolQuoted, False, True, True, True, True}, Enumerable.Range(0, 6).Select(Function(i) t.Columns(i).NeedQuote))
    End Sub

    <Fact>
    Public Sub ChartShowsTheNewestPointsOnceItsRingIsFull()
        Dim chart As New Display(800, 600)
        chart.AddVariable(1, Color.Lime, "x")
        Dim t0 As Date = Date.Now
        For i As Integer = 0 To 1099
            ' 1100 points, 100 ms apart; only the last five, i from 1095 to 1099, are 900.
            chart.NewPoint(1, t0.AddMilliseconds(100 * i), If(i < 1095, 100, 900))
        Next
        ' At the right edge (x 768), 900 is drawn at y 85 and 100 at y 521.
        Dim image As New Bitmap(chart.GetImage)
        ' Checks x 766 to 768, one pixel either side of the right edge.
        Dim lime As Func(Of Integer, Boolean) = Function(y) Enumerable.Range(766, 3).Any(Function(x) image.GetPixel(x, y).ToArgb = Color.Lime.ToArgb)
        ' Rows 83 to 87 allow two pixels either way around y 85.
        Assert.True(Enumerable.Range(83, 5).Any(lime))
        Assert.False(Enumerable.Range(519, 5).Any(lime))
    End Sub

    <Fact>
    Public Sub ChartPlacesValuesBetweenItsMinimumAndMaximum()
        Dim chart As New Display(800, 600) With {.Minimum_Y = 100, .Maximum_Y = 200}
        chart.AddVariable(1, Color.Lime, "x")
        For i As Integer = 0 To 9
            chart.NewPoint(1, Date.Now.AddMilliseconds(100 * i), 150)
        Next
        ' Halfway up the plot, which runs from y 18 to 576.
        Dim image As New Bitmap(chart.GetImage)
        ' (18 + 576) / 2 = 297, so rows 295 to 299 allow two pixels either way.
        Assert.True(Enumerable.Range(295, 5).Any(Function(y) image.GetPixel(764, y).ToArgb = Color.Lime.ToArgb))
    End Sub
End Class
