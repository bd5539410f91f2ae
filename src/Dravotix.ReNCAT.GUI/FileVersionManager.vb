' Checks and upgrades the schema version of an Access project file read through the ACE OLE DB
' provider. CheckFileVersion reads the DatabaseVersionInfo table, packs its major, minor and build
' into one Long with GetVersionNumber, and compares that with the application's current and
' earliest supported versions, recording the outcome in the read-only flags and warning text.
' UpdateFileVersion then opens the file, runs the subclass's PerformFileModifications and stamps
' the new version numbers. The protected helpers are the schema-editing steps subclasses combine
' inside that override, mostly through ExecuteSQL.
Imports System.Data.OleDb

Public MustInherit Class FileVersionManager
    ''' <summary>
    ''' Versions below 1.0.0, packed as 4294967296, are refused by CheckFileVersion rather than
    ''' offered for update.
    ''' </summary>
    Protected _earliestSupportedVersion As Long = FileVersionManager.GetVersionNumber(1, 0, 0)
    Protected _sFilePath As String

#Region "File Version Properties (Public Read-Only)"
    Private _bValid As Boolean = True
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _bValid
        End Get
    End Property

    Private _bNeedUpdate As Boolean = False
    Public ReadOnly Property NeedUpdate() As Boolean
        Get
            Return _bNeedUpdate
        End Get
    End Property

    Private _sWarning As String = ""
    Public ReadOnly Property WarningMessage() As String
        Get
            Return _sWarning
        End Get
    End Property

#End Region

