' Stand-in for ADO Extensions (ADOX), a COM library over the Jet engine: there is no COM and no
' Jet here. It holds only the members that the program calls and does the catalog work on the
' SQLite database of an ADODB.Connection (this folder's stand-in).
' What it does not do, and how it meets SQLite:
' - SQLite stores no procedures: Procedures is always empty. Every saved query is a view.
' - The provider properties AutoIncrement and "Jet OLEDB:Allow Zero Length" are kept on the
'   Column object but not applied, and a column's DefinedSize is only written into its type name.
' - Yes/No columns are never nullable and get DEFAULT 0 (No), so they can be added to a table that
'   has rows. Any other column appended as required is NOT NULL with no default: SQLite adds it
'   to an empty table and refuses it on a table with rows, and that error reaches the caller.
' - SQLite changes keys only by rebuilding the table (a new table, rows copied, old one dropped,
'   new one renamed, indexes made again). The rebuilt table keeps each column's name, declared
'   type, NOT NULL and default, its rows, keys and indexes; other constraints (CHECK, UNIQUE
'   columns, AUTOINCREMENT, COLLATE) are not carried over. A foreign key that some rows do not
'   meet fails with error -2147467259 and leaves the table as it was.
' - Jet's index names belong to their table, SQLite's to the whole database: an index is stored
'   as "table.index". The primary key is listed among the indexes as well, as Jet does.
' - A name that a collection does not hold raises error 3265, as ADO does.
Namespace ADOX

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adUnsignedTinyInt = 17
        adVarWChar = 202
        adLongVarWChar = 203
        adLongVarBinary = 205
    End Enum

    Public Enum ColumnAttributesEnum
        adColNullable = 2
    End Enum

    Public Enum KeyTypeEnum
        adKeyPrimary = 1
        adKeyForeign = 2
    End Enum

    Public Enum RuleEnum
        adRICascade = 1
    End Enum

    Public Enum AllowNullsEnum
        adIndexNullsAllow = 0
    End Enum

    Friend Module Sql
        Private Const Identifier As String = "(\[[^\]]+\]|""[^""]+""|`[^`]+`|\w+)"

        Friend Function Quote(ByVal sName As String) As String
            Return "[" & sName & "]"
        End Function

        Friend Function QuoteAll(ByVal columns As Columns) As String
            Return String.Join(", ", columns.List.Select(Function(c) Quote(c.Name)))
        End Function

        ''' <summary>
        ''' The constraint names that a CREATE TABLE statement gives before the constraint kind
        ''' (PRIMARY KEY, or FOREIGN KEY with its first column), in the order they stand.
        ''' </summary>
        Friend Function ConstraintNames(ByVal sCreate As String, ByVal sKind As String) As List(Of String())
            Dim pattern As String = "CONSTRAINT\s+" & Identifier & "\s+" & sKind & "(\s*\(\s*" & Identifier & ")?"
            Return Text.RegularExpressions.Regex.Matches(sCreate, pattern, Text.RegularExpressions.RegexOptions.IgnoreCase) _
                .Cast(Of Text.RegularExpressions.Match)() _
                .Select(Function(m) New String() {m.Groups(1).Value.Trim("[]""`".ToCharArray()), m.Groups(3).Value.Trim("[]""`".ToCharArray())}).ToList()
        End Function

        Friend Sub NotFound()
            Err.Raise(3265, "ADOX", "Item cannot be found in the collection corresponding to the requested name or ordinal.")
        End Sub
    End Module

    ''' <summary>
    ''' Named items. For Each walks them by position, as ADO does: an item deleted inside the loop
    ''' moves the later ones down, and the next one is passed over.
    ''' </summary>
    Public Class NamedItems(Of T)
        Implements IEnumerable

        Friend ReadOnly List As New List(Of T)
        Private ReadOnly mNameOf As Func(Of T, String)

        Friend Sub New(ByVal nameOfItem As Func(Of T, String))
            mNameOf = nameOfItem
        End Sub

        ''' <summary>
        ''' Reads the items again from the database, where they live there.
        ''' </summary>
        Protected Overridable Sub Load()
        End Sub

        Protected Overridable Sub Drop(ByVal Item As T)
            List.Remove(Item)
        End Sub

        Default Public ReadOnly Property Item(ByVal Name As String) As T
            Get
                Load()
                For Each it As T In List
                    If String.Equals(mNameOf(it), Name, StringComparison.OrdinalIgnoreCase) Then Return it
                Next
                NotFound()
                Return Nothing
            End Get
        End Property

        Public Sub Delete(ByVal Name As String)
            Drop(Item(Name))
            Load()
        End Sub

        Public Sub Refresh()
            Load()
        End Sub

        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Load()
            Dim i As Integer = 0
            While i < List.Count
                Yield List(i)
                i += 1
            End While
        End Function

    End Class

    Public Class Catalog

        Public Property ActiveConnection As ADODB.Connection
        Public ReadOnly Property Tables As Tables
        Public ReadOnly Property Views As Views
        Public ReadOnly Property Procedures As New NamedItems(Of Procedure)(Function(p) p.Name)

        Public Sub New()
            Tables = New Tables(Me)
            Views = New Views(Me)
        End Sub

        Friend Sub Execute(ByVal sSql As String)
            ActiveConnection.Execute(sSql)
        End Sub

        Friend Function Rows(ByVal sSql As String, ByVal ParamArray values() As Object) As List(Of Object())
            Return ActiveConnection.Rows(sSql, values)
        End Function

    End Class

    Public Class Tables
        Inherits NamedItems(Of Table)

        Private ReadOnly mCatalog As Catalog

        Friend Sub New(ByVal oCatalog As Catalog)
            MyBase.New(Function(t) t.Name)
            mCatalog = oCatalog
        End Sub

        Protected Overrides Sub Load()
            List.Clear()
            For Each row As Object() In mCatalog.Rows("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite~_%' ESCAPE '~' ORDER BY name")
                List.Add(New Table(mCatalog, CStr(row(0))))
            Next
        End Sub

        ''' <summary>
        ''' Creates the table from its columns and keys.
        ''' </summary>
        Public Sub Append(ByVal Item As Table)
            mCatalog.Execute(Table.CreateSql(Item.Name, Item.Columns.List, Item.Keys.List))
            Item.Catalog = mCatalog
        End Sub

        Protected Overrides Sub Drop(ByVal Item As Table)
            mCatalog.Execute("DROP TABLE " & Quote(Item.Name))
        End Sub

    End Class

    Public Class Table

        ''' <summary>
        ''' Nothing until the table is appended to, or read from, a catalog.
        ''' </summary>
        Friend Catalog As Catalog
        Private mName As String

        Public ReadOnly Property Columns As Columns
        Public ReadOnly Property Keys As Keys
        Public ReadOnly Property Indexes As Indexes

        Public Sub New()
            Columns = New Columns(Me)
            Keys = New Keys(Me)
            Indexes = New Indexes(Me)
        End Sub

        Friend Sub New(ByVal oCatalog As Catalog, ByVal sName As String)
            Me.New()
            Catalog = oCatalog
            mName = sName
        End Sub

        ''' <summary>
        ''' Setting the name of a table in the catalog renames that table, with its indexes.
        ''' </summary>
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                If Catalog IsNot Nothing Then
                    Dim oldIndexes As List(Of Index) = Indexes.Cast(Of Index).Where(Function(i) Not i.PrimaryKey).ToList()
                    Catalog.Execute("ALTER TABLE " & Quote(mName) & " RENAME TO " & Quote(value))
                    For Each idx As Index In oldIndexes
                        Catalog.Execute("DROP INDEX " & Quote(idx.SqliteName))
                        Catalog.Execute(idx.CreateSql(value))
                    Next
                End If
                mName = value
            End Set
        End Property

        Friend Shared Function CreateSql(ByVal sName As String, ByVal oColumns As List(Of Column), ByVal oKeys As List(Of Key)) As String
            Dim parts As IEnumerable(Of String) = oColumns.Select(Function(c) c.Definition).Concat(oKeys.Select(Function(k) k.Definition))
            Return "CREATE TABLE " & Quote(sName) & " (" & String.Join(", ", parts) & ")"
        End Function

        ''' <summary>
        ''' Rebuilds the table with the given keys, keeping its columns, rows and indexes. Nothing
        ''' changes when it fails.
        ''' </summary>
        Friend Sub Rebuild(ByVal oKeys As List(Of Key))
            Dim sTemp As String = "~tmp" & mName
            Dim indexSql As List(Of Object()) = Catalog.Rows("SELECT sql FROM sqlite_master WHERE type = 'index' AND tbl_name = @p0 AND sql IS NOT NULL", mName)
            Dim oColumns As List(Of Column) = Columns.Cast(Of Column).ToList()
            Catalog.Execute("PRAGMA foreign_keys = OFF")
            Catalog.Execute("BEGIN")
            Try
                Catalog.Execute(CreateSql(sTemp, oColumns, oKeys))
                Catalog.Execute("INSERT INTO " & Quote(sTemp) & " SELECT * FROM " & Quote(mName))
                Catalog.Execute("DROP TABLE " & Quote(mName))
                Catalog.Execute("ALTER TABLE " & Quote(sTemp) & " RENAME TO " & Quote(mName))
                For Each row As Object() In indexSql
                    Catalog.Execute(CStr(row(0)))
                Next
                If Catalog.Rows("PRAGMA foreign_key_check(" & Quote(mName) & ")").Count > 0 Then
                    Err.Raise(-2147467259, "ADOX", "Some rows of " & mName & " do not meet the relationship.")
                End If
                Catalog.Execute("COMMIT")
            Catch
                Catalog.Execute("ROLLBACK")
                Throw
            Finally
                Catalog.Execute("PRAGMA foreign_keys = ON")
            End Try
        End Sub

    End Class

    Public Class Column

        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property DefinedSize As Integer
        Public Property Attributes As ColumnAttributesEnum
        Public Property ParentCatalog As Catalog
        Public Property RelatedColumn As String

        ''' <summary>
        ''' The type and default as the database declares them, for a column read from it.
        ''' </summary>
        Friend DeclaredType As String
        Friend DefaultValue As String
        Private ReadOnly mProperties As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Properties(ByVal Name As String) As [Property]
            Get
                If Not mProperties.ContainsKey(Name) Then mProperties(Name) = New [Property]
                Return mProperties(Name)
            End Get
        End Property

        Friend Function Definition() As String
            Dim sType As String = DeclaredType
            Dim sDefault As String = DefaultValue
            If sType Is Nothing Then
                sType = [Enum].GetName(GetType(DataTypeEnum), Type)
                sType = If(sType Is Nothing, "NUMERIC", sType.Substring(2)) & If(DefinedSize > 0, "(" & DefinedSize & ")", "")
                If Type = DataTypeEnum.adBoolean Then sDefault = "0"
            End If
            Return Quote(Name) & " " & sType & If((Attributes And ColumnAttributesEnum.adColNullable) = 0, " NOT NULL", "") &
                If(sDefault Is Nothing, "", " DEFAULT " & sDefault)
        End Function

    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

    ''' <summary>
    ''' The columns of a table, key or index. Those of a table in a catalog live in the database.
    ''' </summary>
    Public Class Columns
        Inherits NamedItems(Of Column)

        Private ReadOnly mTable As Table

        Friend Sub New(Optional ByVal oTable As Table = Nothing)
            MyBase.New(Function(c) c.Name)
            mTable = oTable
        End Sub

        Protected Overrides Sub Load()
            If mTable Is Nothing OrElse mTable.Catalog Is Nothing Then Exit Sub
            List.Clear()
            For Each row As Object() In mTable.Catalog.Rows("SELECT name, type, ""notnull"", dflt_value FROM pragma_table_info(@p0)", mTable.Name)
                List.Add(New Column With {.Name = CStr(row(0)), .DeclaredType = CStr(row(1)),
                    .Attributes = If(CLng(row(2)) = 0, ColumnAttributesEnum.adColNullable, 0),
                    .DefaultValue = If(TypeOf row(3) Is DBNull, Nothing, CStr(row(3)))})
            Next
        End Sub

        ''' <summary>
        ''' Takes a Column or a column name. On a table in a catalog, adds the column to it.
        ''' </summary>
        Public Sub Append(ByVal Item As Object)
            Dim col As Column = If(TypeOf Item Is Column, DirectCast(Item, Column), New Column With {.Name = CStr(Item)})
            If mTable IsNot Nothing AndAlso mTable.Catalog IsNot Nothing Then
                mTable.Catalog.Execute("ALTER TABLE " & Quote(mTable.Name) & " ADD COLUMN " & col.Definition)
            Else
                List.Add(col)
            End If
        End Sub

    End Class

    Public Class Key

        Public Property Name As String
        Public Property Type As KeyTypeEnum
        Public Property RelatedTable As String
        Public Property DeleteRule As RuleEnum
        Public ReadOnly Property Columns As New Columns

        Friend Function Definition() As String
            If Type = KeyTypeEnum.adKeyPrimary Then Return "CONSTRAINT " & Quote(Name) & " PRIMARY KEY (" & QuoteAll(Columns) & ")"
            Return "CONSTRAINT " & Quote(Name) & " FOREIGN KEY (" & QuoteAll(Columns) & ") REFERENCES " & Quote(RelatedTable) &
                " (" & String.Join(", ", Columns.List.Select(Function(c) Quote(c.RelatedColumn))) & ")" &
                If(DeleteRule = RuleEnum.adRICascade, " ON DELETE CASCADE", "")
        End Function

    End Class

    ''' <summary>
    ''' A table's primary key and foreign keys. Those of a table in a catalog live in the database,
    ''' under the names its CREATE TABLE statement gives them.
    ''' </summary>
    Public Class Keys
        Inherits NamedItems(Of Key)

        Private ReadOnly mTable As Table

        Friend Sub New(ByVal oTable As Table)
            MyBase.New(Function(k) k.Name)
            mTable = oTable
        End Sub

        Protected Overrides Sub Load()
            If mTable.Catalog Is Nothing Then Exit Sub
            List.Clear()
            Dim oCatalog As Catalog = mTable.Catalog
            Dim sCreate As String = CStr(oCatalog.Rows("SELECT sql FROM sqlite_master WHERE type = 'table' AND name = @p0", mTable.Name)(0)(0))
            Dim pkColumns As List(Of Object()) = oCatalog.Rows("SELECT name FROM pragma_table_info(@p0) WHERE pk > 0 ORDER BY pk", mTable.Name)
            If pkColumns.Count > 0 Then
                Dim names As List(Of String()) = ConstraintNames(sCreate, "PRIMARY\s+KEY")
                Dim pk As New Key With {.Type = KeyTypeEnum.adKeyPrimary, .Name = If(names.Count > 0, names(0)(0), "PrimaryKey")}
                For Each row As Object() In pkColumns
                    pk.Columns.Append(CStr(row(0)))
                Next
                List.Add(pk)
            End If
            Dim fkNames As List(Of String()) = ConstraintNames(sCreate, "FOREIGN\s+KEY")
            Dim fk As Key = Nothing
            Dim lastId As Long = -1
            For Each row As Object() In oCatalog.Rows("SELECT id, ""table"", ""from"", ""to"", on_delete FROM pragma_foreign_key_list(@p0) ORDER BY id, seq", mTable.Name)
                If CLng(row(0)) <> lastId Then
                    lastId = CLng(row(0))
                    ' A key is known by the name given before its first column, else by its tables.
                    Dim named As String() = fkNames.FirstOrDefault(Function(n) String.Equals(n(1), CStr(row(2)), StringComparison.OrdinalIgnoreCase))
                    fkNames.Remove(named)
                    fk = New Key With {.Type = KeyTypeEnum.adKeyForeign, .RelatedTable = CStr(row(1)),
                        .Name = If(named Is Nothing, CStr(row(1)) & mTable.Name, named(0)),
                        .DeleteRule = If(CStr(row(4)) = "CASCADE", RuleEnum.adRICascade, 0)}
                    List.Add(fk)
                End If
                fk.Columns.List.Add(New Column With {.Name = CStr(row(2)), .RelatedColumn = CStr(row(3))})
            Next
        End Sub

        ''' <summary>
        ''' Adds the key; on a table in a catalog, by rebuilding the table. The key's own Type
        ''' counts, as with ADO when a Key object is given.
        ''' </summary>
        Public Sub Append(ByVal Item As Key, Optional ByVal Type As KeyTypeEnum = KeyTypeEnum.adKeyPrimary)
            Load()
            List.Add(Item)
            If mTable.Catalog IsNot Nothing Then mTable.Rebuild(List)
        End Sub

        Protected Overrides Sub Drop(ByVal Item As Key)
            List.Remove(Item)
            mTable.Rebuild(List)
        End Sub

    End Class

    Public Class Index

        Public Property Name As String
        Public Property PrimaryKey As Boolean
        Public Property IndexNulls As AllowNullsEnum
        Public ReadOnly Property Columns As New Columns

        Friend SqliteName As String
        Friend Unique As Boolean

        Friend Function CreateSql(ByVal sTable As String) As String
            Return "CREATE " & If(Unique, "UNIQUE ", "") & "INDEX " & Quote(sTable & "." & Name) & " ON " & Quote(sTable) & " (" & QuoteAll(Columns) & ")"
        End Function

    End Class

    ''' <summary>
    ''' The indexes of a table in a catalog: its primary key, then the indexes made on it.
    ''' </summary>
    Public Class Indexes
        Inherits NamedItems(Of Index)

        Private ReadOnly mTable As Table

        Friend Sub New(ByVal oTable As Table)
            MyBase.New(Function(i) i.Name)
            mTable = oTable
        End Sub

        Protected Overrides Sub Load()
            List.Clear()
            For Each key As Key In mTable.Keys
                If key.Type = KeyTypeEnum.adKeyPrimary Then
                    Dim pk As New Index With {.Name = key.Name, .PrimaryKey = True}
                    pk.Columns.List.AddRange(key.Columns.List)
                    List.Add(pk)
                End If
            Next
            Dim sPrefix As String = mTable.Name & "."
            For Each row As Object() In mTable.Catalog.Rows("SELECT name, ""unique"" FROM pragma_index_list(@p0) WHERE origin = 'c'", mTable.Name)
                Dim sName As String = CStr(row(0))
                Dim idx As New Index With {.SqliteName = sName, .Unique = CLng(row(1)) <> 0,
                    .Name = If(sName.StartsWith(sPrefix, StringComparison.OrdinalIgnoreCase), sName.Substring(sPrefix.Length), sName)}
                For Each col As Object() In mTable.Catalog.Rows("SELECT name FROM pragma_index_info(@p0) ORDER BY seqno", sName)
                    idx.Columns.Append(CStr(col(0)))
                Next
                List.Add(idx)
            Next
        End Sub

        ''' <summary>
        ''' A primary-key index becomes the table's primary key; any other is made on the table.
        ''' </summary>
        Public Sub Append(ByVal Item As Index)
            If Item.PrimaryKey Then
                Dim pk As New Key With {.Name = Item.Name, .Type = KeyTypeEnum.adKeyPrimary}
                pk.Columns.List.AddRange(Item.Columns.List)
                mTable.Keys.Append(pk)
            Else
                mTable.Catalog.Execute(Item.CreateSql(mTable.Name))
            End If
        End Sub

        Protected Overrides Sub Drop(ByVal Item As Index)
            If Item.PrimaryKey Then
                mTable.Keys.Delete(Item.Name)
            Else
                mTable.Catalog.Execute("DROP INDEX " & Quote(Item.SqliteName))
            End If
        End Sub

    End Class

    Public Class View
        Public Property Name As String
    End Class

    Public Class Procedure
        Public Property Name As String
    End Class

    ''' <summary>
    ''' The saved queries, each a SQLite view.
    ''' </summary>
    Public Class Views
        Inherits NamedItems(Of View)

        Private ReadOnly mCatalog As Catalog

        Friend Sub New(ByVal oCatalog As Catalog)
            MyBase.New(Function(v) v.Name)
            mCatalog = oCatalog
        End Sub

        Protected Overrides Sub Load()
            List.Clear()
            For Each row As Object() In mCatalog.Rows("SELECT name FROM sqlite_master WHERE type = 'view' ORDER BY name")
                List.Add(New View With {.Name = CStr(row(0))})
            Next
        End Sub

        ''' <summary>
        ''' Saves a query from the command's text.
        ''' </summary>
        Public Sub Append(ByVal Name As String, ByVal Command As ADODB.Command)
            mCatalog.Execute("CREATE VIEW " & Quote(Name) & " AS " & Command.CommandText)
        End Sub

        Protected Overrides Sub Drop(ByVal Item As View)
            mCatalog.Execute("DROP VIEW " & Quote(Item.Name))
        End Sub

    End Class

End Namespace
