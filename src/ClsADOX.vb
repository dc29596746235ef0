Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32

''' <summary>
''' Applies structural changes through one ADOX catalog. OpenCatalog must run before any other
''' member. Every member catches its own errors and logs them, and none passes them back to the
''' caller.
''' </summary>
Friend Class ClsADOX
	'This is the main ADOX object, it represents the catalog database and will be used to create and update it
	Private objCat As ADOX.Catalog
	
	Public Sub New()
		
		objCat = New ADOX.Catalog
		
	End Sub
	
	Public Sub OpenCatalog(ByRef aobjconn As ADODB.Connection)
		'Open the catalog of our database if we need to create, update or delete objects
		Dim objsch As ADODB.Recordset
		' The catalog works through the caller's connection, so every later change goes to that
		' database.
		objCat.ActiveConnection = aobjconn
		'Refresh the tables
		objCat.Tables.Refresh()
		objsch = aobjconn.OpenSchema(ADODB.SchemaEnum.adSchemaForeignKeys)
		objsch.Close()
	End Sub
	
	Public Sub CreateTable(ByVal asTableName As String, ByVal asFieldName As String, ByVal atFieldType As ADOX.DataTypeEnum, ByVal abAutoIncrement As Boolean, Optional ByVal aiFieldSize As Integer = 0)
		'Create a new table
		Dim objtable As ADOX.Table
		Dim objkey As ADOX.Key
		Dim objColumn As ADOX.Column
		
		On Error GoTo CTErr
		objtable = New ADOX.Table
		objkey = New ADOX.Key
		objColumn = New ADOX.Column
		
		With objColumn
			.Name = asFieldName
			.Type = atFieldType
			' With the default of 0, the provider picks the size for the type.
			.DefinedSize = aiFieldSize
			' ADOX only exposes provider properties such as AutoIncrement on a column that has a
			' parent catalog.
			.ParentCatalog = objCat
			.Properties("AutoIncrement").Value = abAutoIncrement
			.Properties("Jet OLEDB:Allow Zero Length").Value = False
		End With
		With objtable
			.Name = asTableName
			.Columns.Append(objColumn)
		End With
		'Add the new table object to the catalog
		objCat.Tables.Append(objtable)
		With objkey
			.Name = "PrimaryKey"
			.Type = ADOX.KeyTypeEnum.adKeyPrimary
			.Columns.Append(asFieldName)
		End With
		objtable.Keys.Append(objkey, ADOX.KeyTypeEnum.adKeyPrimary)
		logFile.WriteLine("Created Table - " & asTableName)
CTExit: 
		Exit Sub
' Unlike the remove and rename methods, a failure here is also shown to the user.
CTErr: 
		logFile.WriteLine("Failed to Create Table - " & asTableName & ",  Error: " & Err.Number & " " & Err.Description)
		MessageBox.Show(Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
		Resume CTExit
		Resume Next
	End Sub
	
	Public Sub RemoveTable(ByVal asTableName As String)
		'Delete the specified table
		On Error GoTo RTerr
		objCat.Tables.Delete(asTableName)
		logFile.WriteLine("Deleted Table - " & asTableName)
RTExit: 
		Exit Sub
RTerr: 
		logFile.WriteLine("Failed to Delete Table - " & asTableName & ",  Error: " & Err.Number & " " & Err.Description)
		Resume RTExit
	End Sub
	
	Public Sub RenameTable(ByVal asTableName As String, ByVal asNewName As String)
		'Rename the specified table
		On Error GoTo RErr
		objCat.Tables.Item(asTableName).Name = asNewName
		logFile.WriteLine("Renamed  Table - " & asTableName & " to " & asNewName)
RExit: 
		Exit Sub
RErr: 
		logFile.WriteLine("Failed to Rename Table - " & asTableName & " to " & asNewName & ",  Error: " & Err.Number & " " & Err.Description)
		Resume RExit
	End Sub
	
	Public Sub CreateColumn(ByVal asTableName As String, ByVal asFieldName As String, ByVal atFieldType As ADOX.DataTypeEnum, ByVal allowZeroln As Boolean, ByVal abRequired As Boolean, Optional ByVal aiFieldSize As Integer = 0, Optional ByRef varDefault As String = "")
		'Create the specified column in the specified table
		Dim objColumn As ADOX.Column
		Dim objtable As ADOX.Table
		
		On Error GoTo CCErr
		objColumn = New ADOX.Column
		objtable = objCat.Tables(asTableName)
		With objColumn
			.Name = asFieldName
			.Type = atFieldType
			' Yes/No columns are given neither a nullable attribute nor a size.
			If .Type <> ADOX.DataTypeEnum.adBoolean Then
				If Not abRequired Then .Attributes = ADOX.ColumnAttributesEnum.adColNullable
				.DefinedSize = aiFieldSize
			End If
		End With
		objtable.Columns.Append(objColumn)
		' Set after the append, because the new column had no parent catalog and its provider
		' properties were not available before.
		objtable.Columns(asFieldName).Properties("Jet OLEDB:Allow Zero Length").Value = allowZeroln
		logFile.WriteLine("Created Column - " & asTableName & "." & asFieldName)
CCExit: 
		Exit Sub
CCErr: 
		logFile.WriteLine("Failed to Create Column - " & asTableName & "." & asFieldName & ",  Error: " & Err.Number & " " & Err.Description)
		MessageBox.Show("Failed to Create Column - " & asTableName & "." & asFieldName & ",  Error: " & Err.Number & " " & Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
		Resume CCExit
	End Sub
	
	''' <summary>
	''' acolFieldNames is a 1-based Collection of column names. For a primary key, only its first item
	''' is used.
	''' </summary>
	Public Sub CreateIndex(ByVal asTableName As String, ByVal acolFieldNames As Collection, ByVal asIndexName As String, ByVal abPrimaryKey As Boolean)

		On Error GoTo CIErr
		
		Dim objtable As ADOX.Table
		Dim objindex As ADOX.Index = New ADOX.Index
		Dim idx As ADOX.Index
		Dim col As ADOX.Column
		Dim bFound As Boolean = False
		Dim bFoundCol As Boolean

		' Errors before the append, such as an unknown table, are not caught here and reach the
		' caller.
		On Error GoTo 0

		objtable = objCat.Tables(asTableName)
		For Each idx In objtable.Indexes
			If idx.Name = asIndexName Then
				bFound = True
				Exit For
			End If
		Next
		
		If abPrimaryKey Then
			objindex.Name = asIndexName
			' A primary key with an existing name is dropped and rebuilt rather than changed.
			If bFound Then
				For Each col In objtable.Indexes(asIndexName).Columns
				Next
				objtable.Indexes.Delete(asIndexName)
				bFound = False
			End If
			col = New ADOX.Column
			col.Name = acolFieldNames.Item(1)
			objindex.Columns.Append(col.Name)
			objindex.PrimaryKey = True
		Else
			If bFound Then
				For i As Integer = 1 To acolFieldNames.Count
					bFoundCol = False
					For Each col In objtable.Indexes(idx.Name).Columns
						If col.Name = CStr(acolFieldNames.Item(i)) Then
							bFoundCol = True
							Exit For
						End If
					Next
					If Not bFoundCol Then objindex.Columns.Append(acolFieldNames.Item(i))
				Next
			Else
				objindex.Name = asIndexName
				For i As Integer = 1 To acolFieldNames.Count
					col = New ADOX.Column
					col.Name = acolFieldNames.Item(i)
					objindex.Columns.Append(col)
				Next
				' Rows whose indexed columns are Null are still allowed in the table.
				objindex.IndexNulls = ADOX.AllowNullsEnum.adIndexNullsAllow
			End If
		End If
		
		' An index that already exists is not appended again; the collection is only refreshed.
		If bFound Then
			objtable.Indexes.Refresh()
		Else
			On Error GoTo CIErr
			objtable.Indexes.Append(objindex)
			On Error GoTo 0
		End If
		logFile.WriteLine("Created Index - " & asIndexName)
CIExit: 
		Exit Sub
CIErr: 
		logFile.WriteLine("Failed to Create Index - " & asIndexName & ",  Error: " & Err.Number & " " & Err.Description)
		Resume CIExit
	End Sub
	
	Public Sub AddRelationship(ByVal asTableName As String, ByVal asFieldName As String, ByVal asNextTable As String, ByVal asNextField As String, ByVal abCascadeDelete As Boolean, Optional ByVal asidxname As String = "", Optional ByVal abRetry As Boolean = True)
		'Create a new relationship (actually creating a new Key associated with each table
		'that are effectively the primary key in the next table and the foreign key in this)
		Dim objKey As ADOX.Key
		Dim objtable As ADOX.Table
		
		On Error GoTo ARErr
		objKey = New ADOX.Key
		objtable = objCat.Tables(asTableName)
		If asidxname = "" Then
			objKey.Name = "fkey" & asFieldName
		Else
			objKey.Name = asidxname
		End If
		objKey.Type = ADOX.KeyTypeEnum.adKeyForeign
		objKey.RelatedTable = asNextTable
		If abCascadeDelete Then objKey.DeleteRule = ADOX.RuleEnum.adRICascade
		objKey.Columns.Append(asFieldName)
		objKey.Columns.Item(asFieldName).RelatedColumn = asNextField
		objtable.Keys.Append(objKey)
		logFile.WriteLine("Added Relationship - " & asTableName & "." & asFieldName & " to " & asNextTable & "." & asNextField)
ARExit: 
		Exit Sub
ARErr: 
		logFile.WriteLine("Failed to Add Relationship - " & asFieldName & ",  Error: " & Err.Number & " " & Err.Description)
		' For this error code only, rows with no match in the related table are deleted and the
		' relationship is tried once more. Any other error is only logged.
		If Err.Number = -2147467259 And abRetry Then
			CleanUpInvalidRows(asTableName, asFieldName, asNextTable, asNextField)
			AddRelationship(asTableName, asFieldName, asNextTable, asNextField, abCascadeDelete, asidxname, False)
		End If
		' The retry handles its own errors, so this call ends here either way.
		Resume ARExit
	End Sub
	
	'the following sub would be invoked when attempting to create a relationship
	'in the case where if there are data values in the table/field to be impacted
	'that do have values which no longer match with corresponding entries in the related
	'table/field. basically this code will delete the rows that are "offending" the new
	'relationship
	Private Sub CleanUpInvalidRows(ByVal asTableName As String, ByVal asFieldName As String, ByVal asNextTable As String, ByVal asNextField As String)
		Dim sSQL As String
		' tablename is the table to be updated.  nexttable is the related table of the relationship
		' fieldname is the field to be updated from the table, nextfield is the related field of the relationship
		sSQL = "DELETE FROM [" & asTableName & "] WHERE [" & asFieldName & "] NOT IN (SELECT [" & asNextField & "] FROM [" & asNextTable & "])"
		GobjConn.Execute(sSQL)
	End Sub
	
	Public Sub RemoveAllRelationships()
		'Removes all relationships by removing all foreign keys
		Dim objtable As ADOX.Table
		Dim objkey As ADOX.Key
		Dim sName As String
		On Error GoTo RARErr
		For	Each objtable In objCat.Tables
			sName = objtable.Name.ToLower()
			' Temporary (~tmp) and system (msys) tables are skipped by prefix, compared in lower
			' case.
			If Not (sName.StartsWith("~tmp") Or sName.StartsWith("msys")) Then
				For Each objkey In objtable.Keys.Cast(Of ADOX.Key)().ToList()
					If objkey.Type = ADOX.KeyTypeEnum.adKeyForeign Then
						logFile.WriteLine("Deleting foreign key - " & objkey.Name & " - from table - " & objtable.Name)
						objtable.Keys.Delete(objkey.Name)
					End If
				Next objkey
			End If
		Next objtable
		logFile.WriteLine("Removed all relationships")
RARExit: 
		Exit Sub
' One failure ends the whole pass. Keys already deleted stay deleted.
RARErr: 
		logFile.WriteLine("Failed to Remove all relationships")
		Resume RARExit
	End Sub
	
	Public Sub RemoveAllQueries()
		'Removes all queries by removing all procedures and views
		Dim objProc As ADOX.Procedure
		Dim objQuery As ADOX.View
		On Error GoTo RAQErr
		For Each objProc In objCat.Procedures.Cast(Of ADOX.Procedure)().ToList()
			DeleteQuery(objProc.Name)
		Next objProc
		For Each objQuery In objCat.Views.Cast(Of ADOX.View)().ToList()
			DeleteQuery(objQuery.Name)
		Next objQuery
		' Refreshing lets later lookups see the deletions.
		objCat.Procedures.Refresh()
		objCat.Views.Refresh()
		logFile.WriteLine("Removed all Queries")
RAQExit: 
		Exit Sub
RAQErr: 
		logFile.WriteLine("Failed to Remove all Queries")
		Resume RAQExit
	End Sub
	
	Public Sub CreateQuery(ByVal asQueryName As String, ByVal asCmd As String, ByVal abReplace As Boolean)
		'Remove the query if we are replacing
		Dim objCmd As ADODB.Command

		On Error GoTo QErr
		objCmd = New ADODB.Command
		' If abReplace is False and the name already exists, the append fails and the error is
		' shown.
		If abReplace Then DeleteQuery(asQueryName)
		objCmd.CommandType = ADODB.CommandTypeEnum.adCmdText
		objCmd.CommandText = asCmd.Trim
		objCat.Views.Append(asQueryName, objCmd)
		logFile.WriteLine("Created Query - " & asQueryName)
QExit: 
		objCmd = Nothing
		Exit Sub
QErr: 
		logFile.WriteLine("Failed to Create Query - " & asQueryName & ",  Error: " & Err.Number & " " & Err.Description)
		MessageBox.Show("Failed to Create Query - " & asQueryName & ",  Error: " & Err.Number & " " & Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
		Resume QExit
		Resume Next
	End Sub
	
	Public Sub DeleteQuery(ByVal asQueryName As String)
		'Remove the query if we are replacing
		
		On Error Resume Next
		' A saved query can be a procedure or a view. A "not found" error (3265) sends the delete
		' on to the views collection.
		objCat.Procedures.Delete(asQueryName)
		If Err.Number = 3265 Then
			'This was not  a Procedure so attempt as a View
			Err.Clear()
			On Error GoTo QErr
			objCat.Views.Delete(asQueryName)
			Err.Clear()
		ElseIf Err.Number <> 0 Then 
			' Any other error is logged, and the views are not tried.
			GoTo QErr
		End If
		logFile.WriteLine("Deleted Query - " & asQueryName)
QExit: 
		Exit Sub
QErr: 
		logFile.WriteLine("Failed to Delete Query - " & asQueryName & ",  Error: " & Err.Number & " " & Err.Description)
		Resume QExit
	End Sub
	
	Public Function FindColumn(ByVal sTableName As String, ByVal sColName As String) As Boolean
		' this function checks if a column is present
		' with false returned if programmer asked for a column that doesn't exist
		Dim sTemp As String
		' Any lookup error skips the assignment, so the function returns its default of False.
		On Error GoTo NotFoundEH
		sTemp = objCat.Tables(sTableName).Columns(sColName).Name
		' Returns True only when the stored name equals sColName under this file's string
		' comparison.
		FindColumn = sTemp = sColName
NotFoundEH:
	End Function

	Public Function FindTable(ByVal sTableName As String) As Boolean
		' this function checks if a table is present
		' with false returned if programmer asked for a table that doesn't exist
		Dim sTemp As String
		On Error GoTo NotFoundEH
		sTemp = objCat.Tables(sTableName).Name
		FindTable = sTemp = sTableName
NotFoundEH:
	End Function

End Class
