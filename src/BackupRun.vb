' Runs one backup pass from a form. Load checks the chosen installation folder, keeps or clears
' the earlier copy folder, counts the files to move and starts BackgroundWorker1. On the worker
' thread, DoWork first dumps the database named by dbSelection, using mysqldump or an extracted
' sqlite3 run under cmd.exe. Unless cancellation is pending, it then copies the listed folders
' into lfxCopy with CopyDirectory. xFilesCount and xFilesTransferred are shared between the
' threads to drive the percentage shown by ProgressChanged, and RunWorkerCompleted returns to the
' Backup form on cancel or exits after failure or success. Each log entry after the first reopens
' appLog in append mode and closes it again, so the file is not held open between writes.
Imports System.IO

Public Class BackupRun
    ''' <summary>
    ''' temp holds the scratch folder path that SqliteBackup sets and deletes at its end.
    ''' </summary>
    Private dbtempsqlite, testdir, mysqldir, dbBackup, temp As Object
    ''' <summary>
    ''' xFilesCount is the divisor, fixed by Load before the worker starts. xFilesTransferred is
    ''' only added to on the worker thread, by CopyDirectory per file and by DordevexContentBackup
    ''' per folder.
    ''' </summary>
    Public xFilesCount, xFilesTransferred As Integer
    ''' <summary>
    ''' These settings are read from the Welcome and Backup forms once, when this form is created,
    ''' so they must already be set there by then.
    ''' </summary>
    Public vlx As Object = Welcome.vlx
    Public lfxCopy As Object = Welcome.lfxCopy
    Public strPath As Object = Welcome.strPath
    Public folders As Object = Welcome.Folders
    Public dbExportMysql As Object = Welcome.dbExportMysql
    Public dbExportSqlite As Object = Welcome.dbExportSqlite
    Public dbSelection As Object = Backup.dbSelection
    Public mysqlInstPath As Object = Welcome.mysqlInstPath
    Public tempDir As Object = Welcome.tempdir
    Public logfile As Object = Welcome.logfile
    ''' <summary>
    ''' Opened in append mode when the form is created. Load writes its header through this writer
    ''' and closes it; every later entry opens and closes its own writer on the same file.
    ''' </summary>
    Public appLog As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)

    ''' <summary>
    ''' The order matters. The install check and the overwrite question come before anything is
    ''' deleted, the target folder is recreated before counting, and the worker starts only once
    ''' xFilesCount is final, because DoWork divides by it.
    ''' </summary>
    Public Sub BackupRun_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label2.Text = ""
        Icon = My.Resources.DordeVex_light
        CenterToParent()

        Try
            appLog.WriteLine("----------------------------------------------------")
            appLog.WriteLine("Beginning Backup Process:  " & Now)
            appLog.WriteLine("----------------------------------------------------")
            ' The & operator turns any Nothing field into an empty piece, so the header still
            ' shows which properties arrived blank.
            appLog.WriteLine(Now & " | Received properties: lfxCopy=" & lfxCopy & ", strPath=" & strPath & ", dbExportMySQL=" & dbExportMysql & ", dbExportSQLite=" & dbExportSqlite & ", dbSelection" &
                             "=" & dbSelection & ", mysqlInstPath=" & mysqlInstPath)
            appLog.Close()

            'Verify if NorvoRo exists in selected directory
            If Not File.Exists(Path.Combine(strPath, vlx)) Then
                MsgBox("There appears to be some missing files in the selected NorvoRo directory, please verify this is a valid installation or select a new location.")
                Welcome.Show()
                Me.Close()
                End
            End If

            'If directory exists ask user if it should be purged, else exit
            If Directory.Exists(lfxCopy) Then
                ' Yes removes the old copy tree, files included, before a new one is made. No logs
                ' the choice and restarts the application, leaving the earlier copy and its dump
                ' files in place.
                Dim Result As MsgBoxResult = MsgBox("DordeVexCopy directory already exists, would you like to overwrite it?", MsgBoxStyle.YesNo, "Backup Already Exists")
                Select Case Result
                    Case MsgBoxResult.Yes
                        Do While (Directory.Exists(lfxCopy))
                            Directory.Delete(lfxCopy, True)
                        Loop

                    Case MsgBoxResult.No
                        appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                        appLog.WriteLine(Now & " | User has chosen not to overwrite the existing NorvoRo copy directory, exiting migration.")
                        appLog.Close()
                        Me.Close()
                        Application.Restart()
                        Exit Sub
                End Select
            End If

            ' Only after the question, so that No keeps the earlier backup's dumps.
            'if mysql.csv or sqlite.csv exist, delete
            If File.Exists(dbExportMysql) Then
                File.Delete(dbExportMysql)
            End If

            If File.Exists(dbExportSqlite) Then
                File.Delete(dbExportSqlite)
            End If

            'Add slight delay before performing second directory exists to prevent race conditions
            Threading.Thread.Sleep(500)

            'Create landfxcopy directory
            Directory.CreateDirectory(lfxCopy)

            'Add slight delay to ensure directory is created before continuing with migration
            Threading.Thread.Sleep(500)

            'Verify landfxcopy directory path exists
            If Not Directory.Exists(lfxCopy) Then
                'File could not be created
                MsgBox("Unable to create landfxcopy directory, please check permissions on the DordeVex folder to ensure you have write access and try again.")
                appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                appLog.WriteLine(Now & " | Unable to create the NorvoRo copy directory, exiting migration.")
                appLog.Close()
                Application.Exit()
                End
            End If

            'Enumerate number of files in each folder and sum total number of files that need to be transferred
            xFilesCount = 1
            ' xFilesCount starts at 1, which keeps the divisor above zero even when none of the
            ' folders exist; then 0 of 1 gives 0 percent. Each item is appended to strPath with no
            ' separator added, so either the folder entries or strPath must supply it, just as the
            ' copy step builds its paths.
            For Each item In folders
                If IO.Directory.Exists(strPath & item) Then
                    ' One more for the folder itself, which the copy step counts too.
                    xFilesCount += IO.Directory.GetFiles(strPath & item, "*.*", SearchOption.AllDirectories).Length + 1
                End If
            Next

            ' Both flags must be set before the worker runs, because ReportProgress and
            ' CancelAsync throw InvalidOperationException when their flag is False.
            BackgroundWorker1.WorkerReportsProgress = True
            BackgroundWorker1.WorkerSupportsCancellation = True
            If Not BackgroundWorker1.IsBusy Then
                BackgroundWorker1.RunWorkerAsync()
            End If

        Catch ex As Exception

            ' Any failure before the worker starts ends up here. The log gets the message and
            ' stack trace, then explorer.exe's /select, argument opens a window with the log file
            ' highlighted before the application exits.
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Exception encountered while beginning the backup process")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while beginning the backup. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()
        End Try

    End Sub


    ''' <summary>
    ''' Runs on the worker thread. Only the exact strings MYSQL and SQLITE choose a database dump;
    ''' any other dbSelection goes straight to the content copy.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        BackgroundWorker1.ReportProgress(0)

        If dbSelection = "MYSQL" Then
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Executing MySQL database backup")
            appLog.Close()

            MysqlBackup()
            ' Neither dump routine adds to xFilesTransferred, so this reports the same as the
            ' first call: with an xFilesCount of 13, CInt(0 / 13 * 100) is 0.
            BackgroundWorker1.ReportProgress(CInt(xFilesTransferred / xFilesCount * 100))

        ElseIf dbSelection = "SQLITE" Then
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Executing SQLite database backup")
            appLog.Close()

            SqliteBackup()
            BackgroundWorker1.ReportProgress(CInt(xFilesTransferred / xFilesCount * 100))
        End If

        ' A dump routine that failed has called CancelAsync, so CancellationPending is True here.
        ' Setting e.Cancel skips the folder copy and makes RunWorkerCompleted take its cancelled
        ' branch.
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
        Else
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Executing server installation content backup")
            appLog.Close()

            DordevexContentBackup()
        End If
    End Sub

    ''' <summary>
    ''' Raised on the UI thread for each ReportProgress call, so the bar and label can be set here.
    ''' The figures are 0 or a share of xFilesCount; any value the bar rejects is shown in a message
    ''' box and cancels the worker.
    ''' </summary>
    Private Sub Backgroundworker1_ProgressChanged(ByVal Sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        ProgressBar1.Style = ProgressBarStyle.Marquee
        If (e.ProgressPercentage <= Me.ProgressBar1.Maximum) Then
            If e.ProgressPercentage <= ProgressBar1.Maximum Then
                Try
                    ProgressBar1.Value = e.ProgressPercentage
                    Label2.Text = e.ProgressPercentage.ToString & " %"
                Catch ex As Exception
                    MsgBox(String.Format(ex.Message))
                    BackgroundWorker1.CancelAsync()
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork returns or throws. e.Cancelled is True only when DoWork
    ''' set e.Cancel, and an exception thrown out of DoWork arrives as e.Error. Otherwise the run
    ''' finished, and the bar is forced to 100 because the last reported figure falls short by the
    ''' extra 1 that Load starts the count with.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        If e.Cancelled = True Then
            ProgressBar1.Value = 0
            MsgBox("Backup cancelled.")
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Backup process cancelled")
            appLog.Close()

            Label2.Text = ""
            Me.Hide()
            Backup.Show()

        ElseIf e.Error IsNot Nothing Then
            MsgBox("Backup process failed with due to an unexpected error. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")

            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Backup process failed due to the following error:")
            appLog.WriteLine(e.Error.Message)
            appLog.WriteLine(e.Error.StackTrace)
            appLog.Close()

            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()

        Else
            ProgressBar1.Value = 100

            MsgBox("Backup process complete! Please bring the landfxcopy directory along with this utility to the new system to begin the restore process.")

            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Backup process complete")
            appLog.Close()

            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Runs mysqldump twice through one cmd.exe session in mysqlInstPath\bin, so the executable
    ''' resolves from the working folder and the shell does the &gt; redirection. Closing standard
    ''' input after both command lines ends the session, which is what lets WaitForExit return.
    ''' </summary>
    Sub MysqlBackup()

        Dim mysqlProc As New Process
        mysqlProc.StartInfo.FileName = "cmd.exe"
        mysqlProc.StartInfo.UseShellExecute = False
        mysqlProc.StartInfo.WorkingDirectory = mysqlInstPath & "\bin"
        mysqlProc.StartInfo.CreateNoWindow = True
        mysqlProc.StartInfo.RedirectStandardInput = True
        mysqlProc.StartInfo.RedirectStandardOutput = True
        mysqlProc.Start()

        Dim input As StreamWriter = mysqlProc.StandardInput


        Try
            ' The first dump is the full database with one INSERT per row. The second drops table
            ' definitions, locks, comments, key toggles, charset lines and name quoting, leaving
            ' compact row-by-row INSERTs in the dbExportSqlite file. Both output paths are quoted
            ' so that paths with spaces reach the shell intact.
            input.WriteLine("mysqldump.exe --password=YOUR_DB_PASSWORD --user=root --extended-insert=FALSE dordevex > """ & dbExportMysql & """")
            input.WriteLine("mysqldump.exe --password=YOUR_DB_PASSWORD --user=root --no-create-info --skip-add-drop-table --skip-add-locks --skip-quote-names --skip-comments --skip-disable-keys --skip-set-charset --compact --extended-insert=FALSE dordevex > """ & dbExportSqlite & """")


            input.Close()
            mysqlProc.WaitForExit()

            ' ExitCode belongs to cmd.exe, not directly to either mysqldump run.
            If mysqlProc.ExitCode <> 0 Then
                BackgroundWorker1.CancelAsync()
                appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                appLog.WriteLine(Now & " | MySQL database backup failed with Exit Code:" & mysqlProc.ExitCode)
                appLog.Close()

                MsgBox("The MySQL database backup failed with Exit Code: " & mysqlProc.ExitCode & ". A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
                Process.Start("explorer.exe", "/select," & logfile)
                Application.Exit()
            End If

            mysqlProc.Close()

        Catch ex As Exception
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Exception encountered while backing up the MySQL database")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while backing up the MySQL database. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' Works in three stages: extract the embedded sqlite3.exe into a temp folder, write a
    ''' dot-command script for it, then run it through cmd.exe with the script on standard input. If
    ''' extraction fails, the routine returns after CancelAsync, so DoWork sees the pending
    ''' cancellation, skips the folder copy, and the run ends on the cancelled branch.
    ''' </summary>
    Sub SqliteBackup()
        'create system temp directory to create a config file for sqlitedump, extract sqlitedump, create temp database from dump file, export tables to be imported into mysql, do not convert sqlite db on client system.
        temp = My.Computer.FileSystem.SpecialDirectories.Temp & "\DordeVexMigration"
        Dim tempsqlite3 As String = temp & "\sqlite3.exe"

        Try
            Directory.CreateDirectory(temp)
            ' File.WriteAllBytes replaces any sqlite3.exe left in the folder by an earlier run.
            File.WriteAllBytes(tempsqlite3, My.Resources.sqlite3)


        Catch ex As Exception
            ' Without the helper there is nothing to run: the backup stops here, cancelled.
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Exception encountered creating temp directory for the SQLite database backup")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while creating the temp directory for the SQLite backup. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Exit Sub
        End Try

        'cd to temp directory, create config file, specify dump and transfer backup file
        Dim configfile = temp & "\backup.txt"
        ' sqlite3 dot-commands get forward slashes in the output paths, quoted for spaces.
        Dim dumpFolder = lfxCopy.Replace("\", "/")
        configfile.Replace("\", "/")
        Try
            ' File.Create creates or truncates backup.txt, so each run writes a fresh script. The
            ' database opened is a fixed path, not one derived from strPath.
            Using SW As StreamWriter = New StreamWriter(File.Create(configfile))
                SW.WriteLine(".open C:/ProgramData/DordeVex/data/dordevex.db")
                ' .output stays in effect until changed, so the data-only .dump (INSERTs, no table
                ' definitions) goes to the SQLite file. Both selects below go to the MySQL file.
                SW.WriteLine(".output """ & dumpFolder & "/DordeVexDumpSQLite.sql""")
                SW.WriteLine(".dump --data-only")

                ' .mode insert with a table name makes each following select print its rows as
                ' INSERT statements into that table, so projects and project_data come out as
                ' loadable statements.
                SW.WriteLine(".mode insert projects")
                SW.WriteLine(".output """ & dumpFolder & "/DordeVexDumpMySQL.sql""")
                SW.WriteLine("select * from projects;")
                SW.WriteLine(".mode insert project_data")
                SW.WriteLine("select * from project_data;")
                SW.WriteLine(".exit")
            End Using


        Catch ex As Exception
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Exception encountered creating the SQLite database dump config file")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while creating the SQLite database dump config file. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()
        End Try

        'Create Sqlite backup file

        Dim sqlite3 As New Process
        sqlite3.StartInfo.FileName = "cmd.exe"
        sqlite3.StartInfo.UseShellExecute = False
        sqlite3.StartInfo.WorkingDirectory = temp
        sqlite3.StartInfo.CreateNoWindow = True
        sqlite3.StartInfo.RedirectStandardInput = True
        sqlite3.StartInfo.RedirectStandardOutput = True
        sqlite3.Start()

        Dim input As StreamWriter = sqlite3.StandardInput

        ' cmd.exe feeds backup.txt to sqlite3.exe's standard input. The bare executable name
        ' resolves because the working folder is temp, where the executable was extracted.
        input.WriteLine("sqlite3.exe < """ & configfile & """")
        input.Close()
        sqlite3.WaitForExit()

        ' As in the MySQL path, this ExitCode is that of cmd.exe.
        If sqlite3.ExitCode <> 0 Then
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | SQLite database backup failed with Exit Code:" & sqlite3.ExitCode)
            appLog.Close()

            MsgBox("The SQLite database backup failed with Exit Code: " & sqlite3.ExitCode & ". A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()
        End If

        sqlite3.Close()

        Try
            ' The temp folder holding the extracted executable and the script is removed
            ' recursively, and the empty loop waits until it no longer shows as existing. A
            ' failure here is logged and shown but does not cancel the run, so the content copy
            ' still goes ahead.
            Directory.Delete(temp, True)
            Do

            Loop While (Directory.Exists(temp))
        Catch ex As Exception
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Exception encountered while deleting temp files created during backup")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while checking for an existing backup. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
        End Try

    End Sub

    ''' <summary>
    ''' Copies each entry of folders that exists under strPath to the same relative place under
    ''' lfxCopy, reporting progress after each one. It then copies _install_.xml from the top of
    ''' strPath if that file is present. Cancellation is checked after every folder, so a cancel
    ''' requested during a folder takes effect once that folder is done.
    ''' </summary>
    Sub DordevexContentBackup()

        Try
            Dim done As Boolean = False
            ' The loop body runs at most once: done is set at the end, and Exit While leaves early
            ' on cancellation.
            While (Not BackgroundWorker1.CancellationPending And done = False)
                For Each item In folders
                    If IO.Directory.Exists(strPath & item) Then
                        CopyDirectory(strPath & item, lfxCopy & item)
                        ' This adds one per folder on top of the per-file counts in CopyDirectory,
                        ' as Load counts them. For example, 2 folders holding 10 files give a
                        ' count of 13 and a final total of 12, which is 92 percent.
                        xFilesTransferred += 1
                        BackgroundWorker1.ReportProgress(CInt(xFilesTransferred / xFilesCount * 100))
                    End If
                    If BackgroundWorker1.CancellationPending Then
                        Exit While
                    End If
                Next
                If File.Exists(Path.Combine(strPath, "_install_.xml")) Then
                    ' File.Copy is called without overwrite, so an _install_.xml already in
                    ' lfxCopy would throw into the Catch below.
                    File.Copy(Path.Combine(strPath, "_install_.xml"),
                    Path.Combine(lfxCopy, "_install_.xml"))
                End If
                done = True
            End While

        Catch ex As Exception
            ' Any copy failure lands here, including one rethrown from a nested CopyDirectory
            ' call.
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | Exception encountered ")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while checking for an existing backup. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' Copies one folder tree recursively: the destination folder first, then the folder's own
    ''' files, then each subfolder by a recursive call. Each copied file adds one to
    ''' xFilesTransferred; folders add nothing here. If the file list cannot be read for lack of
    ''' access, the folder stays empty at the destination, its subfolders are skipped, and their
    ''' files are never counted.
    ''' </summary>
    Public Sub CopyDirectory(ByVal sOriginal As String, ByVal sDestination As String)
        Dim thisDir As New DirectoryInfo(sOriginal)
        Dim infoFiles() As FileInfo
        Directory.CreateDirectory(sDestination)

        Try
            infoFiles = thisDir.GetFiles
        Catch ex As UnauthorizedAccessException
            Exit Sub
        End Try

        For Each fiCurrFile As FileInfo In infoFiles
            ' The part of the full path after sOriginal is the file's path relative to the folder.
            ' With sOriginal C:\A and file C:\A\x.txt, the suffix is \x.txt, which is appended to
            ' sDestination after another backslash. This needs sOriginal to match the start of
            ' FullName, and copying without overwrite throws if the target already exists.
            File.Copy(fiCurrFile.FullName, sDestination & "\" & fiCurrFile.FullName.Substring(sOriginal.Length))
            xFilesTransferred += 1
        Next

        Try
            For Each diCurrDir As DirectoryInfo In thisDir.GetDirectories
                CopyDirectory(diCurrDir.FullName, sDestination & "\" & diCurrDir.FullName.Substring(sOriginal.Length))
            Next
        Catch ex As Exception
            ' A subfolder's failure goes on to the caller's catch, which logs it.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Yes requests cancellation and then calls Application.Exit directly rather than waiting for
    ''' RunWorkerCompleted. No leaves the run going.
    ''' </summary>
    Private Sub CancellationButton_Click(sender As Object, e As EventArgs) Handles CancellationButton.Click
        Dim Result As MsgBoxResult = MsgBox("Do you want to cancel the backup process?", MsgBoxStyle.YesNo, "Cancel Backup")
        Select Case Result
            Case MsgBoxResult.Yes
                BackgroundWorker1.CancelAsync()
                BackgroundWorker1.Dispose()
                Application.Exit()
            Case MsgBoxResult.No
                Exit Sub
        End Select
    End Sub


End Class
