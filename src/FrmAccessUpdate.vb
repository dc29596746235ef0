' A form that runs a one-off upgrade of an Access database and shows its progress as ten labelled
' steps. On load it names the steps and calls connectToDB. connectToDB picks a database path from
' the command line, the saved settings, a file dialog or a default file. It then copies the file
' to a timestamped backup and opens the shared ADO connection GobjConn. The Update button checks
' that two script files exist and then calls DoUpgrade, and Boldlabel redraws the step list. When
' the command line contains "immediate", the update starts without a click.
Imports RedSkyCommon
Imports RedSkyCommon.ClsGlobal
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class FrmAccessUpdate
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Slot i of Picture1 holds the icon for the step in slot i of LblProgress. Boldlabel walks
	''' both arrays together, so they must stay the same length, indices 0 to 9.
	''' </summary>
	Public Picture1(9) As PictureBox
	Public LblProgress(9) As Label

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' The arrays are filled after InitializeComponent because the designer controls they point
		' to exist only from then on.
		InitializePicture1()
		InitializeLblProgress()
	End Sub
	
	Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Me.Dispose(True)
    End Sub

	Public Sub InitializePicture1()
		Picture1(9) = _Picture1_9
		Picture1(8) = _Picture1_8
		Picture1(7) = _Picture1_7
		Picture1(6) = _Picture1_6
		Picture1(5) = _Picture1_5
		Picture1(4) = _Picture1_4
		Picture1(0) = _Picture1_0
		Picture1(1) = _Picture1_1
		Picture1(2) = _Picture1_2
		Picture1(3) = _Picture1_3
	End Sub
	
	Public Sub InitializeLblProgress()
		LblProgress(9) = _lblProgress_9
		LblProgress(8) = _lblProgress_8
		LblProgress(7) = _lblProgress_7
		LblProgress(6) = _lblProgress_6
		LblProgress(5) = _lblProgress_5
		LblProgress(4) = _lblProgress_4
		LblProgress(0) = _lblProgress_0
		LblProgress(1) = _lblProgress_1
		LblProgress(2) = _lblProgress_2
		LblProgress(3) = _lblProgress_3
	End Sub
	
	''' <summary>
	''' Returns True only when every step through opening the connection succeeds. On any error it
	''' shows the message and returns False. Both paths restore the cursor saved at entry.
	''' </summary>
	Private Function connectToDB() As Boolean
		Dim sDatabase As String
        connectToDB = False
        On Error GoTo ErrLabel
        Dim sCSR As Cursor

        sCSR = Cursor
        Cursor = Cursors.WaitCursor

        Settings = New ClsSettings

        'Attempt the use of the command line parameter if any.
        If Microsoft.VisualBasic.Command.Length > 0 Then
            'Extract database after comma.
            If Microsoft.VisualBasic.Command.Contains(",") Then
                ' For a command line such as "x, C:\Data\RedSky.mdb", only the second
                ' comma-separated piece becomes GsCommandLineDB. Any text after a further comma is
                ' dropped.
                GsCommandLineDB = Microsoft.VisualBasic.Command.Split(","c)(1).Trim
            End If
        End If

        Settings.Load()

        If GobjConn IsNot Nothing AndAlso GobjConn.State = ADODB.ObjectStateEnum.adStateOpen Then GobjConn.Close()
        GobjConn = New ADODB.Connection
        With GobjConn
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' If building the provider string from Settings.AccessPassword raises an error,
            ' control jumps to ErrEncrypted and a fixed password is used instead. The general
            ' handler is then put back.
            On Error GoTo ErrEncrypted
            .Provider = "Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=" & Settings.AccessPassword
            GoTo AfterEncrypted
ErrEncrypted:
            On Error GoTo ErrLabel
            .Provider = "Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password='<ACCESS_DB_PASSWORD>'"
