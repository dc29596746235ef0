' Upgrades the database behind the shared ADO connection in one run. It removes the relationships
' and stored queries and rebuilds the queries from a text script. It then adds any missing tables,
' columns and indexes from a second script, records a new Version row, drops or renames some
' tables and re-adds a fixed set of relationships. DoUpgrade wraps Do2000Conversion, which calls
' the helpers in order and bolds a progress label on FrmAccessUpdate before each stage.
' ReCreateAllQueries has to run before the Version check because it loads sDBUpdateVersion. The
' helpers all share the module's catalog wrapper and log writer.
Imports System.IO
Imports ADODB

Module BasAccessUpdate

    ''' <summary>
    ''' Has to be open before DoUpgrade is called, because OpenCatalog and every SQL statement in
    ''' this module run through it.
    ''' </summary>
    Public GobjConn As ADODB.Connection  'the one and only DB connection
    Public Settings As RedSkyCommon.ClsSettings
    Public GsCommandLineDB As String = ""
    ''' <summary>
    ''' Empty until ReCreateAllQueries loads it from the second line of the query script;
    ''' Do2000Conversion then compares it with the newest Version row.
    ''' </summary>
    Private sDBUpdateVersion As String = ""

    ''' <summary>
    ''' Created by Do2000Conversion and used through With blocks in the helpers, so they only work
    ''' while a conversion is running.
    ''' </summary>
    Private moADOX As ClsADOX
    ''' <summary>
    ''' Opened by openLogFile and written by CreateNewTables once per table header it reads.
    ''' </summary>
    Public logFile As StreamWriter

    ''' <summary>
    ''' Returns Do2000Conversion's result and resets the cursor on both paths; an error raised here
    ''' is shown with its source and gives False.
    ''' </summary>
    Public Function DoUpgrade() As Boolean
        On Error GoTo ErrHand
        DoUpgrade = Do2000Conversion()
        Cursor.Current = Cursors.Default
Bye:
        Exit Function
ErrHand:
        DoUpgrade = False
        Cursor.Current = Cursors.Default
        MessageBox.Show("Main: " & Err.Description & System.Environment.NewLine & "Source: " & Err.Source, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        GoTo Bye
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True only when every stage reaches Bye. A helper returning False jumps to Failed,
    ''' which leaves the Boolean result at its default of False.
    ''' </summary>
    Public Function Do2000Conversion() As Boolean
        Dim oRS As ADODB.Recordset
        Dim sSQL As String = ""

        On Error GoTo ErrHand

        ' The log has to exist before CreateNewTables writes to it; both the Bye and Failed exits
        ' close it.
        openLogFile()
        moADOX = New ClsADOX
        With moADOX
            FrmAccessUpdate.Boldlabel(0)
            .OpenCatalog(GobjConn)
            ' Relationships are removed before any table is dropped or renamed, and are re-added
            ' only at the end.
            FrmAccessUpdate.Boldlabel(1)
            'Delete Existing Relationships, Queries and Tables
            'Removing Relationships
            .RemoveAllRelationships()
            .RemoveAllRelationships()
            .RemoveAllRelationships()
            FrmAccessUpdate.Boldlabel(2)
            ' Besides rebuilding queries, this sets sDBUpdateVersion, which the Version insert
            ' below depends on.
            If Not ReCreateAllQueries() Then GoTo Failed
            FrmAccessUpdate.Boldlabel(4)
            FrmAccessUpdate.Boldlabel(5)
            FrmAccessUpdate.Boldlabel(6)
            FrmAccessUpdate.Boldlabel(7)
            ' CreateNewTables only creates tables that FindTable cannot find, so this table is
            ' rebuilt from the script whenever the script defines it.
            .RemoveTable("ImportDynamicFieldsTable")
            If Not CreateNewTables() Then GoTo Failed
            oRS = New ADODB.Recordset
            sSQL = "Select ID, Version From Version where ID = (Select max(ID) From Version)"
            oRS.Open(sSQL, GobjConn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
            ' An empty Version table or a matching version string adds nothing. Otherwise the next
            ' ID is written: newest ID 14 gives 15, and Str(15) returns " 15", which is why Trim
            ' is applied. Embedded double quotes are doubled so the value stays inside its quoted
            ' literal.
            If (Not oRS.EOF) AndAlso oRS.Fields(1).Value <> sDBUpdateVersion Then
                sSQL = "INSERT INTO [Version] (ID, Version, Comments) " & "Values (" & Str(oRS.Fields(0).Value + 1).Trim & ", """ & sDBUpdateVersion.Replace("""", """""") & """, ""Latest Version - Includes Fast Access Synchronise."")"
                GobjConn.Execute(sSQL)
            End If
            oRS.Close()
            'do some updating
            FrmAccessUpdate.Boldlabel(8)
            ' These drops and renames happen while no relationships exist.
            .RemoveTable("AustraliaLocations")


            .RemoveTable("Format")

            .RemoveTable("GridReport")

            .RemoveTable("ToolTip")
            'rename tblPicklist to Picklist
            .RenameTable("tblPicklist", "Picklist")
            .RenameTable("tblPicklistHeader", "PicklistHeader")
            Dim lcmdCommand As ADODB.Command
            lcmdCommand = New ADODB.Command()
            lcmdCommand.ActiveConnection = GobjConn
            ' Clears the sync-modification rows that name the AustraliaLocations table dropped
            ' above.
            lcmdCommand.CommandText = "DELETE FROM zsysSynchModifications WHERE TableName = 'AustraliaLocations'"
            lcmdCommand.Execute()
            lcmdCommand = Nothing
            FrmAccessUpdate.Boldlabel(9)
            'recreate relationships
            .AddRelationship("Farm", "UserID", "User_", "ID", True, "")
            ' These are added only after CreateNewTables has made any missing tables, columns and
            ' indexes. The last argument passes an index name to ClsADOX and is empty for some
            ' relationships.
            .AddRelationship("Year", "FarmID", "Farm", "ID", True, "")
            .AddRelationship("YearComparisonYears", "SourceYearID", "Year", "ID", True, "")
            .AddRelationship("YearComparisonYears", "SelectionYearID", "Year", "ID", True, "")
            .AddRelationship("DynamicFieldCategoryYear", "YearID", "Year", "ID", True, "")
            .AddRelationship("DynamicFieldSubCategoryYear", "YearID", "Year", "ID", True, "idxSubCatYearID")
            .AddRelationship("DynamicFieldYear", "YearID", "Year", "ID", True, "idxDynFldYearID")
            .AddRelationship("DynamicFieldYearMonth", "DynamicFieldYearID", "DynamicFieldYear", "ID", True, "")
            .AddRelationship("FarmGroup", "FarmID", "Farm", "ID", True, "idxFarmID")
            .AddRelationship("FarmGroup", "GroupID", "Group_", "ID", True, "")
        End With

Bye:
        ' Reached only when every stage succeeded; the catalog is released and the log closed
        ' before returning True.
        moADOX = Nothing
        closeLogFile()
        Return True
' After showing the error, control falls through into Failed so the log still gets closed.
ErrHand:
        Do2000Conversion = False
        MessageBox.Show(Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
Failed:
        ' Guards against an error raised before openLogFile created the writer.
        If logFile IsNot Nothing Then closeLogFile()
        Exit Function
        Resume Next
    End Function

    ''' <summary>
    ''' Script layout: four header lines, with the version on the second. Each query block is a
    ''' "---" line, the query name, one skipped line, then body lines up to the next "---" or end of
    ''' file. On any error it shows a message and returns False.
    ''' </summary>
    Public Function ReCreateAllQueries() As Boolean
        Dim sTable As String
        Dim sLine As String
        Dim sQuery As String
        Dim oScript As RedSkyCommon.ClsScripting

        On Error GoTo ErrHand

        With moADOX
            FrmAccessUpdate.Boldlabel(3)
            .RemoveAllQueries()
            .RemoveAllQueries()
            .RemoveAllQueries()
            .RemoveAllQueries()
            FrmAccessUpdate.Boldlabel(2)

            oScript = New RedSkyCommon.ClsScripting
            oScript.OpenForWriting = False
            oScript.CreateIt(False)
            oScript.FileNameToOpen = My.Application.Info.DirectoryPath & "\RedSkyQueries.txt"

            'get rid of first line
            sLine = oScript.ReadLine
            'get rid of 2nd line
            sLine = oScript.ReadLine
            'Get the version
            sDBUpdateVersion = sLine
            ' Reads the third line; the next read loads the fourth line, which is the first one
            ' the loop examines.
            sLine = oScript.ReadLine
            'Get rid of 4th line
            sLine = oScript.ReadLine

            ' The inner loop stops on a "---" line and leaves it in sLine. The next pass therefore
            ' reads a new header without needing an extra read.
            While (Not oScript.EndOfStream)

                If sLine.Trim > "" Then
                    If sLine.Contains("---") Then
                        sTable = oScript.ReadLine 'read table name
                        oScript.ReadLine() 'read word Text
                    End If
                    sQuery = ""
                    'read in query if there are no more queries then it is at the next table name
                    sLine = oScript.ReadLine 'get first line of query
                    While sLine IsNot Nothing AndAlso Not sLine.Contains("---")
                        ' Each line gets a leading space and a trailing CRLF, so lines "SELECT *"
                        ' and "FROM Farm" become " SELECT *" CRLF " FROM Farm" CRLF.
                        sQuery = sQuery & " " & sLine & vbCrLf
                        sLine = oScript.ReadLine
                    End While
                    ' sTable holds the name from the latest "---" header.
                    .CreateQuery(sTable, sQuery, True)
                End If
            End While

            oScript = Nothing
        End With

        Return True
