' STAND-IN for Microsoft Excel and its interop library, which can't be had here. It holds only the
' members and enums that ExcelFiller calls. Workbooks, sheets and cells live in memory; SaveAs and
' Save write every sheet's name and cells to the file as plain text, one line each ("Sheet<TAB>name",
' "R<row>C<col><TAB>value", with \, tab, CR and LF escaped), and Workbooks.Open reads that text
' back. Formatting (borders, colour, font) is accepted and not kept.

<System.Runtime.InteropServices.ProgId("Excel.Application")>
Public Class Application
    Public ReadOnly Property Workbooks As New Workbooks
End Class

Public Class Workbooks
    ''' <summary>
    ''' A new workbook with Excel's three default sheets.
    ''' </summary>
    Public Function Add() As Workbook
        Dim wb As New Workbook
        For i As Integer = 1 To 3
            wb.Worksheets.Add()
        Next
        Return wb
    End Function

    Public Function Open(ByVal path As String) As Workbook
        Dim wb As New Workbook With {.Path = path}
        Dim sh As Worksheet = Nothing
        For Each line As String In File.ReadAllLines(path)
            Dim parts() As String = line.Split(ControlChars.Tab)
            If parts(0) = "Sheet" Then
                sh = wb.Worksheets.Add()
                sh.Name = Unescape(parts(1))
            Else
                Dim rc() As String = parts(0).Substring(1).Split("C"c)
                sh.Cells(CInt(rc(0)), CInt(rc(1))) = Unescape(parts(1))
            End If
        Next
        Return wb
    End Function

    Private Shared Function Unescape(ByVal s As String) As String
        Return Text.RegularExpressions.Regex.Replace(s, "\\(.)", Function(m) If(m.Groups(1).Value = "t", ControlChars.Tab, If(m.Groups(1).Value = "r", ControlChars.Cr, If(m.Groups(1).Value = "n", ControlChars.Lf, m.Groups(1).Value))))
    End Function
End Class

Public Class Workbook
    Friend Property Path As String
    Public ReadOnly Property Worksheets As New Sheets

    Public Sub SaveAs(ByVal path As String)
        Me.Path = path
        Save()
    End Sub

    Public Sub Save()
        Dim text As New Text.StringBuilder
        For i As Integer = 1 To Worksheets.Count
            Dim sh As Worksheet = Worksheets(i)
            text.Append("Sheet").Append(ControlChars.Tab).AppendLine(Escape(sh.Name))
            For Each cell As KeyValuePair(Of Tuple(Of Integer, Integer), Object) In sh.Values
                text.Append("R").Append(cell.Key.Item1).Append("C").Append(cell.Key.Item2).Append(ControlChars.Tab).AppendLine(Escape(Convert.ToString(cell.Value)))
            Next
        Next
        File.WriteAllText(Path, text.ToString)
    End Sub

    Public Sub Close()
    End Sub

    Private Shared Function Escape(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace(ControlChars.Tab, "\t").Replace(ControlChars.Cr, "\r").Replace(ControlChars.Lf, "\n")
    End Function
End Class

Public Class Sheets
    Private ReadOnly list As New List(Of Worksheet)

    ''' <summary>
    ''' By position from 1, or by name, ignoring case.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Object) As Worksheet
        Get
            If TypeOf index Is String Then Return list.Find(Function(s) String.Equals(s.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
            Return list(CInt(index) - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return list.Count
        End Get
    End Property

    ''' <summary>
    ''' A new empty sheet named SheetN with the first free N, after the sheet given or else at the end.
    ''' </summary>
    Public Function Add(Optional ByVal After As Object = Nothing) As Worksheet
        Dim n As Integer = list.Count + 1
        Do While Item("Sheet" & n) IsNot Nothing
            n += 1
        Loop
        Dim sh As New Worksheet(Me) With {.Name = "Sheet" & n}
        list.Insert(If(After Is Nothing, list.Count, list.IndexOf(CType(After, Worksheet)) + 1), sh)
        Return sh
    End Function

    Friend Sub Remove(ByVal sh As Worksheet)
        list.Remove(sh)
    End Sub
End Class

Public Class Worksheet
    Private ReadOnly owner As Sheets
    Private sheetName As String

    ''' <summary>
    ''' As in Excel, a name another sheet of the workbook has (ignoring case) is refused.
    ''' </summary>
    Public Property Name As String
        Get
            Return sheetName
        End Get
        Set(ByVal value As String)
            Dim other As Worksheet = owner.Item(value)
            If other IsNot Nothing AndAlso other IsNot Me Then Throw New ArgumentException("That name is already taken.")
            sheetName = value
        End Set
    End Property
    ''' <summary>
    ''' The cells that were given a value, by row and column, in row order.
    ''' </summary>
    Friend ReadOnly Values As New SortedDictionary(Of Tuple(Of Integer, Integer), Object)

    Friend Sub New(ByVal sheets As Sheets)
        owner = sheets
    End Sub

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me)
        End Get
    End Property

    Public Function Range(ByVal cell1 As Object, ByVal cell2 As Object) As Range
        Return New Range(Me)
    End Function

    Public Sub Delete()
        owner.Remove(Me)
    End Sub
End Class

Public Class Range
    Private ReadOnly sheet As Worksheet

    Friend Sub New(ByVal sh As Worksheet)
        sheet = sh
    End Sub

    ''' <summary>
    ''' Reading gives the cell as a Range; assigning sets the cell's value.
    ''' </summary>
    Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Return New Range(sheet)
        End Get
        Set(ByVal value As Object)
            sheet.Values(Tuple.Create(row, col)) = value
        End Set
    End Property

    Public ReadOnly Property Borders As New Borders
    Public ReadOnly Property Interior As New Interior
    Public ReadOnly Property Font As New Font
End Class

Public Class Borders
    Public Property LineStyle As XlLineStyle
    Public Property Weight As XlBorderWeight
    Public Property ColorIndex As XlColorIndex

    Default Public ReadOnly Property Item(ByVal index As XlBordersIndex) As Borders
        Get
            Return Me
        End Get
    End Property
End Class

Public Class Interior
    Public Property Color As Integer
End Class

Public Class Font
    Public Property Size As Double
    Public Property Bold As Boolean
End Class

Public Enum XlBordersIndex
    xlDiagonalDown
    xlDiagonalUp
End Enum

Public Enum XlLineStyle
    xlContinuous
    xlLineStyleNone
End Enum

Public Enum XlBorderWeight
    xlHairline
End Enum

Public Enum XlColorIndex
    xlColorIndexAutomatic
End Enum