AfterEncrypted:

            ' Path order: the command-line database first, then the settings path. A dialog is
            ' shown if that file is missing, and the default RedSky.mdb in the application's
            ' Database folder is the last resort.
            If GsCommandLineDB.Length > 0 Then
                sDatabase = GsCommandLineDB
            Else
                sDatabase = Settings.Database
            End If

            On Error GoTo ErrLabel

            'Check if the database exists
            If Dir(sDatabase).Length = 0 Then
                MessageBox.Show("Cannot find database: " & sDatabase, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                ' findDatabase ends the whole process when the chosen path has no file, so
                ' execution continues here only with a file the user picked.
                sDatabase = findDatabase()
                Settings.Database = sDatabase.Trim
            End If
            If Dir(sDatabase).Length = 0 Then
                sDatabase = My.Application.Info.DirectoryPath & "\Database\RedSky.mdb"
            End If
            If sDatabase.Trim = "" Then
                sDatabase = My.Application.Info.DirectoryPath & "\Database\RedSky.mdb"
            End If

            If Dir(sDatabase).Length = 0 Then
                MessageBox.Show("Cannot find database: " & sDatabase, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                sDatabase = findDatabase()
                Settings.Database = sDatabase
            End If
            TxtDatabase.Text = sDatabase

            On Error GoTo ErrLabel
            'Strip any trailing zeros.
            If Asc(sDatabase.Substring(sDatabase.Length - Math.Min(sDatabase.Length, 1))(0)) = 0 Then
                sDatabase = sDatabase.Substring(0, sDatabase.Length - 1)
            End If

            ' The backup name is the full database path with a dd-MM-yy_HH_mm_ss timestamp and
            ' ".bak" appended. For C:\RedSky.mdb this gives C:\RedSky.mdb, then
            ' day-month-year_hour_minute_second, then .bak.
            If Dir(sDatabase.Trim & Date.Now.ToString("dd-MM-yy_HH_mm_ss") & ".bak").Length > 0 Then
                IO.File.Delete(sDatabase.Trim & Date.Now.ToString("dd-MM-yy_HH_mm_ss") & ".bak")
            End If

            ' The copy is made before Open, so the backup holds the file as it was before any
            ' upgrade step touches it.
            IO.File.Copy(sDatabase.Trim, sDatabase.Trim & Date.Now.ToString("dd-MM-yy_HH_mm_ss") & ".bak")

            .Open(sDatabase)
            SbStatusBar.Text = "Red Sky Database opened: " & sDatabase
            ' This saves the settings, including any new path set after a dialog choice, so the
            ' next run starts from that path.
            Settings.Save()
        End With

        connectToDB = True
' Both the success path and the error path pass through here, so the cursor is always restored.
ExitHere:
        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = sCSR
        Exit Function
ErrLabel:
        Cursor = Cursors.Default
        MessageBox.Show(Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "Module: Startup", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        GoTo ExitHere
        Resume Next
	End Function
	
	''' <summary>
	''' Shows an .mdb file dialog that starts in the application folder. If no existing file comes
	''' back, the process exits with code 0.
	''' </summary>
	Private Function findDatabase() As String
        findDatabase = String.Empty
        On Error GoTo ErrLabel
        findDatabase = OpenDialog("Microsoft Access (.mdb)|*.mdb", "Find Database", My.Application.Info.DirectoryPath)
        If Dir(findDatabase).Length = 0 Or findDatabase.Length = 0 Then
            Environment.Exit(0)
        End If
ExitHere:
        Exit Function
ErrLabel:
        Me.Cursor = System.Windows.Forms.Cursors.Default
        MessageBox.Show(Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "Module: Startup", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        GoTo ExitHere
        Resume Next
    End Function

    ''' <summary>
    ''' Given the index of the current step, earlier labelled steps get image 0, the current step
    ''' gets image 1 and bold text, and later steps get image 2. For example, index 3 gives image 0
    ''' to steps 0–2, bold to step 3 and image 2 to steps 4–9. Labels with empty text get no image.
    ''' </summary>
    Public Sub Boldlabel(ByVal iLabelIndex As Integer)
        For i As Integer = 0 To LblProgress.Length - 1
            If LblProgress(i).Text > "" Then
                If i < iLabelIndex Then
                    LblProgress(i).Font = VB6.FontChangeBold(LblProgress(i).Font, False)
                    Picture1(i).Image = ImageList1.Images(0)
                ElseIf i = iLabelIndex Then
                    LblProgress(i).Font = VB6.FontChangeBold(LblProgress(i).Font, True)
                    Picture1(i).Image = ImageList1.Images(1)
                Else
                    LblProgress(i).Font = VB6.FontChangeBold(LblProgress(i).Font, False)
                    Picture1(i).Image = ImageList1.Images(2)
                End If
            Else
                LblProgress(i).Font = VB6.FontChangeBold(LblProgress(i).Font, False)
                Picture1(i).Image = Nothing
            End If
        Next
        ' Repaints at once so the change appears even while long work keeps the UI thread busy.
        Refresh()
    End Sub

	Private Sub CmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdUpdate.Click
		
		' Both RedSkyTables.txt and RedSkyQueries.txt must be in the application folder. Otherwise
		' the form closes before any upgrade step runs.
		If IO.File.Exists(My.Application.Info.DirectoryPath & "\RedSkyTables.txt") = False Then
			MessageBox.Show("RedSkyTables.txt does not exist within the Red Sky directory." & Environment.NewLine & "The Access Update cannot continue.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
			
			Me.Close()
			Exit Sub
			
		End If
		
		If IO.File.Exists(My.Application.Info.DirectoryPath & "\RedSkyQueries.txt") = False Then
			MessageBox.Show("RedSkyQueries.txt does not exist within the Red Sky directory." & Environment.NewLine & "The Access Update cannot continue.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
			
			Me.Close()
			Exit Sub
			
		End If
		
		
		If DoUpgrade() Then
            ' Index 10 is past the last step, so every labelled step is shown with the done image
            ' and none is bold.
            Boldlabel(10)
            MessageBox.Show("Upgrade complete.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            MessageBox.Show("Upgrade failed", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End If
      
        ' Any error from closing the form is ignored.
        On Error Resume Next
        Me.Close()
	End Sub
	
	
	Private Sub CmdLocationDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdLocationDB.Click
		Dim loc As OpenFileDialog
		Dim sPath As String
        Dim sFileName As String
        Dim sDatabase As String
        On Error GoTo ErrLabel
        loc = New OpenFileDialog
        ' Splits the current path at its last backslash to seed the dialog. "C:\Data\RedSky.mdb"
        ' gives sPath "C:\Data\" and sFileName "RedSky.mdb". With no backslash, sPath is "" and
        ' sFileName is the whole text.
        sPath = TxtDatabase.Text.Substring(0, Math.Min(TxtDatabase.Text.Length, If(TxtDatabase.Text = "", 0, TxtDatabase.Text.LastIndexOf("\") + 1)))
        sFileName = TxtDatabase.Text.Substring(TxtDatabase.Text.Length - Math.Min(TxtDatabase.Text.Length, TxtDatabase.Text.Length - If(TxtDatabase.Text = "", 0, TxtDatabase.Text.LastIndexOf("\") + 1)))
        sDatabase = TxtDatabase.Text
        With loc
            .Title = "Select Database"
            .Filter = "Microsoft Access (.mdb)|*.mdb"
            .InitialDirectory = sPath
            .FileName = sFileName

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                TxtDatabase.Text = .FileName
            End If
        End With

        ' If the box ends up empty, the earlier path is restored.
        If TxtDatabase.Text = "" Then
            TxtDatabase.Text = sDatabase
        End If

        loc = Nothing

        ' Setting GsCommandLineDB makes connectToDB prefer this file over the settings path.
        ' connectToDB then reconnects and makes a fresh backup of the chosen file.
        GsCommandLineDB = TxtDatabase.Text

        connectToDB()
ExitHere:
        Exit Sub
ErrLabel:
        Me.Cursor = System.Windows.Forms.Cursors.Default
        MessageBox.Show(Err.Description & vbCrLf & "Source: " & Err.Source, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Resume ExitHere
	End Sub
	
	Private Sub frmAccessUpdate_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo ErrLabel
        
        Me.Cursor = Cursors.WaitCursor
        ' Step texts must be set before Boldlabel runs, because it skips any label whose text is
        ' empty.
        LblProgress(0).Text = "Connect to Red Sky Database..."
        LblProgress(1).Text = "Remove Relationships..."
        LblProgress(2).Text = "Create Queries..."
        LblProgress(3).Text = "Delete Obsolete Queries..."
        LblProgress(4).Text = "Remove Indexes..."
        LblProgress(5).Text = "Remove Obsolete Columns..."
        LblProgress(6).Text = "Create New Columns..."
        LblProgress(7).Text = "Create New Tables..."
        LblProgress(8).Text = "Remove Old Tables..."
        LblProgress(9).Text = "Add Relationships..."
        System.Windows.Forms.Application.DoEvents()
        ' The title shows Major.Minor.Revision of the version and leaves out Build.
        Me.Text = "Red Sky Access Database Upgrade - run once. v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision
		connectToDB()
        ' With "immediate" anywhere in the command line, the form is shown and painted first and
        ' then the update starts, so the progress steps are visible while it runs.
        If Microsoft.VisualBasic.Command.Contains("immediate") Then
            Me.Show()
            System.Windows.Forms.Application.DoEvents()
            CmdUpdate_Click(CmdUpdate, New System.EventArgs)
        End If
ExitHere:
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Exit Sub


ErrLabel:
		Me.Cursor = System.Windows.Forms.Cursors.Default
		MessageBox.Show("Main: " & Err.Description & vbCrLf & "Source: " & Err.Source, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
		Exit Sub
		Resume Next
	End Sub
	
	''' <summary>
	''' Closes the form without running the upgrade.
	''' </summary>
	Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClose.Click
		Me.Close()
	End Sub
	
End Class
