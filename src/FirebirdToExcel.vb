' Reads a Firebird database's user relations and their column metadata into a sorted list, lets
' callers select relations, columns and extra named queries, and exports the selected data.
' Construction opens or takes a connection, builds the keyword and character lookups that
' QuoteName needs, then loads relation names and their columns. That order matters because column
' loading already quotes names. Export turns each selected entry into a SELECT, fills one
' DataTable per entry into a DataSet and passes it to ExcelFiller.ExportTo with ExcelPath. A
' second path, built around the shared _Txt buffer, writes SQL script text: DROP and CREATE
' statements, column and key definitions, and multi-row INSERTs with values formatted by column
' type.
Imports System.Text
Imports System.Globalization
Imports System.Threading

Public Class FirebirdToExcel
    Inherits XToY

    ''' <summary>
    ''' Connection used by every query and GetSchema call; the first constructor opens it, the
    ''' second takes it as given.
    ''' </summary>
    Private cn As FirebirdSql.Data.FirebirdClient.FbConnection


    ''' <summary>
    ''' Script buffer that CreateTables, CreateColumns, CreateConstraints, DataPump and
    ''' PrepareDataString append to in turn; Export replaces it with an empty builder at the start
    ''' of each run.
    ''' </summary>
    Private _Txt As New StringBuilder("")
    Private _ForeignsTxt As New StringBuilder("")
    Private _UseQuotes As Boolean

    Private _CurrentDb As String = "postgres"
    Private _CurrentSchema As String = "public"

    Private _Schemas, _Databases, _Serials As ArrayList


    ''' <summary>
    ''' Read by CreateTables: P_Definition gates the DROP/CREATE text and P_Data gates the INSERT
    ''' text; both start on.
    ''' </summary>
    Private P_Definition As Boolean = True
    Private P_Data As Boolean = True

    ''' <summary>
    ''' Relation and query entries keyed by name; because the list is sorted, it fixes the order in
    ''' which Export visits them. LoadTables rebuilds it from scratch.
    ''' </summary>
    Private h_Tables As Generic.SortedList(Of String, DBTable)




    ''' <summary>
    ''' Reads or sets the selection flag of one entry by key; an unknown name makes the SortedList
    ''' indexer throw KeyNotFoundException. Shadows hides any base member of the same name, so
    ''' callers typed as XToY do not reach this one.
    ''' </summary>
    Shadows Property SetTables(ByVal Name As String) As Boolean
        Get
            Return h_Tables(Name).IsSelected
        End Get
        Set(ByVal value As Boolean)
            h_Tables(Name).IsSelected = value
        End Set
    End Property

    ''' <summary>
    ''' When set, QuoteName wraps every name in double quotes, even names it would otherwise
    ''' lowercase and leave bare.
    ''' </summary>
    Public Property UseQuotes() As Boolean
        Get
            Return _UseQuotes
        End Get
        Set(ByVal value As Boolean)
            _UseQuotes = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list itself, so selection changes made through it are what Export uses.
    ''' </summary>
    Shadows ReadOnly Property Tables As Generic.SortedList(Of String, DBTable)

        Get
            Return h_Tables
        End Get
    End Property

    Public Property Definition() As Boolean
        Get
            Return P_Definition
        End Get
        Set(ByVal value As Boolean)
            P_Definition = value
        End Set
    End Property

    Public Property Data() As Boolean
        Get
            Return P_Data
        End Get
        Set(ByVal value As Boolean)
            P_Data = value
        End Set
    End Property


    ''' <summary>
    ''' Builds the connection string from the parts, opens the connection, then loads metadata; the
    ''' port is applied only when IsNumeric accepts it, otherwise the builder's default port stays.
    ''' </summary>
    Sub New(ByVal dbpath As String, ByVal user As String, ByVal password As String, ByVal port As String, ByVal Db As String)

        Dim b As New FirebirdSql.Data.FirebirdClient.FbConnectionStringBuilder
        b.DataSource = dbpath
        b.UserID = user
        b.Database = Db
        b.Password = password
        If IsNumeric(port) Then
            b.Port = port
        End If
        cn = New FirebirdSql.Data.FirebirdClient.FbConnection(b.ConnectionString)
        cn.Open()

        ' Replaces the initial _CurrentDb value with the database reported by the connection.
        Database = cn.Database

        ' Must run before LoadTables, because LoadColumns calls QuoteName, which reads h_Reserv,
        ' h_First and h_Other.
        initReservFirebird()
        LoadTables()

    End Sub

    ''' <summary>
    ''' Uses the given connection without opening it; LoadColumns calls cn.GetSchema, which needs it
    ''' already open.
    ''' </summary>
    Sub New(ByVal cni As FirebirdSql.Data.FirebirdClient.FbConnection)

        cn = cni

        Database = cn.Database

        initReservFirebird()
        LoadTables()

    End Sub

#Region "Database"

    ''' <summary>
    ''' Read only by Export, which passes it to ExcelFiller.ExportTo.
    ''' </summary>
    Private xlsPath As String

    ''' <summary>
    ''' Ruta donde se crea el archivo de Excel
    ''' </summary>
    Public Property ExcelPath As String
        Get
            Return xlsPath
        End Get
        Set(ByVal value As String)
            xlsPath = value
        End Set
    End Property

    ''' <summary>
    ''' Carga las tablas y columnas 
    ''' </summary>
    Private Sub LoadTables()

        ' RDB$SYSTEM_FLAG=0 keeps only user-defined relations, which in Firebird include views as
        ' well as tables.
        Dim da = New FirebirdSql.Data.FirebirdClient.FbDataAdapter(" SELECT RDB$RELATION_NAME FROM RDB$RELATIONS  WHERE RDB$SYSTEM_FLAG=0", cn)
        Dim tbl As New DataTable
        da.Fill(tbl)
        h_Tables = New Generic.SortedList(Of String, DBTable)
        For Each dr As DataRow In tbl.Rows
            ' Relation names come back space-padded, so they are trimmed before becoming keys; the
            ' trimmed name is also what LoadColumns passes to GetSchema.
            Dim tbid As String = CStr(dr(0)).Trim
            Dim tb As New DBTable
            tb.Name = tbid
            tb.DBTarget = "Excel"
            ' Every relation starts selected, so Export takes all of them until callers deselect
            ' some.
            tb.IsSelected = True
            h_Tables.Add(tbid, tb)
        Next
        ' Columns are loaded only after the whole list is built, since LoadColumns walks h_Tables.
        LoadColumns()
    End Sub

    Private Sub LoadSchemas()
        ' Assigning through the property runs its setter, which reloads h_Tables.
        Schema = ""
    End Sub


    ''' <summary>Recupera o establece el esquema enq ue se trabaja</summary>
    ''' <value>El esquema</value>
    ''' <returns>El esquema</returns>
    Public Property Schema() As String
        Get
            Return _CurrentSchema
        End Get
        Set(ByVal Value As String)
            _CurrentSchema = Value
            ' Reloading rebuilds h_Tables, so queries added with AddQueries and any table or
            ' column selection are lost.
            LoadTables()
        End Set
    End Property

    ''' <summary>
    ''' Recupera o establece la base de datos en que se trabaja 
    ''' </summary>
    Public Property Database() As String
        Get
            Return _CurrentDb
        End Get
        Set(ByVal value As String)
            _CurrentDb = value
        End Set
    End Property

    ''' <summary>
    ''' Lista de bases de datos para conetarse o pasar (si el motor soporta manejar varias bases de datos).
    ''' </summary>
    ''' <value>Lista de bases de datos</value>
    ''' <returns>Lista de bases de datos</returns>
    Public ReadOnly Property Databases() As ArrayList
        Get
            Return _Databases
        End Get
    End Property

#End Region


    Public Function [Export]() As String
        ' Both buffers are reset so that nothing from an earlier run carries over.
        _Txt = New StringBuilder("")
        _ForeignsTxt = New StringBuilder("")

        Dim Ds As New DataSet
        ' Locale follows the thread culture at call time; DataPump switches that culture to en-US,
        ' so the value depends on what ran earlier on this thread.
        Ds.Locale = Thread.CurrentThread.CurrentCulture

        ' Tables are visited in key order, since h_Tables is sorted by name.
        For Each Pair As Generic.KeyValuePair(Of String, DBTable) In h_Tables
            Dim sql As New StringBuilder("")
            Dim t As DBTable = Pair.Value
            ' Unselected entries produce no DataTable at all.
            If t.IsSelected Then
                ' Query entries rerun their stored text as is; relation entries get a SELECT built
                ' from their selected columns.
                If t.IsQuery Then
                    sql.Append(t.QueryString)
                Else
                    sql.Append("SELECT ")
                    Dim cont As Boolean = False
                    For i As Integer = 0 To t.Columns.Count - 1
                        If t.Columns(i).IsSelected Then
                            ' cont puts the comma before every column but the first, and it also
                            ' records whether any column was selected.
                            If cont Then
                                sql.Append(", ")
                            Else
                                cont = True
                            End If
                            ' Example: a selected column ORDER is reserved, so both QuoteName and
                            ' its stored NewName give "ORDER", producing "ORDER" AS "ORDER".
                            sql.Append(QuoteName(t.Columns(i).Name))
                            sql.Append(" AS ")
                            sql.Append(t.Columns(i).NewName)
                        End If
                    Next
                    ' A relation that is selected but has no selected column stops the whole
                    ' export with this exception before ExcelFiller runs.
                    If Not cont Then Throw New System.Data.InvalidConstraintException("No fields selected in Table " & t.Name)
                    sql.Append(" FROM ")
                    sql.Append(QuoteName(t.Name))
                End If
                Dim dt As New DataTable
                dt.Locale = Thread.CurrentThread.CurrentCulture
                Dim da As New FirebirdSql.Data.FirebirdClient.FbDataAdapter(sql.ToString, cn)
                da.Fill(dt)
                da.Dispose()
                ' The DataTable is named by the h_Tables key, not by the quoted name used in the
                ' SQL.
                dt.TableName = Pair.Key
                Ds.Tables.Add(dt)
            End If
            t = Nothing
        Next
        Dim exp As New ExcelFiller
        ' Everything is collected first; ExcelFiller receives the full DataSet once, together with
        ' ExcelPath.
        exp.ExportTo(Ds, ExcelPath)

        ' Always returns an empty string; query failures surface as exceptions instead.
        Return ""
    End Function

    Private Sub LoadColumns()

        For Each kvp As Generic.KeyValuePair(Of String, DBTable) In h_Tables
            ' The restrictions are catalog, schema, table and column; only the table name is
            ' given, so the rows are that relation's columns.
            Dim Dt As DataTable = cn.GetSchema("Columns", New String() {Nothing, Nothing, kvp.Key, Nothing})

            _Serials = New ArrayList
            For Each r As DataRow In Dt.Rows
                Dim c As New ColumnTable
                c.IsSelected = True
                c.Name = r("Column_Name")
                ' NewName is fixed here by the quoting rules in force at load time; later changes
                ' to UseQuotes do not update it.
                c.NewName = QuoteName(r("Column_Name"))
                c.OldType = r("COLUMN_DATA_TYPE")
                ' Example: a numeric column with precision 10 and scale 2 gets " NUMERIC" from
                ' TypeAsString and then "(10,2)" here, giving " NUMERIC(10,2)"; scale 0 gives "
                ' NUMERIC(10)", and precision 0 leaves just " NUMERIC".
                c.Type = TypeAsString(r("COLUMN_DATA_TYPE"), r("COLUMN_SIZE"))
                If r("COLUMN_DATA_TYPE") = "numeric" Or r("COLUMN_DATA_TYPE") = "decimal" Then
                    If r("numeric_precision") > 0 Then
                        c.Type &= "(" & r("numeric_precision")
                        If r("numeric_scale") > 0 Then
                            c.Type &= "," & r("numeric_scale")
                        End If
                        c.Type &= ")"
                    End If
                End If
                c.IsNullable = r("IS_NULLABLE")
                ' DefaultValue stays unset when the column has no default.
                If Not TypeOf (r("COLUMN_DEFAULT")) Is DBNull Then
                    c.DefaultValue = r("COLUMN_DEFAULT")
                End If
               
                kvp.Value.Columns.Add(c)
            Next

        Next

    End Sub


    ''' <summary>
    ''' Writes the script for one table: the definition first when Definition is on, then the data
    ''' when Data is on; with both off, nothing is appended.
    ''' </summary>
    Private Sub CreateTables(ByVal Table As String)
        Dim id_table As String = QuoteName(Table)
       
        If Definition Then

            _Txt.Append("DROP TABLE IF EXISTS ")
            _Txt.Append(id_table)
            _Txt.Append(";")
            _Txt.Append(vbCrLf)


            _Txt.Append("CREATE TABLE IF NOT EXISTS ")
            _Txt.Append(id_table)
            _Txt.Append(" (")
            ' Columns must come before constraints, because CreateConstraints starts each clause
            ' with a comma that separates it from the preceding column list.
            CreateColumns(Table)
            CreateConstraints(Table)
            _Txt.Append(vbCrLf)

            _Txt.Append("); ")
            _Txt.Append(vbCrLf)
            _Txt.Append(vbCrLf)

        End If

        If Data Then
            ' _Serials is emptied per table, so the statements that follow DataPump cover only
            ' names collected for this table.
            _Serials = New ArrayList
            DataPump(Table)
            _Txt.Append(vbCrLf)
            For zz As Integer = 0 To _Serials.Count - 1
                _Txt.Append("CALL SET_AUTO_INCREMENT_261080('")
                _Txt.Append(_Serials(zz))
                _Txt.Append("','")
                _Txt.Append(Table)
                _Txt.Append("');")
            Next
        End If


    End Sub

    Private Sub CreateColumns(ByVal idTable As String)
        Dim q As String
        ' Repeats the GetSchema column query of LoadColumns, so the definition follows the
        ' database metadata and not the in-memory column selection; unselected columns are still
        ' written.
        Dim Dt As DataTable = cn.GetSchema("Columns", New String() {Nothing, Nothing, idTable, Nothing})
            Dim diff As Boolean = False

            _Serials = New ArrayList
        For Each r As DataRow In Dt.Rows

                ' diff skips the comma before the first column and adds one before every later
                ' column.
                If diff Then _Txt.Append(",")
                diff = True
                _Txt.Append(vbCrLf)
                q = QuoteName(r("Column_Name"))
            _Txt.Append(q)
            ' Each definition is the name followed directly by the type text, which starts with a
            ' space, as in the name followed by " VARCHAR(40) ".
            _Txt.Append(TypeAsString(r("COLUMN_DATA_TYPE"), r("COLUMN_SIZE")))
            If r("COLUMN_DATA_TYPE") = "numeric" Or r("COLUMN_DATA_TYPE") = "decimal" Then
                If r("numeric_precision") > 0 Then
                    _Txt.Append("(")
                    _Txt.Append(r("numeric_precision"))
                    If r("numeric_scale") > 0 Then
                        _Txt.Append(",")
                        _Txt.Append(r("numeric_scale"))
                    End If
                    _Txt.Append(")")
                End If
            End If

            ' IS_NULLABLE is read as a Boolean; a false value adds NOT NULL, and any default text
            ' is appended as it came from the metadata.
            If Not r("IS_NULLABLE") Then _Txt.Append(" NOT NULL ")
            If Not TypeOf (r("COLUMN_DEFAULT")) Is DBNull Then
                _Txt.Append(r("COLUMN_DEFAULT"))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Pasar tipos
    ''' </summary>
    Private Function TypeAsString(ByVal InternalId As String, ByVal len As Integer) As String


        ' Matching is on the upper-cased name, so "varchar" and "VARCHAR" hit the same case. Every
        ' listed result except NUMERIC ends with a space; NUMERIC does not, so callers can append
        ' a precision such as "(10,2)" directly.
        Select Case InternalId.ToUpper
            'Enteros
            Case "SMALLINT"

                Return " SMALLINT "
            Case "BLOB"

                Return " BLOB "

            Case "BLOB SUB_TYPE 1"

                Return " TEXT "
            ' CHAR is written as VARCHAR too. Example: CHAR of size 10 gives " VARCHAR(10) "; a
            ' size of 0 or less gives " TEXT ".
            Case "VARCHAR", "CHAR"

                If len > 0 Then
                    Return " VARCHAR(" & len & ") "
                Else
                    Return " TEXT "
                End If

                'INTEGER
            Case "INTEGER"
                            Return " INT "
            Case "DECIMAL"
                Return " DECIMAL "
            Case "NUMERIC"
                Return " NUMERIC"
            Case "BIGINT"
                Return " BIGINT "


                'Floating point
            Case "FLOAT"
                Return " FLOAT "
            Case "DOUBLE PRECISION"
                Return " DOUBLE "

                'ALL TIMES
            Case "TIMESTAMP"
                Return " TIMESTAMP "

            Case "TIME"
                Return " TIME "

            Case "DATE"
                Return " DATE "

            ' Unlisted types pass through in their original case, with only a trailing space
            ' added.
            Case Else
                    Return "" & InternalId & " "

        End Select

    End Function


    ''' <summary>
    ''' Constraint
    ''' </summary>
    Private Sub CreateConstraints(ByVal idTable As String)
        Dim diff As Boolean
        Dim ct As String

        ' Rows are grouped by PK_NAME: consecutive rows with the same name become one clause, so
        ' the columns of one key must be adjacent in the GetSchema result.
        Dim Dt As DataTable = cn.GetSchema("PrimaryKeys", New String() {Nothing, Nothing, idTable})
        Dim x As Integer = 0
        'PrimaryKeys

        While x < Dt.Rows.Count
            ' Every clause, primary or unique, opens with a comma because it follows the column
            ' definitions inside the same CREATE TABLE parentheses.
            _Txt.Append(",")
            _Txt.Append(vbCrLf)
            ct = Dt.Rows(x)("PK_NAME")
            _Txt.Append(" PRIMARY KEY(")
            diff = False
            ' Example: rows (PK1, A) and (PK1, B) write both quoted names separated by a comma,
            ' move x past both and stop when x reaches the row count, giving one PRIMARY KEY
            ' clause; a row with another name would start a new clause on the next outer pass.
            Do While True
                If diff Then
                    _Txt.Append(",")
                Else
                    diff = True
                End If
                _Txt.Append(QuoteName(Dt.Rows(x)("COLUMN_NAME")))
                x += 1
                If x >= Dt.Rows.Count OrElse Dt.Rows(x)("PK_NAME") <> ct Then Exit Do
            Loop


            If x < Dt.Rows.Count Then
                ct = Dt.Rows(x)("PK_NAME")
            End If
            _Txt.Append(")")
        End While

        'UniqueKeys
        Dt = cn.GetSchema("UniqueKeys", New String() {Nothing, Nothing, idTable})
        ' Unique keys follow the same grouping, keyed by UK_NAME, each group yielding one UNIQUE
        ' clause.
        x = 0
        While x < Dt.Rows.Count
            _Txt.Append(",")
            _Txt.Append(vbCrLf)
            ct = Dt.Rows(x)("UK_NAME")
            _Txt.Append(" UNIQUE(")
            diff = False
            Do While True
                If diff Then
                    _Txt.Append(",")
                Else
                    diff = True
                End If
                _Txt.Append(QuoteName(Dt.Rows(x)("COLUMN_NAME")))
                x += 1
                If x >= Dt.Rows.Count OrElse Dt.Rows(x)("UK_NAME") <> ct Then Exit Do
            Loop

            If x < Dt.Rows.Count Then
                ct = Dt.Rows(x)("UK_NAME")
            End If
            _Txt.Append(")")
        End While

    End Sub
    ''' <summary>
    '''  Pasa datos
    ''' </summary>
    Private Sub DataPump(ByVal idTable As String)

        Dim cmd As FirebirdSql.Data.FirebirdClient.FbCommand
        Dim qt As String
        Dim br As Globalization.CultureInfo
        ' Column types are collected in GetSchema order and matched to reader fields by position,
        ' so SELECT * must return fields in that same order.
        Dim dtcol As DataTable = cn.GetSchema("Columns", New String() {Nothing, Nothing, idTable, Nothing})
        Dim dt As New ArrayList
        For Each rw As DataRow In dtcol.Rows
            dt.Add(rw("COLUMN_DATA_TYPE"))
        Next
        ' The first attempt uses the raw name; if the reader fails for any reason, the name is
        ' retried in double quotes with embedded quotes doubled, which lets mixed-case or special
        ' names resolve.
        cmd = New FirebirdSql.Data.FirebirdClient.FbCommand("Select * from " & idTable, cn)
        Dim i As Integer
        Dim c As Integer
        Dim dr As FirebirdSql.Data.FirebirdClient.FbDataReader
        Try
            dr = cmd.ExecuteReader()
        Catch
            cmd.CommandText = "Select * from """ & Replace(idTable, """", """""") & """"
            dr = cmd.ExecuteReader()
        End Try

        qt = QuoteName(idTable)
        br = New Globalization.CultureInfo("en-US")
        ' Switching the thread to en-US makes numbers and dates formatted by PrepareDataString use
        ' that culture; the change stays in effect after the method returns.
        Thread.CurrentThread.CurrentCulture = br
        ' A table with no rows writes nothing, not even an empty INSERT.
        If Not dr.Read Then
            dr.Close()
            Return
        End If
        i = 0
        c = 0
        Do
            ' c marks whether the INSERT header has been written: the first row opens it and each
            ' later row is joined by a comma, giving one statement for the whole table. Example:
            ' two rows give INSERT INTO t VALUES, then (1,'a'), then ,(2,'b') and a final
            ' semicolon.
            If c = 0 Then
                _Txt.Append("INSERT INTO ")
                _Txt.Append(qt)
                _Txt.Append(" VALUES ")
                _Txt.Append(vbCrLf)
                c += 1
            Else
                _Txt.Append(",")
                _Txt.Append(vbCrLf)
            End If
            _Txt.Append("(")
            For i = 0 To dr.FieldCount - 1
                ' Database nulls are written as NULL without consulting the column type.
                If TypeOf (dr(i)) Is DBNull Then
                    _Txt.Append("NULL")
                Else
                    PrepareDataString(dr(i), dt(i))
                End If
                If i < dr.FieldCount - 1 Then
                    _Txt.Append(",")
                End If
            Next
            _Txt.Append(") ")
        Loop While dr.Read

        _Txt.Append(";")

        _Txt.Append(vbCrLf)

        dr.Close()


    End Sub

    Private Sub PrepareDataString(ByVal value As Object, ByVal dataType As String)
        Dim i As Integer
        ' The branch is chosen by the type name as GetSchema reported it, so its spelling decides
        ' how the value is formatted; unmatched names fall to Case Else.
        Select Case dataType
            Case "null"
                _Txt.Append(" NULL")
            Case "bool", "_bool", "bit"
                Select Case value.ToString
                    ' The value's text is compared against the listed spellings for true, giving 1
                    ' on a match and 0 otherwise.
                    Case "t", "true", "y", "yes", "1"
                        _Txt.Append(1)
                    Case Else
                        _Txt.Append(0)
                End Select
            Case "BLOB", "BLOB sub_type 2"

                ' Binary content is written as Base64 inside FROM_BASE64(...) so the bytes survive
                ' as plain text in the script.
                _Txt.Append("FROM_BASE64('")
                _Txt.Append(Convert.ToBase64String(value.Value))
                _Txt.Append("')")

            Case "varchar", "char", "blob sub_type 1"
                _Txt.Append("'")
                ' Text is trimmed and each single quote doubled; for example, O'Brien becomes
                ' 'O''Brien'.
                Dim st As String = Trim(value)
                For i = 0 To st.Length - 1
                    _Txt.Append(st(i))
                    If st(i) = "'" Then
                        _Txt.Append("'")
                    End If
                Next
                _Txt.Append("'")
            Case "INTEGER", "bigint", "smallint"

                _Txt.Append(value.ToString.Replace("(", "").Replace(")", ""))
            Case "float", "DOUBLE PRECISION", "Decimal", "NUMERIC"
                ' A comma decimal separator becomes a dot and any parentheses are removed, so 12,5
                ' becomes 12.5.
                _Txt.Append(value.ToString.Replace(",", ".").Replace("(", "").Replace(")", ""))
            Case "text", "_text", "_bpchar", "_varchar", "bpchar", "varchar"
                _Txt.Append("'")
                Dim st As String = Trim(value)
                For i = 0 To st.Length - 1
                    _Txt.Append(st(i))
                    If st(i) = "'" Then
                        _Txt.Append("'")
                    End If
                Next
                _Txt.Append("'")
            Case "timestamp"

                ' Dates are written as day-month-year text paired with a matching STR_TO_DATE
                ' pattern, so the receiving side parses them by that pattern rather than by its
                ' own locale.
                _Txt.Append(" STR_TO_DATE('")
                _Txt.Append(CDate(value).ToString("dd-MM-yyy HH:mm:ss"))
                _Txt.Append("','%d-%m-%Y %H:%i:%s')")

            Case "date", "_date"
                _Txt.Append(" STR_TO_DATE('")
                _Txt.Append(CDate(value).ToString("dd-MM-yyy"))
                _Txt.Append("','%d-%m-%Y')")
            Case "reltime", "_reltime", "time", "_time", "interval", "timetz"
                _Txt.Append(" STR_TO_DATE('")
                _Txt.Append(CDate(value).ToString("HH:mm:ss"))
                _Txt.Append("','%H:%i:%s')")

            Case "varbit", "uuid", "_uuid"
                _Txt.Append(value)
            Case Else
                ' Anything else is appended through its default text form.
                _Txt.Append(value)
        End Select
    End Sub

    Private Function QuoteName(ByVal st As String) As String
        Dim sb As New StringBuilder("")
        Dim needQuotes As Boolean = False
        ' Leading and trailing spaces, single and double quotes and Chr(36) are stripped first; a
        ' name left empty is replaced by "a" plus a random number from Rnd.
        st = st.Trim(New Char() {"'", Chr(34), " ", Chr(36)})
        If st.Length = 0 Then st = "a" & Rnd()

        For i As Integer = 0 To st.Length - 1
            sb.Append(st.Chars(i))
            ' Embedded quotes are doubled in sb, which is the form returned when the name ends up
            ' quoted.
            If st(i) = "'" Then
                sb.Append("'")
            End If

            If st.Chars(i) = Chr(34) Then
                sb.Append(Chr(34))
            End If
            ' Any character whose code is in h_Other forces quoting; once set, needQuotes stays
            ' true for the rest of the loop.
            needQuotes = h_Other.Contains(Asc(st.Chars(i))) Or needQuotes

        Next

        ' Quoting also happens for UseQuotes, for reserved words (matched ignoring case) and for
        ' names whose first character is not a letter in h_First. Example: ORDER is reserved and
        ' gives "ORDER"; 1abc starts with a digit and gives "1abc".
        If needQuotes OrElse UseQuotes OrElse h_Reserv.Contains(st) OrElse Not h_First.Contains(Left(st, 1)) Then
            sb.Insert(0, Chr(34))
            sb.Append(Chr(34))
            Return sb.ToString
        Else
            ' Bare names are returned lowercased from st, not from sb.
            Return st.ToLower
        End If
    End Function

    Public Sub AddQueries(ByVal qryName As String, ByVal qryDefinition As String)

        ' The query runs immediately to fill t.Datatable, and Export runs it again from
        ' QueryString, so it executes once here and once per export.
        Dim da As New FirebirdSql.Data.FirebirdClient.FbDataAdapter(qryDefinition, cn)
        Dim t As New DBTable
        t.Name = qryName
        t.IsQuery = True
        t.QueryString = qryDefinition
        t.DBTarget = "Excel"
        da.Fill(t.Datatable)
        t.TranslateToTable()

        For i As Integer = 0 To t.Columns.Count - 1
            t.Columns(i).NewName = QuoteName(t.Columns(i).Name)
        Next
        da.Dispose()
        ' The entry is added only after its columns get their quoted NewName; a name already in
        ' h_Tables makes SortedList.Add throw ArgumentException.
        h_Tables.Add(qryName, t)

    End Sub

    Public ReadOnly Property Schemas As ArrayList
        Get
            ' Always returns a new, empty list.
            Dim lst As New ArrayList
            Return lst
        End Get
    End Property

#Region "KEYWORDSANDASCII"
    Dim h_Reserv As Hashtable
    Dim h_First As Hashtable
    Dim h_Other As Hashtable

    ''' <summary>
    ''' Firebird's reserved words, also read by DbQuoter.
    ''' </summary>
    Friend Shared Function ReservedWords() As String()
        Dim ar() As String = { _
             "ACTION", "ACTIVE", "ADD", "ADMIN", "AFTER", _
             "ALL", "ALTER", "AND", "ANY", "AS", _
             "ASC", "ASCENDING", "AT", "AUTO", "AUTODDL", _
             "AVG", "BASED", "BASENAME", "BASE_NAME", "BEFORE", _
             "BEGIN", "BETWEEN", "BLOB", "BLOBEDIT", "BUFFER", _
             "BY", "CACHE", "CASCADE", "CAST", "CHAR", _
             "CHARACTER", "CHARACTER_LENGTH", "CHAR_LENGTH", "CHECK", "CHECK_POINT_LEN", _
             "CHECK_POINT_LENGTH", "COLLATE", "COLLATION", "COLUMN", "COMMIT", _
             "COMMITTED", "COMPILETIME", "COMPUTED", "CLOSE", "CONDITIONAL", _
             "CONNECT", "CONSTRAINT", "CONTAINING", "CONTINUE", "COUNT", _
             "CREATE", "CSTRING", "CURRENT", "CURRENT_DATE", "CURRENT_TIME", _
             "CURRENT_TIMESTAMP", "CURSOR", "DATABASE", "DATE", "DAY", _
             "DB_KEY", "DEBUG", "DEC", "DECIMAL", "DECLARE", _
             "DEFAULT", "DELETE", "DESC", "DESCENDING", "DESCRIBE", _
             "DESCRIPTOR", "DISCONNECT", "DISPLAY", "DISTINCT", "DO", _
             "DOMAIN", "DOUBLE", "DROP", "ECHO", "EDIT", _
             "ELSE", "END", "ENTRY_POINT", "ESCAPE", "EVENT", _
             "EXCEPTION", "EXECUTE", "EXISTS", "EXIT", "EXTERN", _
             "EXTERNAL", "EXTRACT", "FETCH", "FILE", "FILTER", _
             "FLOAT", "FOR", "FOREIGN", "FOUND", "FREE_IT", _
             "FROM", "FULL", "FUNCTION", "GDSCODE", "GENERATOR", _
             "GEN_ID", "GLOBAL", "GOTO", "GRANT", "GROUP", _
             "GROUP_COMMIT_WAIT", "GROUP_COMMIT_", "WAIT_TIME", "HAVING", "HELP", _
             "HOUR", "IF", "IMMEDIATE", "IN", "INACTIVE", _
             "INDEX", "INDICATOR", "INIT", "INNER", "INPUT", _
             "INPUT_TYPE", "INSERT", "INT", "INTEGER", "INTO", _
             "IS", "ISOLATION", "ISQL", "JOIN", "KEY", _
             "LC_MESSAGES", "LC_TYPE", "LEFT", "LENGTH", "LEV", _
             "LEVEL", "LIKE", "LOGFILE", "LOG_BUFFER_SIZE", "LOG_BUF_SIZE", _
             "LONG", "MANUAL", "MAX", "MAXIMUM", "MAXIMUM_SEGMENT", _
             "MAX_SEGMENT", "MERGE", "MESSAGE", "MIN", "MINIMUM", _
             "MINUTE", "MODULE_NAME", "MONTH", "NAMES", "NATIONAL", _
             "NATURAL", "NCHAR", "NO", "NOAUTO", "NOT", _
             "NULL", "NUMERIC", "NUM_LOG_BUFS", "NUM_LOG_BUFFERS", "OCTET_LENGTH", _
             "OF", "ON", "ONLY", "OPEN", "OPTION", _
             "OR", "ORDER", "OUTER", "OUTPUT", "OUTPUT_TYPE", _
             "OVERFLOW", "PAGE", "PAGELENGTH", "PAGES", "PAGE_SIZE", _
             "PARAMETER", "PASSWORD", "PLAN", "POSITION", "POST_EVENT", _
             "PRECISION", "PREPARE", "PROCEDURE", "PROTECTED", "PRIMARY", _
             "PRIVILEGES", "PUBLIC", "QUIT", "RAW_PARTITIONS", "RDB$DB_KEY", _
             "READ", "REAL", "RECORD_VERSION", "REFERENCES", "RELEASE", _
             "RESERV", "RESERVING", "RESTRICT", "RETAIN", "RETURN", _
             "RETURNING_VALUES", "RETURNS", "REVOKE", "RIGHT", "ROLE", _
             "ROLLBACK", "RUNTIME", "SCHEMA", "SECOND", "SEGMENT", _
             "SELECT", "SET", "SHADOW", "SHARED", "SHELL", _
             "SHOW", "SINGULAR", "SIZE", "SMALLINT", "SNAPSHOT", _
             "SOME", "SORT", "SQLCODE", "SQLERROR", "SQLWARNING", _
             "STABILITY", "STARTING", "STARTS", "STATEMENT", "STATIC", _
             "STATISTICS", "SUB_TYPE", "SUM", "SUSPEND", "TABLE", _
             "TERMINATOR", "THEN", "TIME", "TIMESTAMP", "TO", _
             "TRANSACTION", "TRANSLATE", "TRANSLATION", "TRIGGER", "TRIM", _
             "TYPE", "UNCOMMITTED", "UNION", "UNIQUE", "UPDATE", _
             "UPPER", "USER", "USING", "VALUE", "VALUES", _
             "VARCHAR", "VARIABLE", "VARYING", "VERSION", "VIEW", _
             "WAIT", "WEEKDAY", "WHEN", "WHENEVER", "WHERE", _
             "WHILE", "WITH", "WORK", "WRITE", "YEAR", _
             "YEARDAY"}
        Return ar
    End Function

    Private Sub initReservFirebird()
        Dim ar() As String = ReservedWords()

        ' Reserved words and first letters use a case-insensitive comparer, so lookups match
        ' regardless of case; for the same reason, a word listed twice, even in different case,
        ' would make Add throw.
        h_Reserv = New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        For Each s As String In ar
            h_Reserv.Add(s, True)
        Next

        ar = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"}


        h_First = New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        For Each s As String In ar
            h_First.Add(s, True)
        Next

        ' Keyed by Integer character codes, because QuoteName looks them up with Asc; any of these
        ' codes in a name makes QuoteName quote it.
        h_Other = New Hashtable

        Dim i As Integer() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, _
                              11, 12, 13, 14, 15, 16, 17, 18, 19, 20, _
                              21, 22, 23, 24, 25, 26, 27, 28, 29, 30, _
                              31, 32, 33, 34, 35, 37, 38, 39, 40, 41, 42, _
                              43, 44, 45, 46, 47, 58, 59, 60, 61, 62, _
                              63, 64, 91, 92, 93, 94, 96, 123, 124, 125, _
                              126, 127, 128, 129, 130, 131, 132, 133, 134, 135, _
                              136, 137, 138, 139, 140, 141, 142, 143, 144, 145, _
                              146, 147, 148, 149, 150, 151, 152, 153, 154, 155, _
                              156, 157, 158, 159, 160, 161, 162, 163, 164, 165, _
                              166, 167, 168, 169, 170, 171, 172, 173, 174, 175, _
                              176, 177, 178, 179, 180, 181, 182, 183, 184, 185, _
                              186, 187, 188, 189, 190, 191, 192, 193, 194, 195, _
                              196, 197, 198, 199, 200, 201, 202, 203, 204, 205, _
                              206, 207, 208, 209, 210, 211, 212, 213, 214, 215, _
                              216, 217, 218, 219, 220, 221, 222, 223, 224, 225, _
                              226, 227, 228, 229, 230, 231, 232, 233, 234, 235, _
                              236, 237, 238, 239, 240, 241, 242, 243, 244, 245, _
                              246, 247, 248, 249, 250, 251, 252, 253, 254, 255}

        For Each j As Integer In i
            h_Other.Add(j, True)
        Next

    End Sub
#End Region

End Class
