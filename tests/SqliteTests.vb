Imports System.IO
Imports Xunit

''' <summary>
''' These tests run the whole program in a process of its own, click through its wizard with Answer,
''' and then check the files, the database and the log it leaves behind.
''' </summary>
Public Class SqliteTests
    ''' <summary>
    ''' The arguments come in pairs: a path relative to root, then that file's text. Parent folders
    ''' are created as needed.
    ''' </summary>
    Private Shared Sub WriteFiles(root As String, ParamArray namesAndTexts As String())
        For i = 0 To namesAndTexts.Length - 1 Step 2
            Dim file = Path.Combine(root, namesAndTexts(i))
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.WriteAllText(file, namesAndTexts(i + 1))
        Next
    End Sub

    ''' <summary>Makes a socket, a file that cannot be opened for reading, at the given path.</summary>
    Private Shared Sub WriteSocket(path As String)
        ' A relative path resolves against the current folder, which NewInstallation set. The
        ' socket file remains after python exits.
        Shell("python3 -c ""import socket; socket.socket(socket.AF_UNIX).bind('" & path & "')""")
    End Sub

    <Fact>
    Sub BackupDumpsTheDatabaseAndCopiesTheContent()
        Dim folder = NewInstallation()
        ' The stale.shx in an earlier backup's Fonts folder must be gone once that backup is
        ' overwritten.
        WriteFiles(folder, "Admin/a.txt", "admin", "Blocks/trees/oak.dwg", "oak", "_install_.xml", "<install/>",
                   "DordeVexCopy/Fonts/stale.shx", "from an earlier backup")
        ' The backup takes a database of 15000 bytes or less as empty.
        NewSqliteDb(ProjectsTable & ProjectDataTable & Rows & "INSERT INTO project_data (data_remarks) VALUES (hex(zeroblob(8000)));")
        Forms.Welcome.appLog.Close()

        ' Single user; Yes to overwrite the earlier backup.
        Answer("Next", "No", "Backup", "Yes", "OK")
        RunTheProgram()

        Dim copy = Path.Combine(folder, "DordeVexCopy")
        Dim data = File.ReadAllText(Path.Combine(copy, "DordeVexDumpSQLite.sql"))
        ' Quotes come out doubled, as sqlite3 writes them in its INSERT statements.
        Assert.DoesNotContain("CREATE", data)
        Assert.Contains("INSERT INTO projects VALUES('P1','First','it''s',NULL,NULL,NULL,1);", data)
        Assert.Contains("INSERT INTO project_data VALUES('P1','REGINFO','LICENSE',", data)
        Dim mysql = File.ReadAllLines(Path.Combine(copy, "DordeVexDumpMySQL.sql"))
        ' Five lines: one projects row and four project_data rows, the three from Rows plus the
        ' zeroblob row.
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
        ' Both dumps hold Rows, and the copy's Admin/a.txt and _install_.xml differ from the
        ' installation's, so the checks show which version survived.
        WriteFiles(folder, "Admin/a.txt", "old", "_install_.xml", "<old/>",
                   "DordeVexCopy/DordeVexDumpMySQL.sql", Rows, "DordeVexCopy/DordeVexDumpSQLite.sql", Rows,
                   "DordeVexCopy/Admin/a.txt", "admin", "DordeVexCopy/Blocks/trees/oak.dwg", "oak", "DordeVexCopy/_install_.xml", "<install/>")
        ' This OLD row must be replaced by P1.
        NewSqliteDb(ProjectsTable & "INSERT INTO projects (project_number) VALUES ('OLD');")
        Forms.Welcome.appLog.Close()

        ' Restore, single user, on the destination system.
        Answer("Yes", "No", "Yes", "Next", "Restore", "Yes", "OK")
        RunTheProgram()

        Dim db = Forms.Welcome.sqliteDb.Replace("\", "/")
        ' The sqlite3 shell's default list mode separates columns with "|".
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
        ' The SQLite dump is not SQL, so sqlite3 exits with code 1.
        WriteFiles(folder, "Admin/a.txt", "old",
                   "DordeVexCopy/DordeVexDumpMySQL.sql", Rows, "DordeVexCopy/DordeVexDumpSQLite.sql", "not SQL",
                   "DordeVexCopy/Admin/a.txt", "admin")
        NewSqliteDb(ProjectsTable)
        Forms.Welcome.appLog.Close()

        ' The program ends at the failure's message box, from the restore's worker thread: it runs in
        ' a process of its own, as the user starts it.
        Answer("Yes", "No", "Yes", "Next", "Restore", "Yes", "OK")
        RunTheProgram()

        Assert.Contains("SQLite database restore process exited with Exit Code: 1", File.ReadAllText(Forms.Welcome.logfile))
        ' "old" remains because the content copy is skipped once the database restore fails.
        Assert.Equal("old", File.ReadAllText(Path.Combine(folder, "Admin", "a.txt")))
    End Sub

    <Fact>
    Sub BackupThatCannotCopyANestedFileLogsItAndDoesNotComplete()
        Dim folder = NewInstallation()
        WriteFiles(folder, "Admin/a.txt", "admin", "Blocks/trees/oak.dwg", "oak")
        ' The socket cannot be opened for reading, so copying Blocks\trees fails part way through.
        WriteSocket("Blocks/trees/pine.sock")
        ' hex(zeroblob(8000)) is 16000 characters, which puts the file above the 15000-byte limit
        ' so it is not taken as empty.
        NewSqliteDb(ProjectsTable & ProjectDataTable & "INSERT INTO projects (project_descrip) VALUES (hex(zeroblob(8000)));")
        Forms.Welcome.appLog.Close()

        ' No earlier DordeVexCopy exists, so no overwrite question comes and the answers skip a
        ' "Yes".
        Answer("Next", "No", "Backup", "OK")
        RunTheProgram()

        Dim log = File.ReadAllText(Forms.Welcome.logfile)
        Assert.Contains("Exception encountered", log)
        Assert.DoesNotContain("Backup process complete", log)
    End Sub

    <Fact>
    Sub BackupAnsweredNoToOverwriteKeepsTheEarlierBackup()
        Dim folder = NewInstallation()
        WriteFiles(folder, "Admin/a.txt", "admin",
                   "DordeVexCopy/DordeVexDumpMySQL.sql", "earlier", "DordeVexCopy/DordeVexDumpSQLite.sql", "earlier")
        ' The 16000-character value keeps the database above 15000 bytes.
        NewSqliteDb(ProjectsTable & "INSERT INTO projects (project_descrip) VALUES (hex(zeroblob(8000)));")
        Forms.Welcome.appLog.Close()

        ' No to the restore, to multi-user and to the overwrite; the program then starts itself again,
        ' and that one is ended here.
        Answer("No", "Next", "No", "Backup", "No")
        RunTheProgram()
        ' pkill exits with 1 when nothing matches, so "; true" keeps Shell from throwing.
        Shell("pkill -f 'net48/LocalDataMigration.exe'; true")

        Assert.Equal("earlier", File.ReadAllText(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpMySQL.sql")))
        Assert.Equal("earlier", File.ReadAllText(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpSQLite.sql")))
        ' Answering No stops the backup before any content is copied.
        Assert.False(Directory.Exists(Path.Combine(folder, "DordeVexCopy", "Admin")))
    End Sub

    <Fact>
    Sub RestoreThatCannotCopyANestedFileBackLogsIt()
        Dim folder = NewInstallation()
        WriteFiles(folder, "DordeVexCopy/DordeVexDumpMySQL.sql", Rows, "DordeVexCopy/DordeVexDumpSQLite.sql", Rows,
                   "DordeVexCopy/Blocks/trees/oak.dwg", "oak")
        ' The socket makes copying the backup's Blocks\trees back into the installation fail.
        WriteSocket("DordeVexCopy/Blocks/trees/pine.sock")
        NewSqliteDb(ProjectsTable)
        Forms.Welcome.appLog.Close()

        Answer("Yes", "No", "Yes", "Next", "Restore", "Yes", "OK")
        RunTheProgram()

        Assert.Contains("Exception encountered while restoring F/X Server content", File.ReadAllText(Forms.Welcome.logfile))
    End Sub
End Class
