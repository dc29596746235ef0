''' <summary>
''' Saves settings that point at a new database with an empty Version table and clears the
''' command-line database, then shows the upgrade form under a message box closer and checks its
''' labels, the shown path, the global connection and the single backup.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_OpensTheSavedDatabaseAndBacksItUp()
        Dim conn As ADODB.Connection = Nothing
        Dim sDatabase As String = NewDatabase(conn, "CREATE TABLE Version (ID INTEGER)")
        Dim saved As New RedSkyCommon.ClsSettings With {.Database = sDatabase}
        saved.Save()
        GsCommandLineDB = ""

        Using closer As New MessageBoxCloser, form As New FrmAccessUpdate
            form.Show()
            Assert.Equal(0, closer.Count)
            Assert.Equal("Connect to Red Sky Database...", form.LblProgress(0).Text)
            Assert.Equal("Add Relationships...", form.LblProgress(9).Text)
            Assert.All(form.LblProgress, Sub(label) Assert.EndsWith("...", label.Text))
            Assert.Equal(sDatabase, form.TxtDatabase.Text)
        End Using

        ' After the form closes, GobjConn must be open on the saved database, whose Version table
        ' has no rows, so the count is "0".
        Assert.Equal("0", Scalar(GobjConn, "SELECT count(*) FROM Version"))
        ' NewDatabase gave the file a fresh folder, so exactly one backup matching this pattern
        ' proves the form backed it up once.
        Assert.Single(Directory.GetFiles(Path.GetDirectoryName(sDatabase), "RedSky.mdb*.bak"))
    End Sub

End Class
