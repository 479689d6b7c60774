Imports System.IO
Imports Xunit

''' <summary>
''' These tests drive Welcome's checks and buttons on the test's own thread, with Answer clicking
''' the message boxes they raise.
''' </summary>
Public Class WizardTests
    <Fact>
    Sub CheckBackupChoosesBackupWithoutBothDumps()
        NewInstallation()
        Forms.Welcome.appLog.Close()
        Forms.Welcome.LocateInstallation()
        ' With no DordeVexCopy folder, CheckBackup chooses a backup and returns True.
        Assert.True(Forms.Welcome.CheckBackup())

        Directory.CreateDirectory(Forms.Welcome.lfxCopy)
        ' Only the SQLite dump exists, which is not enough to offer a restore, so a backup is
        ' still chosen.
        File.WriteAllText(Forms.Welcome.dbExportSqlite, "")
        ' Resetting isBackup makes the second True come from this call alone.
        Forms.Welcome.isBackup = False
        Assert.True(Forms.Welcome.CheckBackup())
        Assert.False(Forms.Welcome.isRestore)
    End Sub

    <Fact>
    Sub TypedFolderWithABackupOffersItsRestore()
        Dim folder = NewInstallation()
        Directory.CreateDirectory(Path.Combine(folder, "DordeVexCopy"))
        File.WriteAllText(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpMySQL.sql"), "")
        File.WriteAllText(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpSQLite.sql"), "")
        Forms.Welcome.appLog.Close()
        Forms.Welcome.TextBox1.Text = folder

        Assert.True(Forms.Welcome.CheckTextBox())
        ' CheckTextBox raises no message box here. CheckBackup's three questions get: Yes to
        ' restore, No to multi-user, Yes to the destination system.
        Answer("Yes", "No", "Yes")
        Assert.False(Forms.Welcome.CheckBackup())

        Assert.True(Forms.Welcome.isRestore)
        Assert.True(Forms.Welcome.isSingle)
    End Sub

    <Fact>
    Sub TypedFolderWithoutTheVlxIsRejected()
        Dim folder = NewInstallation()
        File.Delete(Path.Combine(folder, "dordevex.vlx"))
        Forms.Welcome.appLog.Close()
        Forms.Welcome.TextBox1.Text = folder

        ' OK dismisses the box reporting the rejected folder, and strPath stays empty.
        Answer("OK")
        Assert.False(Forms.Welcome.CheckTextBox())
        Assert.Equal("", Forms.Welcome.strPath)
    End Sub

    <Fact>
    Sub BackupsBackShowsWelcomeAndCancelAnsweredNoStays()
        NewInstallation()
        ' The backup takes a database of 15000 bytes or less as empty.
        NewSqliteDb(ProjectsTable & "INSERT INTO projects (project_descrip) VALUES (hex(zeroblob(8000)));")
        Dim welcome = Forms.Welcome
        welcome.Show()
        ' The No answers the multi-user question that Next raises, so Backup opens as single user.
        Answer("No")
        welcome.NextButton.PerformClick()
        Dim backup = Forms.Backup
        Assert.True(backup.Visible)
        Assert.False(welcome.Visible)

        ' No to the cancel question keeps Backup open.
        Answer("No")
        backup.CancellationButton.PerformClick()
        Assert.True(backup.Visible)

        backup.backButton.PerformClick()
        Assert.True(welcome.Visible)
        Assert.True(backup.IsDisposed)
    End Sub

    <Fact>
    Sub FolderBrowsedToAfterACancelIsCheckedForABackup()
        Dim folder = NewInstallation()
        NewSqliteDb(ProjectsTable)
        ' Running from the parent folder means Welcome cannot find the installation, so the browse
        ' path is needed.
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
        ' This preselected path is what the dialog returns when OK is clicked.
        Forms.Welcome.FolderBrowserDialog1.SelectedPath = folder

        ' OK to browse, Cancel in the dialog; then Browse: OK to browse, OK for the folder.
        Answer("OK", "Cancel", "OK", "OK")
        Forms.Welcome.Show()
        Forms.Welcome.BrowseButton.PerformClick()

        Assert.Equal(folder, Forms.Welcome.strPath)
        Assert.True(Forms.Welcome.isBackup)
    End Sub
End Class
