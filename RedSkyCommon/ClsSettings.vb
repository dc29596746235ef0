''' <summary>
''' The user's saved settings, kept as two lines (database path, then Access password) in
''' Settings.txt in ClsGlobal.GetAppDataPath(). Both are "" until something was saved.
''' </summary>
Public Class ClsSettings

    Public Property Database As String = ""
    Public Property AccessPassword As String = ""

    Private ReadOnly Property FilePath As String
        Get
            Return ClsGlobal.GetAppDataPath() & "Settings.txt"
        End Get
    End Property

    Public Sub Load()
        If Not File.Exists(FilePath) Then Exit Sub
        Dim asLines() As String = File.ReadAllLines(FilePath)
        If asLines.Length > 0 Then Database = asLines(0)
        If asLines.Length > 1 Then AccessPassword = asLines(1)
    End Sub

    Public Sub Save()
        File.WriteAllLines(FilePath, New String() {Database, AccessPassword})
    End Sub

End Class
