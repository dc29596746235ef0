''' <summary>
''' ClsADOX's catalog work on a SQLite file, called as the upgrade calls it.
''' </summary>
Public Class ClsADOXTests
    Implements IDisposable

    ''' <summary>
    ''' Dispose disposes this and then asserts that its Count is zero, so every test ends by
    ''' checking it.
    ''' </summary>
    Private ReadOnly mCloser As New MessageBoxCloser
    Private ReadOnly mADOX As New ClsADOX
    Private mConn As ADODB.Connection

    ''' <summary>
    ''' Each test calls this first. It builds the database from the given statements and sets the
    ''' shared GobjConn and logFile before OpenCatalog is called. The StreamWriter overwrites
    ''' DBUpdate.txt in the app data folder.
    ''' </summary>
    Private Sub Open(ByVal ParamArray statements() As String)
        NewDatabase(mConn, statements)
        GobjConn = mConn
        logFile = New StreamWriter(RedSkyCommon.ClsGlobal.GetAppDataPath() & "DBUpdate.txt")
        mADOX.OpenCatalog(mConn)
    End Sub

    Private Function Query(ByVal sSql As String) As String
        Return Scalar(mConn, sSql)
    End Function

    ''' <summary>
    ''' CreateIndex takes its column names as a VB Collection, so this wraps the given names in one.
    ''' </summary>
    Private Shared Function Names(ByVal ParamArray asNames() As String) As Collection
        Names = New Collection
        For Each sName As String In asNames
            Names.Add(sName)
        Next
    End Function

    ''' <summary>
    ''' xUnit calls this after each test. Closing logFile flushes and frees DBUpdate.txt for the
    ''' next test's Open.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        logFile.Close()
        mCloser.Dispose()
        Assert.Equal(0, mCloser.Count)
    End Sub

    <Fact>
    Public Sub CreateTable_GivesKeyColumnAndIndexesKeptApartPerTable()
        Open()
        mADOX.CreateTable("Farm", "ID", ADOX.DataTypeEnum.adInteger, False)
        mADOX.CreateColumn("Farm", "Name", ADOX.DataTypeEnum.adVarWChar, True, False, 50)
        mADOX.CreateTable("Year", "ID", ADOX.DataTypeEnum.adInteger, False)
        mADOX.CreateIndex("Farm", Names("Name"), "idxMain", False)
        mADOX.CreateIndex("Year", Names("ID"), "idxMain", False)
        ' Only two names are expected in the index list below, so this primary-key index adds no
        ' SQLite index of its own.
        mADOX.CreateIndex("Year", Names("ID"), "PrimaryKey", True)

        Assert.Equal("ID", Query("SELECT name FROM pragma_table_info('Farm') WHERE pk = 1"))
        Assert.Equal("ID", Query("SELECT name FROM pragma_table_info('Year') WHERE pk = 1"))
        ' The insert succeeds only because Name was created nullable, so the NULL is accepted.
        mConn.Execute("INSERT INTO Farm (ID, Name) VALUES (1, NULL)")
        ' Index names are stored as "table.index", which lets both tables have an idxMain without
        ' a clash.
        Assert.Equal("Farm.idxMain:Name,Year.idxMain:ID",
                     Query("SELECT group_concat(i.name || ':' || c.name) FROM (SELECT name FROM sqlite_master WHERE type = 'index' ORDER BY name) i JOIN pragma_index_info(i.name) c"))
        Assert.True(mADOX.FindColumn("Farm", "Name"))
        Assert.False(mADOX.FindColumn("Farm", "Nothing"))
        Assert.False(mADOX.FindTable("Nothing"))
    End Sub

    <Fact>
    Public Sub RenameTable_KeepsRowsAndIndexes()
        Open("CREATE TABLE tblPicklist (ID INTEGER, Name TEXT)", "INSERT INTO tblPicklist VALUES (1, 'a')")
        mADOX.CreateIndex("tblPicklist", Names("Name"), "idxName", False)

        mADOX.RenameTable("tblPicklist", "Picklist")

        Assert.False(mADOX.FindTable("tblPicklist"))
        Assert.Equal("a", Query("SELECT Name FROM Picklist"))
        ' The index was dropped and made again under the new table's prefix.
        Assert.Equal("Picklist.idxName", Query("SELECT group_concat(name) FROM sqlite_master WHERE type = 'index'"))
    End Sub

    <Fact>
    Public Sub AddRelationship_DeletesRowsThatBreakIt_AndRemoveAllRelationshipsDropsEachOne()
        Open("CREATE TABLE User_ (ID INTEGER PRIMARY KEY)", "INSERT INTO User_ VALUES (1)", "CREATE TABLE Group_ (ID INTEGER PRIMARY KEY)",
             "CREATE TABLE Farm (ID INTEGER PRIMARY KEY, UserID INTEGER, GroupID INTEGER)", "CREATE INDEX [Farm.idxUserID] ON Farm (UserID)",
             "INSERT INTO Farm VALUES (1, 1, NULL), (2, 99, NULL), (3, NULL, NULL)")

        ' Farm row 2 points at user 99, which does not exist, so it is removed. Row 3 has a NULL
        ' UserID, which meets the key, so it stays.
        mADOX.AddRelationship("Farm", "UserID", "User_", "ID", True, "")

        Assert.Equal("1,3", Query("SELECT group_concat(ID) FROM (SELECT ID FROM Farm ORDER BY ID)"))
        Assert.Equal("User_.ID", Query("SELECT ""table"" || '.' || ""to"" FROM pragma_foreign_key_list('Farm')"))
        Assert.Equal("Farm.idxUserID", Query("SELECT group_concat(name) FROM sqlite_master WHERE type = 'index'"))
        ' With a cascading delete rule, deleting user 1 also removes Farm row 1, which leaves only
        ' row 3.
        mConn.Execute("DELETE FROM User_")
        Assert.Equal("3", Query("SELECT group_concat(ID) FROM Farm"))
        mADOX.AddRelationship("Farm", "GroupID", "Group_", "ID", True, "")

        ' Farm now has two foreign keys, and both must be gone afterwards.
        mADOX.RemoveAllRelationships()

        Assert.Equal("0", Query("SELECT count(*) FROM pragma_foreign_key_list('Farm')"))
    End Sub

    <Fact>
    Public Sub AddRelationship_TriesOnlyOnceMore()
        ' The Null in Grp.Code makes NOT IN match no row, so the clean-up deletes nothing.
        Open("CREATE TABLE Grp (Code TEXT PRIMARY KEY)", "INSERT INTO Grp VALUES ('a'), (NULL)",
             "CREATE TABLE Farm (ID INTEGER PRIMARY KEY, Code TEXT)", "INSERT INTO Farm VALUES (1, 'a'), (2, 'b')")

        ' Row 2 still breaks the key after the clean-up, so the rebuild fails. The call must still
        ' return, with both rows kept and no key added.
        mADOX.AddRelationship("Farm", "Code", "Grp", "Code", True, "")

        Assert.Equal("1,2", Query("SELECT group_concat(ID) FROM Farm"))
        Assert.Equal("0", Query("SELECT count(*) FROM pragma_foreign_key_list('Farm')"))
    End Sub

    <Fact>
    Public Sub CreateQuery_ReplacesTheQuery_AndDeleteQueryAndRemoveAllQueriesRemoveThem()
        Open("CREATE TABLE Farm (ID INTEGER)", "INSERT INTO Farm VALUES (7)")

        mADOX.CreateQuery("qryFarm", "SELECT 1 AS n", True)
        ' The second definition replaces the first one, so qryFarm reads Farm's row and gives 7.
        mADOX.CreateQuery("qryFarm", "SELECT ID AS n FROM Farm", True)
        mADOX.CreateQuery("qryTwo", "SELECT 2 AS n", True)
        mADOX.CreateQuery("qryThree", "SELECT 3 AS n", True)
        Assert.Equal("7", Query("SELECT n FROM qryFarm"))

        mADOX.DeleteQuery("qryFarm")
        ' After qryFarm is deleted, qryTwo and qryThree are the two views that remain.
        Assert.Equal("2", Query("SELECT count(*) FROM sqlite_master WHERE type = 'view'"))
        mADOX.RemoveAllQueries()
        Assert.Equal("0", Query("SELECT count(*) FROM sqlite_master WHERE type = 'view'"))
    End Sub

End Class