#Region "File Version Properties (Protected)"
    Private _lFileVersion As Long
    Protected ReadOnly Property FileVersion() As Long
        Get
            Return _lFileVersion
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Only stores the path; the file is not opened until CheckFileVersion runs.
    ''' </summary>
    Public Sub New(ByVal sFilePath As String)
        _sFilePath = sFilePath
    End Sub

    ''' <summary>
    ''' Runs on the connection UpdateFileVersion has already opened; returning False marks the file
    ''' invalid and skips the version stamping.
    ''' </summary>
    Protected MustOverride Function PerformFileModifications(ByVal dbConnection As OleDbConnection) As Boolean

    ''' <summary>
    ''' Set by the caller when progress should appear on a status label; SetStatusText writes to the
    ''' console while this is Nothing.
    ''' </summary>
    Public StatusBar As ToolStripLabel

#Region "Common Database Modification Functions for Subclasses"

    ''' <summary>
    ''' Returns False only for an OleDbException; other exceptions reach the caller. The pause runs
    ''' only after a command succeeds.
    ''' </summary>
    Protected Function ExecuteSQL(ByRef oCon As OleDbConnection, ByVal sSQLCommand As String, Optional ByVal nDelay As Integer = 20) As Boolean
        Try
            Dim cmd As OleDbCommand = oCon.CreateCommand()
            cmd.CommandText = sSQLCommand
            cmd.ExecuteNonQuery()
            System.Threading.Thread.Sleep(nDelay)
        Catch ex As OleDbException
            Return False
        End Try
        Return True
    End Function

    Protected Sub AddPrimaryKeyID(ByRef oCon As OleDbConnection, ByVal sTableName As String)
        ' Adding an identity column fills existing rows with sequential numbers. Copying them into
        ' a plain LONG ID and dropping TempID leaves ID holding those numbers without being an
        ' autonumber. Each step's result is ignored, so a failed step does not stop the later
        ' ones.
        ExecuteSQL(oCon, "ALTER TABLE " + sTableName + " ADD COLUMN TempID LONG IDENTITY(1,1)")
        ExecuteSQL(oCon, "ALTER TABLE " + sTableName + " ADD COLUMN ID LONG", 40)
        ExecuteSQL(oCon, "UPDATE " + sTableName + " SET ID=TempID")
        ExecuteSQL(oCon, "ALTER TABLE " + sTableName + " DROP COLUMN TempID")
        ExecuteSQL(oCon, "ALTER TABLE " + sTableName + " ADD CONSTRAINT PrimaryKey PRIMARY KEY (ID)")
    End Sub

    Protected Sub DropIndex(ByRef oCon As OleDbConnection, ByVal sTableName As String, ByVal sIndexName As String)
        ExecuteSQL(oCon, "ALTER TABLE " + sTableName + " DROP CONSTRAINT " + sIndexName)
    End Sub

    Protected Function RemoveMissingRef(ByRef oCon As OleDbConnection, ByVal sTargetTable As String, ByVal sTargetFK As String, ByVal sParentTable As String, ByVal sParentPK As String) As Boolean
        ' The subquery left-joins the target to the parent on FK = parent key and keeps the
        ' unmatched rows. The outer delete picks target rows by a target column that has the
        ' parent key's name. Example: Cost, NodeID, Node, ID deletes every Cost row whose NodeID
        ' matches no Node.ID, or is null, selecting rows by Cost.ID.
        Dim sSQL As String = String.Format("DELETE  FROM {0} WHERE  {0}.{3} IN (SELECT {0}.{3} FROM {0} LEFT JOIN {2} ON {0}.{1}={2}.{3} WHERE {2}.{3} Is Null)", _
                                           sTargetTable, _
                                           sTargetFK, _
                                           sParentTable, _
                                           sParentPK)
        Return ExecuteSQL(oCon, sSQL)
    End Function


    Protected Function RenameTable(ByRef oCon As OleDbConnection, ByVal sOldName As String, ByVal sNewName As String, Optional ByVal nDelay As Integer = 30) As Boolean
        ' The rename goes through an ADOX catalog on a separate ADODB connection opened with the
        ' same connection string, and is not done in SQL.
        Dim oADOCon As ADODB.Connection = New ADODB.Connection()
        Try
            Dim m_oADOXCat As ADOX.Catalog
            Dim m_oADOXTable As ADOX.Table
            oADOCon.Open(oCon.ConnectionString)

            ' Open the catalog using the ADODB connection object
            m_oADOXCat = New ADOX.Catalog()
            m_oADOXCat.ActiveConnection = oADOCon
            ' Refresh makes the catalog reflect the current tables before the old name is looked
            ' up.
            m_oADOXCat.Tables.Refresh()
            m_oADOXTable = m_oADOXCat.Tables(sOldName)
            m_oADOXTable.Name = sNewName

            oADOCon.Close()

            'Wait to make sure it has no effect
            System.Threading.Thread.Sleep(nDelay)
            ' Closing and reopening the caller's connection lets later commands on it run on a new
            ' session after the rename.
            oCon.Close()
            oCon.Open()
        Catch ex As Exception
            ' Any exception, including an unknown table name, ends here with False; the ADO
            ' connection is closed if still open.
            If oADOCon.State = ADODB.ObjectStateEnum.adStateOpen Then oADOCon.Close()
            Return False
        End Try

        Return True
    End Function

    Protected Function RenameColumn(ByRef oCon As OleDbConnection, ByVal sTable As String, ByVal sOldName As String, ByVal sNewName As String, Optional ByVal nDelay As Integer = 30) As Boolean
        Dim oADOCon As ADODB.Connection = New ADODB.Connection
        Try
            Dim m_oADOXCat As ADOX.Catalog
            oADOCon.Open(oCon.ConnectionString)
            ' Open the catalog using the ADODB connection object
            m_oADOXCat = New ADOX.Catalog()
            m_oADOXCat.ActiveConnection = oADOCon
            m_oADOXCat.Tables.Refresh()
            Dim m_oADOXColumn As ADOX.Column = m_oADOXCat.Tables(sTable).Columns(sOldName)
            m_oADOXColumn.Name = sNewName

            oADOCon.Close()
            ' Cleared so the Catch block's IsNot Nothing test skips a connection that is already
            ' closed.
            oADOCon = Nothing

            'Wait to make sure it has no effect
            System.Threading.Thread.Sleep(nDelay)
            oCon.Close()
            oCon.Open()
        Catch ex As Exception
            If oADOCon IsNot Nothing AndAlso oADOCon.State = ADODB.ObjectStateEnum.adStateOpen Then oADOCon.Close()
            Return False
        End Try

        Return True
    End Function

    Protected Function MakeColumnOptional(ByVal cnxn As OleDbConnection, ByVal table_name As String, ByVal col_name As String) As Boolean
        Try
            ' The values are copied into a new nullable LONG column, the original is dropped, and
            ' the copy takes its name, so the column ends up as a nullable LONG whatever its type
            ' was. If the copy fails, the temporary column is removed and False is returned.
            If Not ExecuteSQL(cnxn, "ALTER TABLE " & table_name & " ADD COLUMN TemptEmp LONG NULL", 20) Then Return False
            If Not ExecuteSQL(cnxn, "UPDATE " & table_name & " SET TemptEmp=" & col_name, 20) Then
                ExecuteSQL(cnxn, "ALTER TABLE " & table_name & " DROP COLUMN TemptEmp", 20)
                Return False
            End If
            ' The results of the drop and the rename are not checked, so True can be returned even
            ' if either fails.
            ExecuteSQL(cnxn, "ALTER TABLE " & table_name & " DROP COLUMN " & col_name, 20)
            RenameColumn(cnxn, table_name, "TemptEmp", col_name)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' columnType is inserted as raw SQL, e.g. "LONG" gives "ALTER TABLE t ADD COLUMN c LONG"; the
    ''' Boolean from ExecuteSQL comes back boxed as Object.
    ''' </summary>
    Protected Function AddColumn(ByVal oCon As OleDbConnection, ByVal tableName As String, ByVal columnName As String, ByVal columnType As String) As Object
        Dim query As String = String.Format("ALTER TABLE {0} ADD COLUMN {1} {2}", tableName, columnName, columnType)
        Return ExecuteSQL(oCon, query)
    End Function


    Protected Function RemoveColumn(ByRef oCon As OleDbConnection, ByVal sTable As String, ByVal sColumn As String) As Boolean
        Return ExecuteSQL(oCon, "ALTER TABLE " + sTable + " DROP COLUMN " + sColumn)
    End Function

    ''' <summary>
    ''' Each row of table_column_pairs is a (table, column) pair. Every foreign key in the schema
    ''' whose referencing table and column match a pair is dropped under whatever name the schema
    ''' gives it.
    ''' </summary>
    Protected Sub DropRelationships(ByVal oDBConn As OleDbConnection, ByVal table_column_pairs As String(,))
        For Each rowForeignKeys As DataRow In oDBConn.GetOleDbSchemaTable(OleDbSchemaGuid.Foreign_Keys, Nothing).Rows
            For index As Integer = table_column_pairs.GetLowerBound(0) To table_column_pairs.GetUpperBound(0)
                If rowForeignKeys("FK_TABLE_NAME") = table_column_pairs(index, 0) AndAlso _
                    rowForeignKeys("FK_COLUMN_NAME") = table_column_pairs(index, 1) Then
                    ' Drop the constraint, whatever it happens to be called
                    ExecuteSQL(oDBConn, "ALTER TABLE " & table_column_pairs(index, 0) & " DROP CONSTRAINT " & rowForeignKeys("FK_NAME"))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Constraint_Column_Usage lists one row per constrained column, so a constraint on several
    ''' columns is dropped on its first row. Later attempts fail inside ExecuteSQL and are ignored.
    ''' </summary>
    Protected Sub DropAllConstraints(ByVal oDBConn As OleDbConnection)
        For Each rowConstraintColumns As DataRow In oDBConn.GetOleDbSchemaTable(OleDbSchemaGuid.Constraint_Column_Usage, Nothing).Rows
            Dim sTableName As String = rowConstraintColumns("TABLE_NAME")
            ' StartsWith here is case-sensitive, so only tables whose names begin with these exact
            ' lowercase prefixes are touched.
            If sTableName.StartsWith("input") OrElse sTableName.StartsWith("output") OrElse sTableName.StartsWith("calc") Then
                ' Drop the constraint, whatever it happens to be called
                ExecuteSQL(oDBConn, "ALTER TABLE " & sTableName & " DROP CONSTRAINT " & rowConstraintColumns("CONSTRAINT_NAME"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requires an ID column; a null ID makes the Integer conversion throw.
    ''' </summary>
    Protected Function TableToIDList(ByVal oDBCon As OleDbConnection, ByVal table_name As String) As List(Of Integer)
        Dim m_oConCmd As OleDbCommand = oDBCon.CreateCommand()
        m_oConCmd.CommandText = "SELECT ID FROM " & table_name
        Dim mdr As OleDbDataReader = m_oConCmd.ExecuteReader()
        Dim _idlist As New List(Of Integer)
        Do While mdr.Read()
            _idlist.Add(CType(mdr(0), Integer))
        Loop
        mdr.Close()

        Return _idlist
    End Function
#End Region

    Protected Shared Function GetVersionNumber(ByVal iMajor As Short, ByVal iMinor As Short, ByVal iBuild As Short) As Long
        ' Major takes the bits from 32 up, minor bits 16 to 31, and build the low 16 bits, so
        ' ordinary Long comparison orders versions. Example: 1.2.3 gives 4294967296 + 131072 + 3 =
        ' 4295098371.
        Return ((CLng(iMajor)) << 32) + ((CLng(iMinor)) << 16) + CLng(iBuild)
    End Function

    Public Enum eVersionStatus
        InvalidVersion
        RequiresUpdate
        VersionTooEarly
        VersionTooLate
        Matches
    End Enum


    ' Main Functions
    Public Function CheckFileVersion() As eVersionStatus
        Dim iDBVersMajor As Short = 0
        Dim iDBVersMinor As Short = 0
        Dim iDBVersBuild As Short = 0
        Dim iAppVersMajor As Short = 0
        Dim iAppVersMinor As Short = 0
        Dim iAppVersBuild As Short = 0
        Dim sApplicationName As String = ""
        ' The warning is cleared on every call. The flags are set only by the branches below.
        _sWarning = ""

        Dim dbConnection As OleDbConnection = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;data source=" & _sFilePath)
        Try
            dbConnection.Open()
            Dim m_oConCmd As OleDbCommand = dbConnection.CreateCommand()
            m_oConCmd.CommandText = "SELECT * FROM DatabaseVersionInfo"
            Dim mdr As OleDbDataReader = m_oConCmd.ExecuteReader()
            ' If there are several rows, the last row's values win. If there are none, the name
            ' stays empty and the file is reported as invalid.
            Do While mdr.Read()
                iDBVersMajor = CType(mdr("DatabaseMajorVersion"), Short)
                iDBVersMinor = CType(mdr("DatabaseMinorVersion"), Short)
                iDBVersBuild = CType(mdr("Build"), Short)
                sApplicationName = CType(mdr("CreatorName"), String)
                iAppVersMajor = CType(mdr("CreatorMajorVersion"), Short)
                iAppVersMinor = CType(mdr("CreatorMinorVersion"), Short)
                iAppVersBuild = CType(mdr("PrivateBuild"), Short)
            Loop
            mdr.Close()
            dbConnection.Close()
        Catch ex As OleDbException
            dbConnection.Close()
            _bValid = False
            _sWarning = String.Format("Unable to recognize file format of '{0}'.", _sFilePath)
            Return eVersionStatus.InvalidVersion
        End Try

        'Doesn't have the right app name in it
        If (sApplicationName <> "ReNCAT" AndAlso sApplicationName <> "ReNCAT") Then
            _sWarning = String.Format("'{0}' is not in a recognized file format: '{1} v{2}.{3}.{4}'", _sFilePath, sApplicationName, iDBVersMajor, iDBVersMinor, iDBVersBuild)
            _bValid = False
            Return eVersionStatus.InvalidVersion
        Else
            'Checks the version number of the database
            Dim lCurrentVersion As Long = GetVersionNumber(GlobalSettings.CurrentDBMajorVersion, GlobalSettings.CurrentDbMinorVersion, GlobalSettings.CurrentDbBuild)
            ' FileVersion is set only once the creator name has been accepted.
            _lFileVersion = GetVersionNumber(iDBVersMajor, iDBVersMinor, iDBVersBuild)

            If _lFileVersion = lCurrentVersion Then
                Return eVersionStatus.Matches
            ElseIf _lFileVersion > lCurrentVersion Then
                _sWarning = String.Format("'{0}' is a project file from an newer version of {1} (v{2}.{3}.0.{4})." & vbCrLf & vbCrLf & "You must use a more recent version of the application.", _
                                  _sFilePath, _
                                  Application.ProductName, _
                                  iAppVersMajor, _
                                  iAppVersMinor, _
                                  iAppVersBuild)
                _bValid = False
                Return eVersionStatus.VersionTooLate
            ElseIf _lFileVersion < _earliestSupportedVersion Then
                _sWarning = String.Format("Cannot open '{0}'." & vbCrLf & "It is a project file from an older/unsupported version of {1}.", _
                                  _sFilePath, _
                                  Application.ProductName)
                _bValid = False
                Return eVersionStatus.VersionTooEarly
            ElseIf _lFileVersion < lCurrentVersion Then
                _sWarning = String.Format("'{0}' is a project file from an older version of {1} (v{2}.{3}.0.{4})." & vbCrLf & vbCrLf & "Do you want to convert the file to the new format now?", _
                                  _sFilePath, _
                                  Application.ProductName, _
                                  iAppVersMajor, _
                                  iAppVersMinor, _
                                  iAppVersBuild)
                _bNeedUpdate = True
                Return eVersionStatus.RequiresUpdate
            Else
                _sWarning = String.Format("'{0}' is not a valid {1} project file.", _
                                  _sFilePath, _
                                  Application.ProductName)
                _bValid = False
                Return eVersionStatus.InvalidVersion
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens the path passed in, which may differ from the one checked. The version stamps are
    ''' written only after PerformFileModifications succeeds.
    ''' </summary>
    Public Function UpdateFileVersion(ByVal sFile As String) As Boolean
        Dim dbConnection As OleDbConnection = Nothing
        Try
            dbConnection = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;data source=" & sFile)
            dbConnection.Open()

            ' Perform the file modifications
            If Not PerformFileModifications(dbConnection) Then
                _bValid = False
                Return False
            End If
            ExecuteSQL(dbConnection, _
                        String.Format("UPDATE DatabaseVersionInfo SET DatabaseMajorVersion={0}, DatabaseMinorVersion = {1},  Build ={2}", _
                                      GlobalSettings.CurrentDBMajorVersion, _
                                      GlobalSettings.CurrentDbMinorVersion, _
                                      GlobalSettings.CurrentDbBuild))
            Dim sApplicationVersion() As String = Split(Application.ProductVersion, ".")
            ExecuteSQL(dbConnection, _
                        String.Format("UPDATE DatabaseVersionInfo SET CreatorMajorVersion={0}, CreatorMinorVersion = {1},  PrivateBuild ={2}", _
                                      Integer.Parse(sApplicationVersion(0)), _
                                      Integer.Parse(sApplicationVersion(1)), _
                                      Integer.Parse(sApplicationVersion(2))))

            dbConnection.Close()
            dbConnection.Dispose()
            ' Cleared after disposal so the Finally block does not dispose it again. On a failure
            ' return the Finally block still disposes the connection.
            dbConnection = Nothing
        Catch ex As OleDbException
            _bValid = False
            Return False
        Finally
            If dbConnection IsNot Nothing Then dbConnection.Dispose()
        End Try
        System.GC.Collect()
        Return True
    End Function


    ''' <summary>
    ''' Messages appear on StatusBar when a caller has assigned one, otherwise on the console.
    ''' </summary>
    Protected Sub SetStatusText(ByVal msg As String)
        If Not StatusBar Is Nothing Then
            StatusBar.Text = msg
        Else
            Console.WriteLine(msg)
        End If
    End Sub
End Class
