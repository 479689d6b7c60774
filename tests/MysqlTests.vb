Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Each test starts with NewInstallation, so the forms and the current folder are fresh, and then
''' calls the forms' methods directly on the test's own thread against the dordevex database that
''' the mysql command reaches.
''' </summary>
Public Class MysqlTests
    Private Const Driver = "MySQL ODBC 8.0 Unicode Driver"

    <Fact>
    Sub WelcomeFindsTheMysqlInstallationThroughTheRegistry()
        NewInstallation()
        Forms.Welcome.appLog.Close()

        ' The expected path is the mysql folder under Stubs, which sits four folders above the
        ' test binaries.
        Forms.Welcome.LocateMysqlInstallation()

        Assert.True(Forms.Welcome.mysqlInst)
        Assert.Equal(Path.Combine(Stubs, "mysql"), Forms.Welcome.mysqlInstPath)
    End Sub

    <Fact>
    Sub WithoutItsDataFileMysqlGivesWayToSqlite()
        Dim folder = NewInstallation()
        ' With data\ibdata1 gone, Welcome is expected to give up on MySQL and fall back to the
        ' SQLite database made just below.
        File.Delete(Path.Combine(folder, "data", "ibdata1"))
        NewSqliteDb(ProjectsTable)
        Forms.Welcome.appLog.Close()
        Forms.Welcome.LocateInstallation()

        ' The answers are queued before DBSearch because its message boxes are modal and block
        ' this thread until the answerer clicks No and then OK.
        Answer("No", "OK")
        Forms.Welcome.DBSearch()

        Assert.False(Forms.Welcome.mysqlInst)
        Assert.Null(Forms.Welcome.mysqlDb)
    End Sub

    <Fact>
    Sub BackupExportsTheDatabaseIntoBothDumps()
        Dim folder = NewInstallation()
        NewSqliteDb(ProjectsTable)
        ' Rebuilding both tables gives the dump known counts: one projects row and three
        ' project_data rows.
        Mysql("DROP TABLE IF EXISTS projects, project_data;" & ProjectsTable & ProjectDataTable & Rows)
        ' Showing Welcome sets lfxCopy and the dump paths that the backup writes to.
        Forms.Welcome.Show()
        Forms.Backup.appLog.Close()
        Forms.BackupRun.appLog.Close()
        Directory.CreateDirectory(Forms.Welcome.lfxCopy)

        Forms.BackupRun.MysqlBackup()

        Dim full = File.ReadAllText(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpMySQL.sql"))
        Assert.Contains("CREATE TABLE `project_data`", full)
        ' CountOf counts each statement, so one row per INSERT statement is expected: one for
        ' projects and three for project_data.
        Assert.Equal(1, CountOf("INSERT INTO `projects` VALUES", full))
        Assert.Equal(3, CountOf("INSERT INTO `project_data` VALUES", full))
        Dim data = File.ReadAllText(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpSQLite.sql"))
        ' The SQLite-format dump carries data only, with 1 + 3 = 4 INSERT statements and no
        ' CREATE.
        Assert.DoesNotContain("CREATE", data)
        Assert.Equal(4, CountOf("INSERT INTO ", data))
    End Sub

    <Fact>
    Sub RestoreRebuildsTheTablesFromTheDumpWithoutRegistrationRows()
        NewInstallation()
        NewSqliteDb(ProjectsTable)
        ' Projects holds a single OLD row, so a restore that stops before its import leaves
        ' exactly "OLD".
        Mysql("DROP TABLE IF EXISTS projects, project_data;" & ProjectsTable & ProjectDataTable & "INSERT INTO projects (project_number) VALUES ('OLD');")
        Forms.Welcome.Show()
        Directory.CreateDirectory(Forms.Welcome.lfxCopy)
        File.WriteAllText(Forms.Welcome.dbExportMysql, Rows)
        Forms.Restore.appLog.Close()
        Forms.Restore.odbcDriver = "No Such Driver"
        Forms.RestoreRun.appLog.Close()
        ' CancelAsync throws InvalidOperationException while this is False, so it is set before
        ' MysqlRestore runs outside the worker.
        Forms.RestoreRun.BackgroundWorker1.WorkerSupportsCancellation = True
        ' MysqlRestore is private, so it is looked up by reflection. If the name changes,
        ' GetMethod returns Nothing and Invoke fails with a NullReferenceException.
        Dim mysqlRestore = GetType(RestoreRun).GetMethod("MysqlRestore", BindingFlags.NonPublic Or BindingFlags.Instance)

        ' Tables that cannot be made, through a driver that is not there, stop it before the import.
        Answer("OK")
        mysqlRestore.Invoke(Forms.RestoreRun, Nothing)
        ' With --batch and --skip-column-names, mysql prints each row followed by a line feed, so
        ' one row reads "OLD" & vbLf.
        Assert.Equal("OLD" & vbLf, Mysql("SELECT project_number FROM projects;"))

        Forms.RestoreRun.odbcDriver = Driver
        mysqlRestore.Invoke(Forms.RestoreRun, Nothing)

        Assert.Equal("P1" & vbLf, Mysql("SELECT project_number FROM projects;"))
        ' The LICENSE row is expected to be dropped. Sorting by data_type DESC puts USAGE before
        ' TREE, and batch output separates the columns with a tab.
        Assert.Equal("USAGE" & vbTab & "kept" & vbLf & "TREE" & vbTab & "oak" & vbLf,
                     Mysql("SELECT data_type, data_remarks FROM project_data ORDER BY data_type DESC;"))
        ' ProjectDataTable creates no key, so a key on data_remarks shows that the restore created
        ' the table again.
        Assert.Contains("KEY `data_remarks`", Mysql("SHOW CREATE TABLE project_data;"))
    End Sub

    Private Function CountOf(text As String, within As String) As Integer
        ' Removing every match and dividing the lost length by the text's length gives the count.
        ' For "ab" in "abxab", 5 - 1 = 4 and 4 \ 2 = 2.
        Return (within.Length - within.Replace(text, "").Length) \ text.Length
    End Function
End Class
