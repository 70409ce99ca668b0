Public Enum dbEnum
    eFirebird
End Enum

''' <summary>
''' Writes identifiers for the database named in the constructor.
''' </summary>
Public Class DbQuoter
    Private Shared ReadOnly Reserved As New HashSet(Of String)(FirebirdToExcel.ReservedWords(), StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Firebird is the one database known.
    ''' </summary>
    Public Sub New(ByVal db As dbEnum)
    End Sub

    ''' <summary>
    ''' A plain identifier (a letter first, then letters, digits, _ or $, upper case, not a reserved
    ''' word) stays as it is unless useQuotes is set. Any other name is put in double quotes, with
    ''' inner double quotes doubled and its case kept. Example: DATES gives DATES, Dates gives
    ''' "Dates", ORDER gives "ORDER".
    ''' </summary>
    Public Function QuoteNameFB(ByVal name As String, ByVal useQuotes As Boolean) As String
        If Not useQuotes AndAlso System.Text.RegularExpressions.Regex.IsMatch(name, "^[A-Z][A-Z0-9_$]*$") AndAlso Not Reserved.Contains(name) Then
            Return name
        End If
        Return """" & name.Replace("""", """""") & """"
    End Function
End Class
