Imports System.IO
Imports Xunit

Public Class SqliteTests
    Private Shared Sub WriteFiles(root As String, ParamArray namesAndTexts As String())
        For i = 0 To namesAndTexts.Length - 1 Step 2
            Dim file = Path.Combine(root, namesAndTexts(i))
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.WriteAllText(file, namesAndTexts(i + 1))
        Next
    End Sub

    <Fact>
    Sub BackupDumpsTheDatabaseAndCopiesTheContent()
        Dim folder = NewInstallation()
        WriteFiles(folder, "Admin/a.txt", "admin", "Blocks/trees/oak.dwg", "oak", "_install_.xml", "<install/>",
                   "DordeVexCopy/Fonts/stale.shx", "from an earlier backup")
        ' The backup takes a database of 15000 bytes or less as empty.
        NewSqliteDb(ProjectsTable & ProjectDataTable & Rows & "INSERT INTO project_data (data_remarks) VALUES (hex(zeroblob(8000)));")
        Forms.Welcome.Show()
        Answer("No")
        Forms.Backup.Show()
        Assert.Equal("SQLITE", Forms.Backup.dbSelection)

        Answer("Yes", "OK")
        Forms.Backup.NextButton_Click(Nothing, EventArgs.Empty)
        WaitFor(Forms.BackupRun.BackgroundWorker1)

        Dim copy = Path.Combine(folder, "DordeVexCopy")
        Dim data = File.ReadAllText(Path.Combine(copy, "DordeVexDumpSQLite.sql"))
        Assert.DoesNotContain("CREATE", data)
        Assert.Contains("INSERT INTO projects VALUES('P1','First','it''s',NULL,NULL,NULL,1);", data)
        Assert.Contains("INSERT INTO project_data VALUES('P1','REGINFO','LICENSE',", data)
        Dim mysql = File.ReadAllLines(Path.Combine(copy, "DordeVexDumpMySQL.sql"))
        Assert.Equal(5, mysql.Length)
        Assert.All(mysql, Sub(line) Assert.StartsWith("INSERT INTO ", line))
        Assert.Equal("admin", File.ReadAllText(Path.Combine(copy, "Admin", "a.txt")))
        Assert.Equal("oak", File.ReadAllText(Path.Combine(copy, "Blocks", "trees", "oak.dwg")))
        Assert.Equal("<install/>", File.ReadAllText(Path.Combine(copy, "_install_.xml")))
        Assert.False(Directory.Exists(Path.Combine(copy, "Fonts")))
    End Sub

    <Fact>
    Sub RestoreRebuildsTheDatabaseAndCopiesTheContentBack()
        Dim folder = NewInstallation()
        WriteFiles(folder, "Admin/a.txt", "old", "_install_.xml", "<old/>",
                   "DordeVexCopy/DordeVexDumpMySQL.sql", Rows, "DordeVexCopy/DordeVexDumpSQLite.sql", Rows,
                   "DordeVexCopy/Admin/a.txt", "admin", "DordeVexCopy/Blocks/trees/oak.dwg", "oak", "DordeVexCopy/_install_.xml", "<install/>")
        NewSqliteDb(ProjectsTable & "INSERT INTO projects (project_number) VALUES ('OLD');")
        Answer("Yes", "No", "Yes")
        Forms.Welcome.Show()
        Forms.Restore.Show()
        Assert.Equal("SQLITE", Forms.Restore.dbSelection)

        Answer("Yes", "OK")
        Forms.Restore.NextButton_Click(Nothing, EventArgs.Empty)
        WaitFor(Forms.RestoreRun.BackgroundWorker1)

        Dim db = Forms.Welcome.sqliteDb.Replace("\", "/")
        Assert.Equal("P1" & vbLf, Shell("sqlite3 '" & db & "' 'SELECT project_number FROM projects;'"))
        Assert.Equal("USAGE|kept" & vbLf & "TREE|oak" & vbLf,
                     Shell("sqlite3 '" & db & "' 'SELECT data_type, data_remarks FROM project_data ORDER BY data_type DESC;'"))
        Dim log = File.ReadAllText(Forms.Welcome.logfile)
        Assert.DoesNotContain("Exit Code", log)
        Assert.DoesNotContain("Exception", log)
        Assert.Equal("admin", File.ReadAllText(Path.Combine(folder, "Admin", "a.txt")))
        Assert.Equal("oak", File.ReadAllText(Path.Combine(folder, "Blocks", "trees", "oak.dwg")))
        Assert.Equal("<install/>", File.ReadAllText(Path.Combine(folder, "_install_.xml")))
    End Sub

    <Fact>
    Sub RestoreFromADumpThatIsNotSqlLogsTheExitCodeAndCopiesNothingBack()
        Dim folder = NewInstallation()
        WriteFiles(folder, "Admin/a.txt", "old",
                   "DordeVexCopy/DordeVexDumpMySQL.sql", Rows, "DordeVexCopy/DordeVexDumpSQLite.sql", "not SQL",
                   "DordeVexCopy/Admin/a.txt", "admin")
        NewSqliteDb(ProjectsTable)
        Forms.Welcome.appLog.Close()

        ' The program ends at the failure's message box, from the restore's worker thread: it runs in
        ' a process of its own, as the user starts it.
        Answer("Yes", "No", "Yes", "Next", "Restore", "Yes", "OK")
        Dim program = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppContext.BaseDirectory, "LocalDataMigration.exe") & """") With {.UseShellExecute = False})
        Dim ended = program.WaitForExit(60000)
        If Not ended Then program.Kill()
        Assert.True(ended)

        Assert.Contains("SQLite database restore process exited with Exit Code: 1", File.ReadAllText(Forms.Welcome.logfile))
        Assert.Equal("old", File.ReadAllText(Path.Combine(folder, "Admin", "a.txt")))
    End Sub
End Class
