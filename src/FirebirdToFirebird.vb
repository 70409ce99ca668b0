' Reads the user tables of a Firebird database and writes one SQL script that drops existing
' objects, recreates the selected tables with keys, generators and triggers, and inserts their
' rows. The constructors bind a connection and call LoadTables, which fills h_Tables and then
' LoadColumns. Export resets three buffers and writes drop blocks into _DropTxt. It then calls
' CreateTables per selected table, which writes definitions and INSERTs into _Txt and foreign keys
' into _ForeignsTxt, and joins the buffers as drops, then tables and data, then foreign keys.
' Every constraint, generator and trigger name goes through GetUniqueObjectName, whose objectNames
' table Export does not reset.
Imports System.Data.OleDb
Imports System.Text
Imports System.Exception
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.SqlClient
Public Class FirebirdToFirebird
    Inherits XToY
    ''' <summary>
    ''' Every metadata query and data read in this class goes through this connection.
    ''' </summary>
    Private cn As FbConnection
    ''' <summary>
    ''' Holds CREATE TABLE, generator, trigger and INSERT text. Export appends it after the drop
    ''' text.
    ''' </summary>
    Private _Txt As New System.Text.StringBuilder("")
    ''' <summary>
    ''' Holds ALTER TABLE ... ADD FOREIGN KEY statements. They are kept apart so Export can place
    ''' them after every table has been created and filled.
    ''' </summary>
    Private _ForeignsTxt As New System.Text.StringBuilder("")
    ''' <summary>
    ''' Holds the drop blocks and is the buffer Export finally returns, with the other two appended
    ''' to it.
    ''' </summary>
    Private _DropTxt As New System.Text.StringBuilder("")
    Private _UseQuotes As Boolean
    Private _CurrentDb As String = "postgres"
    Private _CurrentSchema As String = "public"
    Private _Schemas As ArrayList
    Private _Databases As ArrayList
    ''' <summary>
    ''' Holds the NewName of each autoincrement column of the table being written. CreateColumns
    ''' fills it, the generator loop in CreateTables reads it, and both LoadColumns and CreateTables
    ''' replace it with an empty list so one table's columns don't carry into the next.
    ''' </summary>
    Private _Serials As ArrayList
    Private P_Definition As Boolean = True
    Private P_Data As Boolean = True
    ''' <summary>
    ''' Keyed by the trimmed relation name and kept sorted by key, so tables are emitted in key
    ''' order and not in dependency order. That is why foreign keys are collected apart and emitted
    ''' last.
    ''' </summary>
    Private h_Tables As Generic.SortedList(Of String, DBTable)
    Private Quoter As DbQuoter = New DbQuoter(dbEnum.eFirebird)
    ''' <summary>
    ''' Names already issued for constraints, generators and triggers across all tables and all
    ''' exports of this instance. Lookups use the Hashtable's default, case-sensitive string
    ''' comparison.
    ''' </summary>
    Private objectNames As New Hashtable()
    ''' <summary>
    ''' Gets or sets the export flag of one table by key. An unknown name throws from the SortedList
    ''' indexer.
    ''' </summary>
    Public Property SetTables(ByVal Name As String) As Boolean
        Get
            Return h_Tables(Name).IsSelected
        End Get
        Set(ByVal value As Boolean)
            h_Tables(Name).IsSelected = value
        End Set
    End Property
    Public Property UseQuotes() As Boolean
        Get
            Return _UseQuotes
        End Get
        Set(ByVal value As Boolean)
            _UseQuotes = value
        End Set
    End Property
    Public ReadOnly Property Tables() As Generic.SortedList(Of String, DBTable)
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
    ''' Builds the connection string from the parts. The port is set only when the text is numeric,
    ''' otherwise the builder's default is kept. The connection is opened before Database is read
    ''' and tables are loaded, so a failed open throws before any metadata is queried.
    ''' </summary>
    Public Sub New(ByVal dbpath As String, ByVal user As String, ByVal password As String, ByVal port As String, ByVal Db As String)
        Dim cs As New FbConnectionStringBuilder
        cs.DataSource = dbpath
        cs.UserID = user
        cs.Database = Db
        cs.Password = password
        If IsNumeric(port) Then cs.Port = CInt(port)
        cn = New FirebirdSql.Data.FirebirdClient.FbConnection(cs.ConnectionString)
        cn.Open()
        Database = cn.Database
        LoadTables()
    End Sub
    ''' <summary>
    ''' Uses the given connection as it is. It should already be open, because the GetSchema calls
    ''' in LoadColumns need an open connection.
    ''' </summary>
    Public Sub New(ByVal icn As FbConnection)
        cn = icn
        Database = cn.Database
        LoadTables()
    End Sub
    ''' <summary>
    ''' The getter always returns Nothing and the setter ignores its value.
    ''' </summary>
    Public Property ExcelPath() As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds h_Tables from scratch from RDB$RELATIONS rows with system flag 0. Any selection
    ''' changes and entries added by AddQueries are dropped.
    ''' </summary>
    Private Sub LoadTables()
        Dim da As New FbDataAdapter(" SELECT RDB$RELATION_NAME FROM RDB$RELATIONS  WHERE RDB$SYSTEM_FLAG=0", cn)
        Dim tba As DBTable
        Dim dt As New DataTable
        da.Fill(dt)
        h_Tables = New Generic.SortedList(Of String, DBTable)
        For Each dr As DataRow In dt.Rows
            ' Relation names come back padded with trailing spaces, so they are trimmed. The
            ' trimmed name is the key that GetSchema, Export and CreateTables use later.
            Dim tableName As String = DirectCast(dr(0), String).Trim
            tba = New DBTable
            tba.Name = tableName
            tba.DBTarget = "Firebird"
            tba.IsSelected = True
            h_Tables.Add(tableName, tba)
        Next
        ' Must run after h_Tables is filled, because it walks the table keys.
        LoadColumns()
    End Sub
    ''' <summary>
    ''' For each loaded table, reads its columns through GetSchema("Columns") restricted by table
    ''' name, and adds a selected ColumnTable per row.
    ''' </summary>
    Private Sub LoadColumns()
        Dim col As ColumnTable
        For Each T As KeyValuePair(Of String, DBTable) In h_Tables
            Dim dt As DataTable = cn.GetSchema("Columns", New String() {Nothing, Nothing, T.Key, Nothing})
            _Serials = New ArrayList
            For Each dr As DataRow In dt.Rows
                col = New ColumnTable
                col.IsSelected = True
                col.Name = CType(dr("Column_Name"), String)
                ' NewName is quoted with the UseQuotes value in force at load time. Changing
                ' UseQuotes later does not rewrite it, while table and key column names are quoted
                ' again when exported.
                col.NewName = Quoter.QuoteNameFB(CStr(dr("Column_Name")), UseQuotes)
                ' TypeAsString turns the provider type and size into DDL text, for example VARCHAR
                ' with size 50 becomes " VARCHAR(50) ".
                col.Type = TypeAsString(CStr(dr("COLUMN_DATA_TYPE")), CInt(dr("COLUMN_SIZE")))
                col.OldType = CStr(dr("COLUMN_DATA_TYPE"))
                ' NeedQuote and NeedQuoteUserSetting start equal. DataPump takes the
                ' PrepareCustomString path only once they differ, so by default values are
                ' formatted by OldType in PrepareDataString.
                Select Case dr("COLUMN_DATA_TYPE")
                    Case "BLOB", "VARCHAR", "CHAR", "TIMESTAMP", "TIME", "DATE"
                        col.NeedQuote = True
                        col.NeedQuoteUserSetting = True
                    Case Else
                        col.NeedQuote = False
                        col.NeedQuoteUserSetting = False
                End Select
                ' Adds precision and scale when the reported type text matches numeric or decimal.
                ' Precision 18 with scale 2 turns " NUMERIC" into " NUMERIC(18,2)"; with scale 0
                ' it becomes " NUMERIC(18)". A precision of 0 leaves the type bare.
                If dr("COLUMN_DATA_TYPE") = "numeric" Or dr("COLUMN_DATA_TYPE") = "decimal" Then
                    If dr("numeric_precision") > 0 Then
                        col.Type = col.Type & "(" & dr("numeric_precision")
                        If dr("numeric_scale") > 0 Then
                            col.Type = col.Type & "," & dr("numeric_scale")
                        End If
                        col.Type = col.Type & ")"
                    End If
                End If
                col.IsNullable = CBool(dr("IS_NULLABLE"))
                ' A default is kept only when one is reported. CreateColumns writes this text
                ' verbatim after the type.
                If Not TypeOf dr("COLUMN_DEFAULT") Is DBNull Then

                    col.DefaultValue = CStr(dr("COLUMN_DEFAULT"))
                End If
                T.Value.Columns.Add(col)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Setting Schema to an empty string triggers a full reload of tables through the property
    ''' setter.
    ''' </summary>
    Private Sub LoadSchemas()
        Schema = ""
    End Sub
    ''' <summary>
    ''' Setting this property rebuilds h_Tables through LoadTables, discarding selections and added
    ''' queries.
    ''' </summary>
    Public Property Schema() As String
        Get
            Return _CurrentSchema
        End Get
        Set(ByVal value As String)
            _CurrentSchema = value
            LoadTables()
        End Set
    End Property
    ''' <summary>
    ''' Returns _Schemas, which no code in this class assigns.
    ''' </summary>
    Public ReadOnly Property Schemas() As ArrayList
        Get
            Return _Schemas
        End Get
    End Property
    ''' <summary>
    ''' Both constructors overwrite the "postgres" starting value with the connection's database.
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
    ''' Returns _Databases, which no code in this class assigns.
    ''' </summary>
    Public ReadOnly Property Databases() As ArrayList
        Get
            Return _Databases
        End Get
    End Property
    ''' <summary>
    ''' Gives the form a name has in the system tables. A double-quoted name loses its first and
    ''' last characters, so "Orders" in quotes becomes Orders. Any other name is upper-cased, so
    ''' orders becomes ORDERS.
    ''' </summary>
    Private Function NameForSystemTbl(ByVal Quotedname As String) As String
        If Left(Quotedname, 1) = """" Then
            Return Mid(Quotedname, 2, Len(Quotedname) - 2)
        Else
            Return Quotedname.ToUpper
        End If

    End Function

    ''' <summary>
    ''' Rebuilds all three buffers on each call, so repeated exports don't pile up text. objectNames
    ''' is not cleared, so a second export of the same tables gets numbered names.
    ''' </summary>
    Public Function Export() As String
        _Txt = New System.Text.StringBuilder("")
        _ForeignsTxt = New System.Text.StringBuilder("")
        _DropTxt = New System.Text.StringBuilder("")
        Dim Firstpassed As Boolean = False
        Dim TableList As New System.Text.StringBuilder("")
        Dim Cont As Integer
        ' Builds the selected table names as a SQL list of upper-cased literals with single quotes
        ' doubled, for example 'A','B'. A line break goes in before every eighth entry to keep
        ' lines short.
        If Definition Then
            For Each T As KeyValuePair(Of String, DBTable) In h_Tables
                If T.Value.IsSelected Then
                    Cont += 1
                    If Cont Mod 8 = 0 Then TableList.Append(vbCrLf)
                    If Firstpassed Then
                        TableList.Append(",")
                    Else
                        Firstpassed = True
                    End If
                    TableList.Append("'")
                    TableList.Append(T.Key.ToUpper.Replace("'", "''"))
                    TableList.Append("'")
                End If
            Next
            ' Writes two EXECUTE BLOCKs that run only when at least one table is selected. The
            ' first drops every foreign key pointing into a selected table. The second drops the
            ' selected tables that exist. SET TERM switches the terminator to !! so the semicolons
            ' inside each block don't end the statement early.
            If TableList.ToString <> "" Then
                _DropTxt.Append("SET TERM !! ;  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("EXECUTE BLOCK AS ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("declare tmp varchar(200); ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("declare cur cursor for  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("(SELECT 'ALTER TABLE ")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append("' ||trim(i.RDB$RELATION_NAME)  || '")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append(" drop constraint ")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append("'  ||trim(upper(rc.rdb$constraint_name))||'")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append(";' script_lines ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("FROM RDB$INDEX_SEGMENTS s ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("LEFT JOIN RDB$INDICES i ON i.RDB$INDEX_NAME = s.RDB$INDEX_NAME ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("LEFT JOIN RDB$RELATION_CONSTRAINTS rc ON rc.RDB$INDEX_NAME = s.RDB$INDEX_NAME ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("LEFT JOIN RDB$REF_CONSTRAINTS refc ON rc.RDB$CONSTRAINT_NAME = refc.RDB$CONSTRAINT_NAME ")
                _DropTxt.Append(vbCrLf)
                ' rc2 and i2 resolve the unique or primary key a foreign key references. Filtering
                ' on i2's relation therefore catches foreign keys in any table, selected or not,
                ' that point at a selected table, and they must go before those tables can be
                ' dropped.
                _DropTxt.Append("LEFT JOIN RDB$RELATION_CONSTRAINTS rc2 ON rc2.RDB$CONSTRAINT_NAME = refc.RDB$CONST_NAME_UQ ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("LEFT JOIN RDB$INDICES i2 ON i2.RDB$INDEX_NAME = rc2.RDB$INDEX_NAME ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("WHERE  rc.RDB$CONSTRAINT_TYPE IS NOT NULL ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("AND  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append(" rc.RDB$CONSTRAINT_TYPE='FOREIGN KEY'  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append(" AND upper(i2.RDB$RELATION_NAME) in (")
                _DropTxt.Append(TableList.ToString)
                _DropTxt.Append(")); ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("BEGIN  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("open cur; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  while (1=1) do ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  begin ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    fetch cur into tmp; ")
                _DropTxt.Append(vbCrLf)
                ' After a fetch, row_count 0 means the cursor is exhausted, which ends the
                ' otherwise endless loop.
                _DropTxt.Append("    if (row_count = 0) then leave; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    execute statement tmp; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  end ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  close cur; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  END!! SET TERM ; !! ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("SET TERM !! ;  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("EXECUTE BLOCK AS ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("declare tmp varchar(1023); ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("declare cur cursor for  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("(SELECT 'DROP TABLE ")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append("' ||trim(RDB$RELATION_NAME)  || '")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append(";' script_lines ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("FROM rdb$relations")
                _DropTxt.Append(" where upper(RDB$RELATION_NAME) in (")
                _DropTxt.Append(TableList.ToString)
                _DropTxt.Append(") );")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("BEGIN  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("open cur; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  while (1=1) do ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  begin ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    fetch cur into tmp; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    if (row_count = 0) then leave; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    execute statement tmp; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  end ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  close cur; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  END!! SET TERM ; !! ")
                _DropTxt.Append(vbCrLf)
                ' Commits the drops before anything further in the script runs.
                _DropTxt.Append("COMMIT;")
                _DropTxt.Append(vbCrLf)
            End If
        End If
        ' Adds a guarded DROP TABLE per selected table. The key is put into its stored
        ' system-table form through QuoteNameFB without forced quoting and NameForSystemTbl, so
        ' the existence check in rdb$relations matches. The DROP itself uses the raw key.
        If Definition Then
            For Each T As KeyValuePair(Of String, DBTable) In h_Tables
                If (T.Value.IsSelected) Then
                    _DropTxt.Append("SET TERM !! ; EXECUTE BLOCK AS BEGIN if ( exists(select 1 from rdb$relations where rdb$relation_name = '")
                    _DropTxt.Append(NameForSystemTbl(Quoter.QuoteNameFB(T.Key, False)).Replace("'", "''"))
                    _DropTxt.Append("' )) then execute statement 'DROP TABLE ")
                    _DropTxt.Append(T.Key)
                    _DropTxt.Append(";'; END!! SET TERM ; !!")
                    _DropTxt.Append(vbCrLf)
                End If
            Next
        End If
        ' This COMMIT is written even when Definition is off, so the returned script always has at
        ' least this line.
        _DropTxt.Append("COMMIT;")
        _DropTxt.Append(vbCrLf)
        ' CreateTables writes the definition and/or the data of each selected table, depending on
        ' the Definition and Data flags.
        For Each T As KeyValuePair(Of String, DBTable) In h_Tables
            If T.Value.IsSelected Then
                CreateTables(T.Key)
                _Txt.Append(vbCrLf)
            End If
        Next
        ' The final order is drops, then each table's CREATE plus INSERTs, then all foreign keys.
        ' Rows are therefore inserted before any foreign key exists, and every referenced table
        ' has been created when the constraints are added.
        _Txt.Append(_ForeignsTxt.ToString)
        _DropTxt.Append(_Txt.ToString)
        Return _DropTxt.ToString
    End Function

    ''' <summary>
    ''' Writes one table. The column list and the constraints go inside the CREATE TABLE
    ''' parentheses, and each constraint starts with a comma so it follows the last column.
    ''' Generator and trigger text goes to _Txt, while the matching generator drops go to _DropTxt
    ''' so they run with the other drops ahead of all creates.
    ''' </summary>
    Private Sub CreateTables(ByVal [Table] As String)
        Dim TableName As String = Quoter.QuoteNameFB([Table], UseQuotes)
        If Definition Then
            _Txt.Append(vbCrLf)
            _Txt.Append("CREATE TABLE ")
            _Txt.Append(TableName)
            _Txt.Append(" (")
            CreateColumns([Table])
            CreateConstraints([Table])
            _Txt.Append(vbCrLf)
            _Txt.Append("); ")
            _Txt.Append(vbCrLf)
            _Txt.Append("COMMIT;")
            _DropTxt.Append(vbCrLf)
            ' One generator and one BEFORE INSERT trigger per autoincrement column. Names come
            ' from "Gen_" or "Tr_" plus table and column, made unique and cut to length by
            ' GetUniqueObjectName.
            For SerialCont As Integer = 0 To _Serials.Count - 1
                Dim proposalStr As New StringBuilder()
                proposalStr.Append("Gen_")
                proposalStr.Append([Table])
                proposalStr.Append("_")
                proposalStr.Append(_Serials(SerialCont))
                Dim GenName As String = GetUniqueObjectName(proposalStr.ToString)

                proposalStr = New StringBuilder()
                proposalStr.Append("Tr_")
                proposalStr.Append([Table])
                proposalStr.Append("_")
                proposalStr.Append(_Serials(SerialCont))
                Dim TrgName As String = GetUniqueObjectName(proposalStr.ToString)

                ' Drops any generator whose name matches GenName regardless of case. It goes into
                ' the drop buffer, which Export places ahead of all CREATE statements.
                _DropTxt.Append("SET TERM !! ;  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("EXECUTE BLOCK")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("AS")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("declare tmp varchar(1023);")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("declare cur  cursor for (select 'DROP GENERATOR ")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append("' ||trim(RDB$GENERATOR_NAME)  || '")
                _DropTxt.Append(Chr(34))
                _DropTxt.Append(";' FROM RDB$GENERATORS  ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    WHERE upper(RDB$GENERATOR_NAME) = upper('")
                _DropTxt.Append(GenName.Replace("'", "''"))
                _DropTxt.Append("'));")
                _DropTxt.Append(vbCrLf)

                _DropTxt.Append(" BEGIN   ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("open cur; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  while (1=1) do ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  begin ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    fetch cur into tmp; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    if (row_count = 0) then leave; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("    execute statement tmp; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  end ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  close cur; ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("  END!!   ")
                _DropTxt.Append(vbCrLf)
                _DropTxt.Append("SET TERM ; !!  ")
                _DropTxt.Append(vbCrLf)

                ' The generator is created with its exact case kept, because the name is
                ' double-quoted.
                _Txt.Append("CREATE GENERATOR ")
                _Txt.Append(Chr(34))
                _Txt.Append(GenName)
                _Txt.Append(Chr(34))
                _Txt.Append(";")
                _Txt.Append(vbCrLf)

                ' The trigger fills a NULL key with the next generator value. For a supplied key
                ' it moves the generator up to that value. If the generator is at 5 and a row
                ' arrives with 12, tmp is 5 and GEN_ID(gen, 7) lifts it to 12, so the next NULL
                ' insert gets 13. Lower supplied values leave the generator unchanged.
                _Txt.Append("SET TERM !! ;")
                _Txt.Append("CREATE TRIGGER ")
                _Txt.Append(Chr(34))
                _Txt.Append(TrgName)
                _Txt.Append(Chr(34))
                _Txt.Append(" FOR ")
                _Txt.Append(TableName)
                _Txt.Append(" ACTIVE BEFORE INSERT POSITION 0")
                _Txt.Append(vbCrLf)
                _Txt.Append("AS")
                _Txt.Append(vbCrLf)
                _Txt.Append("DECLARE VARIABLE tmp DECIMAL(18,0);")
                _Txt.Append(vbCrLf)
                _Txt.Append("BEGIN")
                _Txt.Append(vbCrLf)
                _Txt.Append(" IF (NEW.")
                _Txt.Append(_Serials(SerialCont))
                _Txt.Append(" IS NULL) THEN")
                _Txt.Append(vbCrLf)
                _Txt.Append("    NEW.")
                _Txt.Append(_Serials(SerialCont))
                _Txt.Append(" = GEN_ID(")
                _Txt.Append(Chr(34))
                _Txt.Append(GenName)
                _Txt.Append(Chr(34))
                _Txt.Append(", 1);")
                _Txt.Append(vbCrLf)
                _Txt.Append("ELSE")
                _Txt.Append(vbCrLf)
                _Txt.Append("BEGIN")
                _Txt.Append(vbCrLf)
                _Txt.Append("tmp = GEN_ID(")
                _Txt.Append(Chr(34))
                _Txt.Append(GenName)
                _Txt.Append(Chr(34))
                _Txt.Append(", 0);")
                _Txt.Append("If (tmp < new.")
                _Txt.Append(_Serials(SerialCont))
                _Txt.Append(") then")
                _Txt.Append("    tmp = GEN_ID(")
                _Txt.Append(Chr(34))
                _Txt.Append(GenName)
                _Txt.Append(Chr(34))
                _Txt.Append(", new.")
                _Txt.Append(_Serials(SerialCont))
                _Txt.Append("-tmp);")
                _Txt.Append(vbCrLf)
                _Txt.Append(" End END!! SET TERM ; !!")
            Next
            _Txt.Append("COMMIT;")
            _DropTxt.Append(vbCrLf)
            ' Cleared so the next table's CreateColumns starts with no autoincrement columns.
            _Serials = New ArrayList
        End If
        ' Rows go into _Txt right after the table's definition, so each table's INSERTs follow its
        ' own CREATE TABLE in the script.
        If Data Then
            DataPump([Table])
            _Txt.Append("COMMIT;")
            _DropTxt.Append(vbCrLf)
            _Serials = New ArrayList
        End If
    End Sub

    ''' <summary>
    ''' Returns a name of at most 27 characters that has not been issued before, and records it. A
    ''' first request returns the cut proposal unchanged. Later collisions cut it to 26 characters
    ''' and add a counter from 2 upward, so Gen_T_ID, Gen_T_ID2, Gen_T_ID3 follow one another. After
    ''' the counter passes 10 the base is cut to 25, and after 100 to 24, to make room for the
    ''' longer suffix.
    ''' </summary>
    Private Function GetUniqueObjectName(ByVal proposal As String) As String
        Dim ProposalResult As String = Left(proposal, 27)
        If Not objectNames.Contains(ProposalResult) Then
            objectNames.Add(ProposalResult, True)
            Return ProposalResult
        End If
        Dim ind As Integer = 2
        ProposalResult = Left(ProposalResult, 26)
        Dim ProposalFinal As String = ProposalResult & ind
        While objectNames.Contains(ProposalFinal)

            ind = ind + 1
            ProposalFinal = ProposalResult & ind
            If ind > 10 Then
                ProposalResult = Left(ProposalResult, 25)
            End If
            If ind > 100 Then
                ProposalResult = Left(ProposalResult, 24)
            End If

        End While
        objectNames.Add(ProposalFinal, True)
        Return ProposalFinal
    End Function
    ''' <summary>
    ''' Writes each selected column as name, type, default and optional NOT NULL, with a comma
    ''' before every column but the first and each on its own line. Columns flagged IsAutoincrement
    ''' are recorded in _Serials for the generator loop in CreateTables.
    ''' </summary>
    Private Sub CreateColumns(ByVal idTable As String)
        Dim Firstpassed As Boolean = False
        Dim T As DBTable = h_Tables(idTable)
        For I As Integer = 0 To T.Columns.Count - 1
            With T.Columns(I)
                If .IsSelected Then
                    If Firstpassed Then
                        _Txt.Append(",")
                    Else
                        Firstpassed = True
                    End If
                    _Txt.Append(vbCrLf)
                    _Txt.Append(.NewName)
                    _Txt.Append(" ")
                    _Txt.Append(.Type)
                    _Txt.Append(" ")
                    If .DefaultValue <> "" Then
                        _Txt.Append(.DefaultValue)
                    End If
                    If Not .IsNullable Then _Txt.Append(" NOT NULL")
                    If .IsAutoincrement Then _Serials.Add(.NewName)
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Upper-cases the provider type before matching and returns the DDL type padded with spaces.
    ''' CHAR becomes VARCHAR of the same length, so ("char", 10) gives " VARCHAR(10) ". A character
    ''' type with length 0 or less becomes a text BLOB. Unknown types are returned as given with
    ''' spaces around them.
    ''' </summary>
    Private Function TypeAsString(ByVal InternalId As String, ByVal len As Integer) As String
        Dim s As String = InternalId.ToUpper()
        Select Case s
            Case "SMALLINT"
                Return " SMALLINT "
            Case "BLOB"
                Return " BLOB "
            Case "BLOB SUB_TYPE 1"
                Return "BLOB SUB_TYPE 1"
            Case "VARCHAR", "CHAR"
                If len > 0 Then
                    Return " VARCHAR(" & len & ") "
                Else
                    Return "BLOB SUB_TYPE 1"
                End If
            Case "INTEGER"
                Return " INTEGER "
            Case "DECIMAL"
                Return " DECIMAL "
            Case "NUMERIC"
                Return " NUMERIC"
            Case "BIGINT"
                Return " BIGINT "
            Case "FLOAT"
                Return " FLOAT "
            Case "DOUBLE PRECISION"
                Return " DOUBLE PRECISION "
            Case "TIMESTAMP"
                Return " TIMESTAMP "
            Case "TIME"
                Return " TIME "
            Case "DATE"
                Return " DATE "
            Case Else
                Return " " & InternalId & " "
        End Select
    End Function
    Private Sub CreateConstraints(ByVal idTable As String)
        'Primarykeys, Uniques and Foreign Keys
        Dim dt As DataTable = cn.GetSchema("PrimaryKeys", New String() {Nothing, Nothing, idTable})
        Dim firstCreateConstraint As Boolean
        Dim ConstraintName As String
        Dim subIndex As Integer = 0
        While subIndex < dt.Rows.Count
            _Txt.Append(",")
            _Txt.Append(vbCrLf)
            ConstraintName = CStr(dt.Rows(subIndex)("PK_NAME"))
            _Txt.Append("CONSTRAINT ")
            _Txt.Append(Chr(34))
            _Txt.Append(GetUniqueObjectName(ConstraintName))
            _Txt.Append(Chr(34))
            _Txt.Append(" PRIMARY KEY(")
            firstCreateConstraint = False
            ' The inner loop consumes rows until the name changes or the rows run out. The outer
            ' While then starts the next constraint at the row where the inner loop stopped.
            Do
                If firstCreateConstraint Then
                    _Txt.Append(",")
                Else
                    firstCreateConstraint = True
                End If
                _Txt.Append(Quoter.QuoteNameFB(CStr(dt.Rows(subIndex)("COLUMN_NAME")), UseQuotes))
                subIndex = subIndex + 1
                ' OrElse keeps the row lookup from running once subIndex has passed the last row.
                If subIndex >= dt.Rows.Count OrElse dt.Rows(subIndex)("PK_NAME") <> ConstraintName Then
                    Exit Do
                End If
            Loop
            If subIndex < dt.Rows.Count Then
                ConstraintName = CStr(dt.Rows(subIndex)("PK_NAME"))
            End If
            _Txt.Append(")")
        End While

        ' Unique keys are grouped the same way as primary keys, using the UK_NAME column.
        dt = cn.GetSchema("UniqueKeys", New String() {Nothing, Nothing, idTable})
        subIndex = 0
        While subIndex < dt.Rows.Count
            _Txt.Append(",")
            _Txt.Append(vbCrLf)
            ConstraintName = CStr(dt.Rows(subIndex)("UK_NAME"))
            _Txt.Append("CONSTRAINT ")
            _Txt.Append(Chr(34))
            _Txt.Append(GetUniqueObjectName(ConstraintName))
            _Txt.Append(Chr(34))
            _Txt.Append(" UNIQUE(")
            firstCreateConstraint = False
            Do
                If firstCreateConstraint Then
                    _Txt.Append(",")
                Else
                    firstCreateConstraint = True
                End If
                _Txt.Append(Quoter.QuoteNameFB(CStr(dt.Rows(subIndex)("COLUMN_NAME")), UseQuotes))
                subIndex = subIndex + 1
                If subIndex >= dt.Rows.Count OrElse dt.Rows(subIndex)("UK_NAME") <> ConstraintName Then
                    Exit Do
                End If
            Loop
            If subIndex < dt.Rows.Count Then
                ConstraintName = CStr(dt.Rows(subIndex)("UK_NAME"))
            End If
            _Txt.Append(")")
        End While

        ' Each foreign key becomes a separate ALTER TABLE statement in _ForeignsTxt.
        ' bufferReferences builds the REFERENCES part in step with the local column list, so
        ' positions pair up: FOREIGN KEY(A,B) REFERENCES T (X,Y). The referenced table is taken
        ' from the first row of each group.
        dt = cn.GetSchema("ForeignKeyColumns", New String() {Nothing, Nothing, idTable, Nothing, Nothing})
        subIndex = 0
        While subIndex < dt.Rows.Count
            Dim bufferReferences As New StringBuilder()
            ConstraintName = CStr(dt.Rows(subIndex)("CONSTRAINT_NAME"))
            _ForeignsTxt.Append(" ALTER TABLE ")
            _ForeignsTxt.Append(Quoter.QuoteNameFB([idTable], UseQuotes))
            _ForeignsTxt.Append(" ADD CONSTRAINT ")
            _ForeignsTxt.Append(Chr(34))
            _ForeignsTxt.Append(GetUniqueObjectName(ConstraintName))
            _ForeignsTxt.Append(Chr(34))
            _ForeignsTxt.Append(" FOREIGN KEY(")

            firstCreateConstraint = False

            Do
                If firstCreateConstraint Then
                    _ForeignsTxt.Append(",")
                    bufferReferences.Append(",")
                Else
                    bufferReferences.Append(" REFERENCES ")
                    bufferReferences.Append(Quoter.QuoteNameFB(CStr(dt.Rows(subIndex)("REFERENCED_TABLE_NAME")), UseQuotes))
                    bufferReferences.Append(" (")
                    firstCreateConstraint = True
                End If
                _ForeignsTxt.Append(Quoter.QuoteNameFB(CStr(dt.Rows(subIndex)("COLUMN_NAME")), UseQuotes))
                bufferReferences.Append(Quoter.QuoteNameFB(CStr(dt.Rows(subIndex)("REFERENCED_COLUMN_NAME")), UseQuotes))
                subIndex = subIndex + 1
                If subIndex >= dt.Rows.Count OrElse dt.Rows(subIndex)("CONSTRAINT_NAME") <> ConstraintName Then
                    Exit Do
                End If
            Loop
            _ForeignsTxt.Append(")")
            _ForeignsTxt.Append(bufferReferences.ToString)
            _ForeignsTxt.Append(")")
            _ForeignsTxt.Append(";")
            _ForeignsTxt.Append(vbCrLf)
            If subIndex < dt.Rows.Count Then
                ConstraintName = CStr(dt.Rows(subIndex)("CONSTRAINT_NAME"))
            End If
        End While
    End Sub
    ''' <summary>
    ''' Reads the table's rows and appends one INSERT statement per row to _Txt, listing only the
    ''' selected columns.
    ''' </summary>
    Private Sub DataPump(ByVal idTable As String)
        Dim dt As DataTable
        dt = cn.GetSchema("Columns", New String() {Nothing, Nothing, idTable, Nothing})
        Dim names As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        For Each dr As DataRow In dt.Rows
            names.Add(dr("COLUMN_NAME"), dr("COLUMN_DATA_TYPE"))
        Next
        Dim tableName As String = Quoter.QuoteNameFB([idTable], UseQuotes)
        'Insert Rows
        Dim Firstpassed As Boolean
        Dim sel As New StringBuilder("")
        Dim T As DBTable = h_Tables(idTable)
        ' A query entry runs its stored text unchanged, so deselecting columns does not narrow its
        ' SELECT. The INSERT still lists and reads only the selected columns, looked up by Name.
        If T.IsQuery Then
            sel.Append(T.QueryString)
        Else
            sel.Append("SELECT ")
            For I As Integer = 0 To T.Columns.Count - 1
                If T.Columns(I).IsSelected Then
                    If Firstpassed Then
                        sel.Append(",")
                    End If
                    ' The SELECT uses each column's original Name quoted now, while the INSERT
                    ' uses NewName. Values are read back from the DataTable by Name.
                    sel.Append(Quoter.QuoteNameFB(T.Columns(I).Name, UseQuotes))
                    Firstpassed = True
                End If
            Next
            sel.Append(" FROM ")
            sel.Append(Quoter.QuoteNameFB([idTable], UseQuotes))
        End If
        Dim da As New FbDataAdapter(sel.ToString, cn)
        dt = New DataTable
        da.Fill(dt)
        da.Dispose()

        ' The thread culture is en-US while the rows are written, so decimal and date ToString
        ' calls here use en-US formatting; the caller's culture is set back at the end.
        Dim oldCultureInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        ' An empty result restores the caller's culture and returns without an INSERT.
        ' CreateTables still appends its COMMIT.
        If dt.Rows.Count < 1 Then System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo : Return
        'Create Insert Scripts
        Dim insert As New StringBuilder("INSERT INTO ")
        insert.Append(tableName)
        insert.Append("(")
        Firstpassed = False

        For I As Integer = 0 To T.Columns.Count - 1
            If (T.Columns(I).IsSelected) Then
                If Firstpassed Then insert.Append(",")
                insert.Append(T.Columns(I).NewName)
                Firstpassed = True
            End If
        Next

        insert.Append(") VALUES ")

        Dim columnName As String
        Dim addComma As Boolean = False
        For Each Dr As DataRow In dt.Rows
            _Txt.Append(insert.ToString)
            _Txt.Append(vbCrLf)
            _Txt.Append("(")
            addComma = False
            For I As Integer = 0 To T.Columns.Count - 1
                If (T.Columns(I).IsSelected) Then
                    If addComma Then _Txt.Append(", ") Else addComma = True
                    columnName = T.Columns(I).Name
                    ' DBNull becomes the literal NULL whatever the column type is.
                    If TypeOf Dr(columnName) Is DBNull Then
                        _Txt.Append("NULL")
                    Else
                        ' Query entries and columns whose quoting the user changed are formatted
                        ' by type name and the user's quote setting. All other columns are
                        ' formatted by the provider's type name in OldType.
                        If (T.Columns(I).NeedQuote <> T.Columns(I).NeedQuoteUserSetting) Or T.IsQuery Then
                            _Txt.Append(PrepareCustomString(CStr(Dr(columnName)), T.Columns(I).Type, T.Columns(I).NeedQuoteUserSetting))
                        Else
                            _Txt.Append(PrepareDataString(Dr(columnName), T.Columns(I).OldType))
                        End If
                    End If
                End If
            Next
            _Txt.Append(");")
            _Txt.Append(vbCrLf)
        Next
        System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo

    End Sub
    ''' <summary>
    ''' Formats a value by a type name. Timestamps, dates and times are parsed with CDate and
    ''' written in fixed patterns inside single quotes. Other values are quoted with single quotes
    ''' doubled when NeedQuote is set, so O'Brien becomes 'O''Brien'. Otherwise they are written raw
    ''' with commas turned into dots, so 3,5 becomes 3.5.
    ''' </summary>
    Private Function PrepareCustomString(ByVal value As String, ByVal Type As String, ByVal NeedQuote As Boolean) As String
        Dim sql As New System.Text.StringBuilder
        Dim I As Integer
        Select Case Type
            Case "timestamp"
                sql.Append("'")
                sql.Append(CDate(value).ToString("MM-dd-yyy HH:mm:ss"))
                sql.Append("'")
            Case "date", "_date"
                sql.Append("'")
                sql.Append(CDate(value).ToString("yy-MM-dd"))
                sql.Append("'")
            Case "reltime", "_reltime", "time", "_time", "interval", "timetz"
                sql.Append("'")
                sql.Append(CDate(value).ToString("HH:mm:ss"))
                sql.Append("'")
            Case Else
                If NeedQuote Then
                    sql.Append("'")
                    For I = 0 To value.Length - 1
                        sql.Append(value(I))
                        If value(I) = "'" Then
                            sql.Append("'")
                        End If
                    Next
                    sql.Append("'")
                Else
                    sql.Append(value.Replace(",", "."))
                End If
        End Select
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Turns a value into SQL literal text chosen by the provider's type name. Character values are
    ''' trimmed at both ends, so CHAR padding is removed, and single quotes are doubled. Integers
    ''' lose any parentheses, and floating and decimal values also get commas turned into dots.
    ''' Timestamps are written month-day-year with milliseconds, and dates as two-digit year, month
    ''' and day.
    ''' </summary>
    Private Function PrepareDataString(ByVal value As Object, ByVal dataType As String) As String
        Dim sql As New System.Text.StringBuilder("")
        Select Case dataType
            Case "null"
                sql.Append(" NULL")
            Case "bool", "_bool", "bit"
                Select Case value.ToString
                    Case "t", "true", "y", "yes", "1"
                        sql.Append(1)
                    Case Else
                        sql.Append(0)
                End Select
            ' The hex literal is written straight into _Txt rather than returned. The caller's
            ' _Txt.Append runs only after this function returns an empty string, so the literal
            ' still lands in the right place. Each byte is two hex digits, so byte 10 gives 0A.
            Case "BLOB", "BLOB sub_type 2"
                Dim buf1 As Byte()
                buf1 = CType(value, Byte())
                _Txt.Append("x'")
                Dim s As String
                For Inx As Integer = 0 To UBound(buf1)
                    s = Hex(buf1(Inx))
                    If Len(s) = 1 Then _Txt.Append("0")
                    _Txt.Append(s)
                Next
                _Txt.Append("'")
            Case "varchar", "char", "blob sub_type 1"
                sql.Append("'")
                Dim word As String = Trim(CStr(value))

                For I As Integer = 0 To word.Length - 1
                    sql.Append(word(I))
                    If word(I) = "'" Then
                        sql.Append("'")
                    End If
                Next
                sql.Append("'")
            Case "INTEGER", "bigint", "smallint"
                sql.Append(value.ToString.Replace("(", "").Replace(")", ""))
            Case "float", "DOUBLE PRECISION", "Decimal", "NUMERIC"
                sql.Append(value.ToString.Replace(",", ".").Replace("(", "").Replace(")", ""))
            Case "text", "_text", "_bpchar", "_varchar", "bpchar", "varchar"
                sql.Append("'")
                Dim word As String = Trim(CStr(value))
                For I As Integer = 0 To word.Length - 1
                    sql.Append(word(I))
                    If word(I) = "'" Then
                        sql.Append("'")
                    End If
                Next
                sql.Append("'")
            Case "timestamp"
                sql.Append("'")
                sql.Append(CDate(value).ToString("MM-dd-yyy HH:mm:ss.fff"))
                sql.Append("'")
            Case "date", "_date"
                sql.Append("'")
                sql.Append(CDate(value.ToString).ToString("yy-MM-dd"))
                sql.Append("'")
            Case "reltime", "_reltime", "time", "_time", "interval", "timetz"
                sql.Append("'")
                sql.Append(CDate(value.ToString).ToString("HH:mm:ss"))
                sql.Append("'")
            Case "varbit", "uuid", "_uuid"
                sql.Append(value)
            ' Other types are written with their ToString text, which uses en-US formatting while
            ' DataPump holds that culture.
            Case Else
                sql.Append(value)
        End Select
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Runs the query right away to fill the new entry's DataTable, builds its columns through
    ''' TranslateToTable, and quotes each column's NewName with the current UseQuotes. The entry is
    ''' marked as a query, so DataPump re-runs QueryString at export time. A name already in
    ''' h_Tables makes SortedList.Add throw, and a later LoadTables removes the entry.
    ''' </summary>
    Public Sub AddQueries(ByVal qryName As String, ByVal qryDefinition As String)
        Dim da As New FirebirdSql.Data.FirebirdClient.FbDataAdapter(qryDefinition, cn)
        Dim tab As New DBTable
        tab.Name = qryName
        tab.IsQuery = True
        tab.QueryString = qryDefinition
        tab.DBTarget = "Firebird"
        da.Fill(tab.Datatable)
        tab.TranslateToTable()
        For i As Integer = 0 To tab.Columns.Count - 1
            tab.Columns(i).NewName = Quoter.QuoteNameFB(tab.Columns(i).Name, UseQuotes)
        Next
        da.Dispose()
        h_Tables.Add(qryName, tab)
    End Sub
End Class
