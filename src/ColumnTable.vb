''' <summary>
''' Plain settings for one column, filled by DBTable.TranslateToTable with names, type name,
''' quoting, nullability and selection flags.
''' </summary>
Public Class ColumnTable
    Public Property OldType As String
    Public Property Name As String
    Public Property NewName As String
    Public Property Type As String
    Public Property IsNullable As Boolean
    Public Property DefaultValue As String
    Public Property NeedQuote As Boolean
    Public Property NeedQuoteUserSetting As Boolean
    Public Property IsAutoincrement As Boolean
    Public Property IsSelected As Boolean

End Class
