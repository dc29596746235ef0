''' <summary>
''' Reads a script file line by line. Set OpenForWriting and call CreateIt before setting
''' FileNameToOpen, which opens the file.
''' </summary>
Public Class ClsScripting

    Private mReader As StreamReader
    Private mCreate As Boolean

    Public Property OpenForWriting As Boolean

    ''' <summary>
    ''' True makes FileNameToOpen create the file when it is missing; False lets it fail.
    ''' </summary>
    Public Sub CreateIt(ByVal bCreate As Boolean)
        mCreate = bCreate
    End Sub

    Public WriteOnly Property FileNameToOpen As String
        Set(ByVal value As String)
            If mCreate Then File.AppendAllText(value, "")
            ' Callers drop the object without closing it, so the file is left free for others.
            mReader = New StreamReader(New FileStream(value, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
        End Set
    End Property

    Public Function ReadLine() As String
        Return mReader.ReadLine()
    End Function

    ''' <summary>
    ''' True once the last line has been read.
    ''' </summary>
    Public ReadOnly Property EndOfStream As Boolean
        Get
            Return mReader.EndOfStream
        End Get
    End Property

End Class
