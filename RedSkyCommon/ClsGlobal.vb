''' <summary>
''' Shared helpers for the Red Sky programs.
''' </summary>
Public Class ClsGlobal

    ''' <summary>
    ''' The program's folder under the user's application data, created if missing. It ends in a
    ''' path separator, so a file name can be appended directly.
    ''' </summary>
    Public Shared Function GetAppDataPath() As String
        Dim sPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "RedSky")
        Directory.CreateDirectory(sPath)
        Return sPath & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Shows an open-file dialog and gives back the chosen path, or "" when it is cancelled.
    ''' </summary>
    Public Shared Function OpenDialog(ByVal sFilter As String, ByVal sTitle As String, ByVal sInitialFolder As String) As String
        Using dlg As New OpenFileDialog
            dlg.Filter = sFilter
            dlg.Title = sTitle
            dlg.InitialDirectory = sInitialFolder
            If dlg.ShowDialog() = DialogResult.OK Then Return dlg.FileName
        End Using
        Return ""
    End Function

End Class
