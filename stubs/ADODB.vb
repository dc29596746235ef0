' Stand-in for ADO (ADODB), a COM library over the Jet engine: there is no COM and no Jet here.
' It holds only the members that the program calls and hands the work to SQLite through
' Mono.Data.Sqlite: the database file that the program opens is a SQLite database file.
' What it does not do: the Jet password in Provider means nothing to SQLite and is ignored;
' cursor location, cursor and lock types are taken and ignored (a Recordset reads all its rows on
' Open); OpenSchema knows only the foreign-key schema.
Namespace ADODB

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenKeyset = 1
    End Enum

    Public Enum LockTypeEnum
        adLockBatchOptimistic = 4
    End Enum

    Public Enum SchemaEnum
        adSchemaForeignKeys = 27
    End Enum

    Public Enum CommandTypeEnum
        adCmdText = 1
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection

        Public Property CursorLocation As CursorLocationEnum
        Public Property Provider As String

        Friend Sqlite As SqliteConnection

        ''' <summary>
        ''' Opens an existing SQLite file; a missing file fails, as it does with Jet.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String)
            Sqlite = New SqliteConnection("Data Source=" & ConnectionString & ";FailIfMissing=True")
            Sqlite.Open()
            ' Relationships are enforced, as Jet does. Renames leave saved queries as they are.
            Execute("PRAGMA foreign_keys = ON; PRAGMA legacy_alter_table = ON")
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(Sqlite IsNot Nothing AndAlso Sqlite.State = Data.ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Execute(ByVal CommandText As String)
            Using cmd As SqliteCommand = Sqlite.CreateCommand()
                cmd.CommandText = CommandText
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' The rows of a query whose values are given as parameters @p0, @p1, ...
        ''' </summary>
        Friend Function Rows(ByVal sSql As String, ByVal ParamArray values() As Object) As List(Of Object())
            Rows = New List(Of Object())
            Using cmd As SqliteCommand = Sqlite.CreateCommand()
                cmd.CommandText = sSql
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & i, values(i)))
                Next
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim aoRow(reader.FieldCount - 1) As Object
                        reader.GetValues(aoRow)
                        Rows.Add(aoRow)
                    End While
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The database's foreign keys: one row for each column of each key.
        ''' </summary>
        Public Function OpenSchema(ByVal Schema As SchemaEnum) As Recordset
            OpenSchema = New Recordset
            OpenSchema.Open("SELECT f.""table"" AS PK_TABLE_NAME, f.""to"" AS PK_COLUMN_NAME, m.name AS FK_TABLE_NAME, f.""from"" AS FK_COLUMN_NAME " &
                            "FROM sqlite_master m JOIN pragma_foreign_key_list(m.name) f WHERE m.type = 'table'", Me, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
        End Function

    End Class

    Public Class Field
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal oValue As Object)
            Value = oValue
        End Sub
    End Class

    ''' <summary>
    ''' Reads every row of its query on Open; the current row is the first.
    ''' </summary>
    Public Class Recordset

        Private mRows As New List(Of Object())

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum, ByVal Options As Integer)
            mRows = ActiveConnection.Rows(Source)
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return mRows.Count = 0
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Index As Integer) As Field
            Get
                Return New Field(mRows(0)(Index))
            End Get
        End Property

        Public Sub Close()
            mRows.Clear()
        End Sub

    End Class

    Public Class Command

        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public Property CommandType As CommandTypeEnum

        Public Sub Execute()
            ActiveConnection.Execute(CommandText)
        End Sub

    End Class

End Namespace
