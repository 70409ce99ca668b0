Public Class ExcelFiller
    Sub ExportTo(ByVal ds As DataSet, ByVal path As String)
        Dim trim() As Char = {""""c, "'"c, " "c}
        Dim ExcelApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim bNew As Boolean = False
        Dim WB As Microsoft.Office.Interop.Excel.Workbook
        ' Dir returns an empty string when no file matches path, which selects the new-workbook
        ' branch.
        If Dir(path) <> "" Then
            WB = ExcelApp.Workbooks.Open(path)
        Else
            'Wenn das büro unbekannt ist soll eine neue datei angelegt und
            'das sheet soll an die erste stelle verschoben werden
            bNew = True
            WB = ExcelApp.Workbooks.Add
            ' Saving now gives the workbook its path, so the final Save writes there.
            WB.SaveAs(path)
        End If
        Dim sh As Microsoft.Office.Interop.Excel.Worksheet
        Dim row, col As Integer
        ' From here on, a failing call is skipped and the next statement runs.
        On Error Resume Next
        For Each DT As DataTable In ds.Tables
            'Wenn das büro unbekannt ist soll eine neue datei angelegt und
            'das sheet soll an die erste stelle verschoben werden
            If bNew Then
                ' Only a new workbook's first table reuses sheet 1; the default extra sheets are
                ' deleted, so only exported sheets remain.
                WB.Worksheets(1).name = DT.TableName.Trim(trim)
                Do Until WB.Worksheets.Count = 1
                    WB.Worksheets(2).delete()
                Loop
                bNew = False
            Else
                WB.Worksheets.Add(After:=WB.Worksheets(WB.Worksheets.Count)).Name = DT.TableName.Trim(trim)
            End If
            ' The sheet named above is the last one, whether or not its name was taken: a new workbook
            ' keeps sheet 1 alone, and a new sheet is added at the end.
            sh = WB.Worksheets(WB.Worksheets.Count)
            For col = 0 To DT.Columns.Count - 1
                sh.Cells(1, col + 1) = DT.Columns(col).ColumnName
            Next
            For row = 0 To DT.Rows.Count - 1
                For col = 0 To DT.Columns.Count - 1
                    ' Table row 0 lands in Excel row 2, below the header.
                    sh.Cells(row + 2, col + 1) = DT.Rows(row)(col)
                Next
            Next
            ' Header plus data, e.g. 3 rows and 4 columns give A1:D4.
            With sh.Range(sh.Cells(1, 1), sh.Cells(DT.Rows.Count + 1, DT.Columns.Count))
                .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                With .Borders
                    .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline
                    .ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic
                End With
            End With
            With sh.Range(sh.Cells(1, 1), sh.Cells(1, DT.Columns.Count))
                .Interior.Color = RGB(191, 191, 191)
                .Font.Size = 12
                .Font.Bold = True
            End With
        Next
        WB.Save()
        WB.Close()
        System.Runtime.InteropServices.Marshal.ReleaseComObject(WB)
        System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
    End Sub
End Class
