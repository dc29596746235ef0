''' <summary>
''' The whole upgrade, run on small scripts that each test writes where the program reads them.
''' The shipped scripts are put back afterwards.
''' </summary>
Public Class UpgradeTests
    Implements IDisposable

    ''' <summary>
    ''' The program reads its scripts from this folder, so each test overwrites them here.
    ''' </summary>
    Private ReadOnly mFolder As String = AccessUpdate.My.MyProject.Application.Info.DirectoryPath
    ''' <summary>
    ''' The shipped text of each script, keyed by file name, which Dispose writes back.
    ''' </summary>
    Private ReadOnly mShipped As New Dictionary(Of String, String)
    Private mConn As ADODB.Connection

    ''' <summary>
    ''' It makes one view, NewQuery, over Farm, and the first test expects "2.0" as the version the
    ''' upgrade records.
    ''' </summary>
    Private Shared ReadOnly QueriesScript As String() = {"Queries", "2.0", "", "---", "NewQuery", "Text", "SELECT ID", "FROM Farm"}
    ''' <summary>
    ''' There are two table blocks, Farm and Year, each after "---". The first test checks their
    ''' primary keys, the idxNotes and idxFarmID indexes, and Head stored as SmallInt.
    ''' </summary>
    Private Shared ReadOnly TablesScript As String() = {"",
        "---", "Farm", "", "", "", "ID,4,0,,False,True", "Notes,10,50,,True,False", "Head,3,0,,False,False", "******", "", "", "idxNotes,Notes", "",
        "---", "Year", "", "", "", "ID,4,0,,False,True", "FarmID,4,0,,False,False", "******", "", "", "idxFarmID,FarmID,x,False,<>", ""}

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts from these two scripts.
    ''' </summary>
    Public Sub New()
        For Each sName As String In {"RedSkyQueries.txt", "RedSkyTables.txt"}
            mShipped(sName) = File.ReadAllText(Path.Combine(mFolder, sName))
        Next
        File.WriteAllLines(Path.Combine(mFolder, "RedSkyQueries.txt"), QueriesScript)
        File.WriteAllLines(Path.Combine(mFolder, "RedSkyTables.txt"), TablesScript)
    End Sub

    ''' <summary>
    ''' Dispose runs even when a test fails, and it also brings back a script that a test deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each shipped As KeyValuePair(Of String, String) In mShipped
            File.WriteAllText(Path.Combine(mFolder, shipped.Key), shipped.Value)
        Next
    End Sub

    Private Function Upgrade() As Boolean
        ' DoUpgrade works on GobjConn, so it must point at this test's database first.
        GobjConn = mConn
        ' The closer shuts any message box DoUpgrade shows, so a modal box cannot hang the test.
        Using New MessageBoxCloser
            Return DoUpgrade()
        End Using
    End Function

    Private Function Query(ByVal sSql As String) As String
        Return Scalar(mConn, sSql)
    End Function

    <Fact>
    Public Sub Upgrade_DoesEveryStep_AndAddsTheVersionOnce()
        NewDatabase(mConn,
            "CREATE TABLE Version (ID INTEGER PRIMARY KEY, Version TEXT, Comments TEXT)",
            "INSERT INTO Version VALUES (14, '1.0', 'old')",
            "CREATE TABLE User_ (ID INTEGER PRIMARY KEY)",
            "INSERT INTO User_ VALUES (1)",
            "CREATE TABLE Farm (ID INTEGER PRIMARY KEY, UserID INTEGER)",
            "INSERT INTO Farm VALUES (1, 1), (2, 99)",
            "CREATE VIEW OldQuery AS SELECT ID FROM Farm",
            "CREATE TABLE zsysSynchModifications (ID INTEGER PRIMARY KEY, TableName TEXT)",
            "INSERT INTO zsysSynchModifications VALUES (1, 'AustraliaLocations'), (2, 'Farm')",
            "CREATE TABLE ImportDynamicFieldsTable (ID INTEGER)", "CREATE TABLE AustraliaLocations (ID INTEGER)",
            "CREATE TABLE Format (ID INTEGER)", "CREATE TABLE GridReport (ID INTEGER)", "CREATE TABLE ToolTip (ID INTEGER)",
            "CREATE TABLE tblPicklist (ID INTEGER)", "CREATE TABLE tblPicklistHeader (ID INTEGER)")

        Assert.True(Upgrade())

        ' OldQuery is gone; only the script's view remains.
        Assert.Equal("NewQuery", Query("SELECT group_concat(name) FROM sqlite_master WHERE type = 'view'"))
        Assert.Equal("ID", Query("SELECT name FROM pragma_table_info('Year') WHERE pk = 1"))
        Assert.Equal("FarmID", Query("SELECT name FROM pragma_index_info('Year.idxFarmID')"))
        Assert.Equal("Notes", Query("SELECT name FROM pragma_index_info('Farm.idxNotes')"))
        Assert.Equal("SmallInt", Query("SELECT type FROM pragma_table_info('Farm') WHERE name = 'Head'"))
        ' This insert succeeds only if the upgrade added Notes and it accepts Null.
        mConn.Execute("INSERT INTO Farm (ID, UserID, Notes) VALUES (3, 1, NULL)")
        ' The five listed old tables are expected to be dropped, and tblPicklist and
        ' tblPicklistHeader to appear as Picklist and PicklistHeader.
        Assert.Equal("Farm,Picklist,PicklistHeader,User_,Version,Year,zsysSynchModifications",
                     Query("SELECT group_concat(name) FROM (SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name)"))
        ' The new row's ID is one past the old maximum of 14.
        Assert.Equal("15|2.0", Query("SELECT ID || '|' || Version FROM Version WHERE ID = (SELECT max(ID) FROM Version)"))
        ' The AustraliaLocations entry goes along with its table.
        Assert.Equal("Farm", Query("SELECT group_concat(TableName) FROM zsysSynchModifications"))
        ' Farm row 2 pointed at user 99, who does not exist, so only row 1 and the newly inserted
        ' row 3 remain.
        Assert.Equal("1,3", Query("SELECT group_concat(ID) FROM Farm"))
        Assert.Equal("1,3", Query("SELECT group_concat(ID) FROM (SELECT ID FROM NewQuery ORDER BY ID)"))
        Assert.Equal("User_.ID", Query("SELECT ""table"" || '.' || ""to"" FROM pragma_foreign_key_list('Farm')"))
        Assert.Equal("Farm.ID", Query("SELECT ""table"" || '.' || ""to"" FROM pragma_foreign_key_list('Year')"))
        Dim sLog As String = File.ReadAllText(RedSkyCommon.ClsGlobal.GetAppDataPath() & "DBUpdate.txt")
        Assert.Contains("Created Table - Year", sLog)

        ' A second run still succeeds and leaves two Version rows, the old one and the new one.
        Assert.True(Upgrade())
        Assert.Equal("2", Query("SELECT count(*) FROM Version"))
    End Sub

    <Fact>
    Public Sub Upgrade_FailsWithoutAVersionTable_OrWithoutTheQueriesScript()
        NewDatabase(mConn, "CREATE TABLE Farm (ID INTEGER PRIMARY KEY, UserID INTEGER)")
        ' There is no Version table, so the upgrade must fail.
        Assert.False(Upgrade())

        ' This gives a fresh database and settings folder, replacing mConn.
        NewDatabase(mConn, "CREATE TABLE Version (ID INTEGER PRIMARY KEY, Version TEXT, Comments TEXT)", "INSERT INTO Version VALUES (14, '1.0', 'old')")
        File.Delete(Path.Combine(mFolder, "RedSkyQueries.txt"))
        Assert.False(Upgrade())
        ' The failed run left the Version table with only its one old row.
        Assert.Equal("1", Query("SELECT count(*) FROM Version"))
    End Sub

End Class
