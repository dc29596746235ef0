<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test databases, each with its own settings folder, and queries on them.
''' </summary>
Friend Module TestSupport

    Friend Function NewFolder() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "AccessUpdateTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sPath)
        Return sPath
    End Function

    ''' <summary>
    ''' A new SQLite database file made by the given statements, and a connection to it. The
    ''' user's application data (ClsGlobal.GetAppDataPath) moves to a new folder too.
    ''' </summary>
    Friend Function NewDatabase(ByRef conn As ADODB.Connection, ByVal ParamArray statements() As String) As String
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
        Dim sFile As String = Path.Combine(NewFolder(), "RedSky.mdb")
        File.WriteAllBytes(sFile, New Byte() {})
        conn = New ADODB.Connection
        conn.Open(sFile)
        For Each sSql As String In statements
            conn.Execute(sSql)
        Next
        Return sFile
    End Function

    ''' <summary>
    ''' The first value of a query's first row, as text; "" for Null or no row.
    ''' </summary>
    Friend Function Scalar(ByVal conn As ADODB.Connection, ByVal sSql As String) As String
        Dim rs As New ADODB.Recordset
        rs.Open(sSql, conn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockBatchOptimistic, 1)
        Return If(rs.EOF, "", rs.Fields(0).Value.ToString())
    End Function

End Module

''' <summary>
''' Closes each message box that the code under test shows on this thread, and counts them.
''' </summary>
Friend Class MessageBoxCloser
    Implements IDisposable

    Private WithEvents mTimer As New Timer With {.Interval = 50}
    Public Count As Integer

    Public Sub New()
        mTimer.Start()
    End Sub

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
            Count += 1
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub

End Class