ErrHand:
        MessageBox.Show(Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Return False
    End Function

    ''' <summary>
    ''' Table script: a "---" line, the table name, three skipped lines, then field lines
    ''' "name,typeCode,size,default,zeroLengthFlag,requiredFlag". An empty line ends the fields; a
    ''' line containing "**" starts the index lines. New tables are created from their first field;
    ''' existing tables only gain the columns they lack.
    ''' </summary>
    Public Function CreateNewTables() As Boolean
        Dim sTable As String
        Dim asLine() As String
        Dim bRequired As Boolean
        Dim bAllowZeroLengthStrings As Boolean
        Dim sLine As String
        Dim oScript As RedSkyCommon.ClsScripting
        Dim sIndexName As String = ""
        Dim oColl As Collection

        On Error GoTo ErrHand

        With moADOX
            oScript = New RedSkyCommon.ClsScripting
            oScript.OpenForWriting = False
            oScript.CreateIt(False)
            oScript.FileNameToOpen = My.Application.Info.DirectoryPath & "\RedSkyTables.txt"

            'get rid of first line
            sLine = oScript.ReadLine
            While (Not oScript.EndOfStream)

                If sLine.Trim > "" Then
                    If sLine.IndexOf("---") >= 0 Then
                        sTable = oScript.ReadLine 'read table name
                        logFile.WriteLine("Working on Table - " & sTable)
                        oScript.ReadLine()
                        oScript.ReadLine()
                        oScript.ReadLine()
                        'Only want to add new tables not modify existing ones
                        'This is because we will only add fields at the end with no indexes
                        'and therefore will not adjust any data types.

                        sLine = oScript.ReadLine 'Get colummn headings 
                        asLine = sLine.Split(New Char() {","c})
                        'In Access 2003 it apparently gives an error if you give it Zero Length string as False

                        If .FindTable(sTable) = False Then
                            ' Any text other than "False" in these fields, including blank, counts
                            ' as True.
                            bAllowZeroLengthStrings = Not (asLine(4).IndexOf("False") > -1)
                            bRequired = Not (asLine(5).IndexOf("False") > -1)
                            ' The first field line becomes the table's initial column, so
                            ' FindColumn finds it in the loop below.
                            .CreateTable(sTable, asLine(0).Trim, ConvTypeENum(Val(asLine(1))), False, Val(asLine(2)))
                        End If
                    End If
                    'Get the first set of tables
                    While Not oScript.EndOfStream And sLine > ""
                        'This time get the field definitions for both existing and new tables
                        If .FindColumn(sTable, asLine(0).Trim) = False Then
                            bAllowZeroLengthStrings = Not (asLine(4).IndexOf("False") > -1)
                            bRequired = Not (asLine(5).IndexOf("False") > -1)
                            .CreateColumn(sTable, asLine(0).Trim, ConvTypeENum(Val(asLine(1))), bAllowZeroLengthStrings, _
                                                 bRequired, Val(asLine(2)), asLine(3).Trim)
                        End If
                        'Access 2003 if you give it zero length strings as false give an error
                        'as you can not use zero length strings as default values 

                        sLine = oScript.ReadLine
                        ' An empty line leaves asLine as one empty string, and the loop's sLine >
                        ' "" test ends the table without reading indexes.
                        If sLine.IndexOf("**") < 0 Then
                            asLine = sLine.Split(New Char() {","c})
                        Else
                            sIndexName = ""
                            While Not oScript.EndOfStream And sLine > ""
                                ' A "******" line is followed by two lines that are discarded
                                ' before the index definitions.
                                If sLine = "******" Then
                                    'remove 2 blank lines
                                    oScript.ReadLine()
                                    oScript.ReadLine()
                                End If
                                sLine = oScript.ReadLine
                                asLine = sLine.Split(New Char() {","c})
                                If .FindTable(sTable) Then
                                    'Make sure it is not an empty line and there is an index to put on.
                                    If sLine.Trim.Length > 0 And sTable.ToLower.Contains("sys") = False Then
                                        If asLine.GetUpperBound(0) >= 0 Then
                                            oColl = New Collection
                                            ' With five or more fields, field 1 is the first
                                            ' column and field 4 a second column unless it is
                                            ' "<>". Field 3 equal to "True" is passed as the flag.
                                            If asLine.GetUpperBound(0) > 3 Then
                                                oColl.Add(asLine(1).Trim)
                                                If asLine(4).Trim <> "<>" Then
                                                    oColl.Add(asLine(4).Trim)
                                                End If
                                                'only create each index once
                                                If sIndexName <> asLine(0).Trim Then
                                                    .CreateIndex(sTable, oColl, asLine(0).Trim, asLine(3).Trim = "True")
                                                End If
                                            ElseIf asLine.GetUpperBound(0) > 0 Then
                                                oColl.Add(asLine(1).Trim)
                                                'only create each index once
                                                If sIndexName <> asLine(0).Trim Then
                                                    .CreateIndex(sTable, oColl, asLine(0).Trim, asLine.GetUpperBound(0) > 2 AndAlso asLine(3).Trim = "True")
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Updated for every line read from an existing table, blank
                                    ' lines included, so a name only counts as a repeat when it
                                    ' directly follows itself.
                                    sIndexName = asLine(0).Trim()
                                End If
                            End While
                        End If
                    End While
                End If
                ' Reads the line after an empty terminator so the outer loop can look for the next
                ' "---" header.
                sLine = oScript.ReadLine
            End While
            oScript = Nothing
        End With
        ' Do2000Conversion's With block captured the object before this call, so its later
        ' .RemoveTable and .AddRelationship calls still reach the catalog. Code reading moADOX
        ' directly from here on sees Nothing.
        moADOX = Nothing
        Return True

ErrHand:
        MessageBox.Show(Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Return False
        Resume Next
    End Function

    Private Sub openLogFile()
        Dim sFilePath As String

        sFilePath = RedSkyCommon.ClsGlobal.GetAppDataPath() & "DBUpdate.txt"
        ' Passing False overwrites DBUpdate.txt on every run instead of appending.
        logFile = New StreamWriter(sFilePath, False)
    End Sub

    Private Sub closeLogFile()
        ' Callers must make sure the writer exists; Do2000Conversion's Failed path checks this
        ' first.
        logFile.Close()
    End Sub

    ''' <summary>
    ''' Takes a Double because callers pass Val() of a script field. For example "10" gives
    ''' adVarWChar, a blank field gives 0, and any code not listed, such as 9, is returned unchanged
    ''' as an enum value.
    ''' </summary>
    Public Function ConvTypeENum(ByVal typeval As Double) As ADOX.DataTypeEnum
        'Used for Versions less than 7
        Select Case typeval
            Case 1 'TypeBoolean
                Return ADOX.DataTypeEnum.adBoolean
            Case 2 'TypeByte
                Return ADOX.DataTypeEnum.adUnsignedTinyInt
            Case 3 'TypeInteger
                Return ADOX.DataTypeEnum.adSmallInt
            Case 4 'TypeLong
                Return ADOX.DataTypeEnum.adInteger
            Case 5 'TypeCurrency
                Return ADOX.DataTypeEnum.adCurrency
            Case 6 'TypeSingle
                Return ADOX.DataTypeEnum.adSingle
            Case 7 'TypeNumber "Double"
                Return ADOX.DataTypeEnum.adDouble
            Case 8 'TypeDateTime
                Return ADOX.DataTypeEnum.adDate
            Case 10 'TypeText
                Return ADOX.DataTypeEnum.adVarWChar
            Case 11 'TypeOLE
                Return ADOX.DataTypeEnum.adLongVarBinary
            Case 12 'TypeMemo
                Return ADOX.DataTypeEnum.adLongVarWChar
            Case Else
                Return typeval
        End Select
    End Function

End Module
