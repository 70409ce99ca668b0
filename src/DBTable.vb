' Turns the columns of a DataTable into ColumnTable descriptions whose Type holds a column type
' name for the database picked by DBTarget. The DataTable is created empty in the constructor and
' is reachable only through Datatable, so callers add its columns through that reference, set
' DBTarget, then call TranslateToTable. That method walks the columns in order and fills one
' ColumnTable for each with its names, quoting flags and mapped type. It then appends the
' ColumnTable to the ClsCLm returned by Columns.
Imports System.Data

Public Class DBTable

    ''' <summary>
    ''' Created once in the constructor and never replaced, so the object handed out by Columns
    ''' stays the one TranslateToTable appends to.
    ''' </summary>
    Private P_Columns As ClsCLm
    Private P_Name As String
    ''' <summary>
    ''' Matched against Postgres, MySQL, Firebird, Access, Excel and SQLServer in TranslateToTable;
    ''' any other value, including Nothing, leaves each ColumnTable's Type unset.
    ''' </summary>
    Private _DBTarget As String
    ''' <summary>
    ''' Source of the columns to translate; its column order becomes the order of the ColumnTable
    ''' list.
    ''' </summary>
    Private _dt As DataTable
    Private _SysTMap As Hashtable
    Private _QryString As String
    Private _IsQuery As Boolean
    Private _IsSelect As Boolean
    ''' <summary>
    ''' Creates every collection up front, so Columns, Datatable and Constraints are never Nothing.
    ''' </summary>
    Public Sub New()
        P_Columns = New ClsCLm()
        _dt = New DataTable
        _SysTMap = New Hashtable
        _Constraints = New ArrayList()
    End Sub

    Private _Constraints As ArrayList
    Property IsSelected As Boolean
        Get
            Return _IsSelect
        End Get
        Set(value As Boolean)
            _IsSelect = value
        End Set
    End Property
    Public Property IsQuery() As Boolean
        Get
            Return _IsQuery
        End Get
        Set(ByVal Value As Boolean)
            _IsQuery = Value
        End Set

    End Property
    Public Property QueryString() As String
        Get
            Return _QryString
        End Get
        Set(ByVal Value As String)
            _QryString = Value
        End Set

    End Property

    ''' <summary>
    ''' Always the list made in the constructor; ReadOnly stops replacing it, not adding to it, so
    ''' callers fill it in place.
    ''' </summary>
    Public ReadOnly Property Constraints As ArrayList
        Get
            Return _Constraints
        End Get
    End Property


    Public Property Name() As String
        Get
            Return P_Name
        End Get
        Set(ByVal Value As String)
            P_Name = Value
        End Set

    End Property
    Public Property DBTarget() As String
        Get
            Return _DBTarget
        End Get
        Set(ByVal Value As String)
            _DBTarget = Value
        End Set

    End Property

    ''' <summary>
    ''' Typed as Object, so callers cast it to DataTable; it hands out the same instance
    ''' TranslateToTable reads, so columns added through it are the ones translated.
    ''' </summary>
    Public ReadOnly Property Datatable() As Object
        Get
            Return _dt
        End Get
    End Property
    Public ReadOnly Property Columns() As ClsCLm
        Get
            Return P_Columns
        End Get
    End Property

    ''' <summary>
    ''' Appends one ColumnTable per DataTable column without clearing Columns first; a second call
    ''' adds the same names again, and ClsCLm.Add then throws because its name map rejects
    ''' duplicates. A DataTable with no columns adds nothing.
    ''' </summary>
    Public Sub TranslateToTable()

        Dim NewClm As ColumnTable
        Dim i As Integer
        ' Visits columns by ordinal from 0 to Count - 1, so the output order follows the
        ' DataTable.
        For i = 0 To _dt.Columns.Count - 1
            NewClm = New ColumnTable
            ' Name and NewName start equal; NewName can be changed later, while Name keeps the
            ' DataTable's column name, which is also the ClsCLm lookup key.
            NewClm.Name = _dt.Columns(i).ColumnName
            NewClm.NewName = _dt.Columns(i).ColumnName
            ' Every column starts nullable and selected, whatever the DataColumn's settings.
            NewClm.IsNullable = True
            NewClm.IsSelected = True

            ' Decides quoting from the .NET type alone. Text, date, time, char and Guid columns
            ' get both flags True. Other types set NeedQuoteUserSetting False and leave NeedQuote
            ' at its default False, so a Double column ends with both False. Only the SQLServer
            ' Boolean branch below raises them for a non-text type.
            Select Case _dt.Columns(i).DataType
                Case Type.GetType("System.String"), Type.GetType("System.TimeSpan"), Type.GetType("System.DateTime"), Type.GetType("System.Char"), Type.GetType("System.Guid")
                    NewClm.NeedQuote = True
                    NewClm.NeedQuoteUserSetting = True
            Case Else
                NewClm.NeedQuoteUserSetting = False
            End Select
            ' Each target has its own table from DataType to type name; a DataType listed in none
            ' of its cases, such as Byte(), leaves Type as Nothing, yet the column is still added
            ' at the end of the loop.
            Select Case _DBTarget

                Case "Postgres"

                    ' Postgres example: Int32 gives integer, Guid gives UUID, String gives text
                    ' whatever MaxLength says; unsigned types use the signed name of the same
                    ' width.
                    Select Case _dt.Columns(i).DataType
                        Case Type.GetType("System.Boolean")
                            NewClm.Type = "boolean"
                        Case Type.GetType("System.Byte")
                            NewClm.Type = "char"
                        Case Type.GetType("System.Char")
                            NewClm.Type = "char"
                        ' MySqlDateTime shares the DateTime case here and in the MySQL, Firebird
                        ' and Access/Excel tables, but not in the SQLServer table.
                        Case Type.GetType("System.DateTime"), Type.GetType("MySql.Data.Types.MySqlDateTime")
                            NewClm.Type = "Timestamp"
                        Case Type.GetType("System.Decimal")
                            NewClm.Type = "Decimal"
                        Case Type.GetType("System.Double")
                            NewClm.Type = "DOUBLE PRECISION"
                        Case Type.GetType("System.Guid")
                            NewClm.Type = "UUID"
                        Case Type.GetType("System.Int16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Int32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.Int64")
                            NewClm.Type = "bigint"
                        Case Type.GetType("System.SByte")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Single")
                            NewClm.Type = "real"
                        Case Type.GetType("System.String")
                            NewClm.Type = "text"
                        Case Type.GetType("System.TimeSpan")
                            NewClm.Type = "timestamp"
                        Case Type.GetType("System.UInt16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.UInt32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.UInt64")
                            NewClm.Type = "bigint"
                    End Select
                Case "MySQL"

                    ' Same as the Postgres table except Guid, which becomes BINARY(16).
                    Select Case _dt.Columns(i).DataType
                        Case Type.GetType("System.Boolean")
                            NewClm.Type = "boolean"
                        Case Type.GetType("System.Byte")
                            NewClm.Type = "char"
                        Case Type.GetType("System.Char")
                            NewClm.Type = "char"
                        Case Type.GetType("System.DateTime"), Type.GetType("MySql.Data.Types.MySqlDateTime")
                            NewClm.Type = "Timestamp"
                        Case Type.GetType("System.Decimal")
                            NewClm.Type = "Decimal"
                        Case Type.GetType("System.Double")
                            NewClm.Type = "DOUBLE PRECISION"
                        Case Type.GetType("System.Guid")
                            NewClm.Type = "BINARY(16)"
                        Case Type.GetType("System.Int16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Int32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.Int64")
                            NewClm.Type = "bigint"
                        Case Type.GetType("System.SByte")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Single")
                            NewClm.Type = "real"
                        Case Type.GetType("System.String")
                            NewClm.Type = "text"
                        Case Type.GetType("System.TimeSpan")
                            NewClm.Type = "timestamp"
                        Case Type.GetType("System.UInt16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.UInt32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.UInt64")
                            NewClm.Type = "bigint"
                    End Select

                Case "Firebird"


                    ' Differs from the Postgres table for Boolean (bool), Guid and String.
                    Select Case _dt.Columns(i).DataType
                        Case Type.GetType("System.Boolean")
                            NewClm.Type = "bool"
                        Case Type.GetType("System.Byte")
                            NewClm.Type = "char"
                        Case Type.GetType("System.Char")
                            NewClm.Type = "char"
                        Case Type.GetType("System.DateTime"), Type.GetType("MySql.Data.Types.MySqlDateTime")
                            NewClm.Type = "Timestamp"
                        Case Type.GetType("System.Decimal")
                            NewClm.Type = "Decimal"
                        Case Type.GetType("System.Double")
                            NewClm.Type = "DOUBLE PRECISION"
                        Case Type.GetType("System.Guid")
                            NewClm.Type = "char(38)"
                        Case Type.GetType("System.Int16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Int32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.Int64")
                            NewClm.Type = "bigint"
                        Case Type.GetType("System.SByte")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Single")
                            NewClm.Type = "real"
                        Case Type.GetType("System.String")

                            ' DataColumn.MaxLength is -1 unless set, so only columns with a set
                            ' limit get VARCHAR; MaxLength 50 yields VARCHAR(50) with a trailing
                            ' space, while an unlimited column becomes a text BLOB.
                            If _dt.Columns(i).MaxLength > 0 Then
                                NewClm.Type = "VARCHAR(" & _dt.Columns(i).MaxLength & ") "
                            Else
                                NewClm.Type = "BLOB sub_type 1 segment size 80"
                            End If

                        Case Type.GetType("System.TimeSpan")
                            NewClm.Type = "timestamp"
                        Case Type.GetType("System.UInt16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.UInt32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.UInt64")
                            NewClm.Type = "bigint"
                    End Select
                Case "Access", "Excel"

                    ' Access and Excel share one table of Access type names, in which Decimal maps
                    ' to Double, Int64 to Long and Guid to ReplicationID.
                    Select Case _dt.Columns(i).DataType
                        Case Type.GetType("System.Boolean")
                            NewClm.Type = "YesNo"
                        Case Type.GetType("System.Byte")
                            NewClm.Type = "Text"
                        Case Type.GetType("System.Char")
                            NewClm.Type = "Text"
                        Case Type.GetType("System.DateTime"), Type.GetType("MySql.Data.Types.MySqlDateTime")
                            NewClm.Type = "DateTime"
                        Case Type.GetType("System.Decimal")
                            NewClm.Type = "Double"
                        Case Type.GetType("System.Double")
                            NewClm.Type = "DOUBLE"
                        Case Type.GetType("System.Guid")
                            NewClm.Type = "ReplicationID"
                        Case Type.GetType("System.Int16")
                            NewClm.Type = "Integer"
                        Case Type.GetType("System.Int32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.Int64")
                            NewClm.Type = "Long"
                        Case Type.GetType("System.SByte")
                            NewClm.Type = "Integer"
                        Case Type.GetType("System.Single")
                            NewClm.Type = "Single"
                        Case Type.GetType("System.String")
                            NewClm.Type = "Memo"
                        Case Type.GetType("System.TimeSpan")
                            NewClm.Type = "DateTime"
                        Case Type.GetType("System.UInt16")
                            NewClm.Type = "Integer"
                        Case Type.GetType("System.UInt32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.UInt64")
                            NewClm.Type = "long"
                    End Select
                Case "SQLServer"
                    ' This table has no MySqlDateTime case, so such a column keeps Type unset
                    ' here.
                    Select Case _dt.Columns(i).DataType
                        ' Boolean is the one non-text type this branch marks for quoting,
                        ' overriding the False set by the Case Else above.
                        Case Type.GetType("System.Boolean")
                            NewClm.Type = "bit"
                            NewClm.NeedQuote = True
                            NewClm.NeedQuoteUserSetting = True
                        Case Type.GetType("System.Byte")
                            NewClm.Type = "char"
                        Case Type.GetType("System.Char")
                            NewClm.Type = "char"
                        Case Type.GetType("System.DateTime")
                            NewClm.Type = "Datetime"
                        Case Type.GetType("System.Decimal")
                            NewClm.Type = "Decimal"
                        Case Type.GetType("System.Double")
                            NewClm.Type = "Float"
                        Case Type.GetType("System.Guid")
                            NewClm.Type = "uniqueidentifier"
                        Case Type.GetType("System.Int16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Int32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.Int64")
                            NewClm.Type = "bigint"
                        Case Type.GetType("System.SByte")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.Single")
                            NewClm.Type = "real"
                        Case Type.GetType("System.String")
                            ' Same MaxLength rule as Firebird, with text instead of a BLOB for
                            ' unlimited columns; MaxLength 20 gives VARCHAR(20) plus a trailing
                            ' space.
                            If _dt.Columns(i).MaxLength > 0 Then
                                NewClm.Type = "VARCHAR(" & _dt.Columns(i).MaxLength & ") "
                            Else
                                NewClm.Type = "text"

                            End If
                        Case Type.GetType("System.TimeSpan")
                            NewClm.Type = "datetime"
                        Case Type.GetType("System.UInt16")
                            NewClm.Type = "smallint"
                        Case Type.GetType("System.UInt32")
                            NewClm.Type = "integer"
                        Case Type.GetType("System.UInt64")
                            NewClm.Type = "bigint"
                    End Select
            End Select
            ' Goes through the Columns property into P_Columns, so a list index matches the
            ' DataTable ordinal only if Columns was empty before the call; names that differ only
            ' in case collide in ClsCLm and throw.
            Columns.Add(NewClm)
        Next
    End Sub

End Class
