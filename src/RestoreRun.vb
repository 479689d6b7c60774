' Runs the restore step of a migration on a background worker. The Load handler logs the settings
' copied from the Welcome and Restore forms, counts the files to be restored and starts
' BackgroundWorker1. DoWork first rebuilds the database, either MySQL through ODBC and the mysql
' client or SQLite through an extracted sqlite3.exe, then copies the saved folders and
' _install_.xml from lfxcopy back under strPath. Progress flows from DoWork through ReportProgress
' to the progress bar, and RunWorkerCompleted chooses the final message by whether the run was
' cancelled, failed or finished. Logging reopens logFile in append mode and closes it after each
' entry, and the failure handlers in Load and the restore methods log, show the log in Explorer
' and exit the application.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.Odbc

Public Class RestoreRun
    ''' <summary>
    ''' Running count of copied files plus one per restored folder, raised by CopyDirectory and
    ''' DordevexContentRestore. It has no declared type, so it starts as Nothing, which the first +=
    ''' 1 treats as 0.
    ''' </summary>
    Public xFilesTransferred
    ''' <summary>
    ''' Denominator for the progress percentage; Load sets it before the worker starts, and it is
    ''' never reset afterwards.
    ''' </summary>
    Public xFilesCount
    ''' <summary>
    ''' These initializers read the Welcome and Restore forms when this form is created, so those
    ''' forms must already hold their final values by then; later changes there are not seen here.
    ''' </summary>
    Public lfxcopy = Welcome.lfxCopy
    Public strPath = Welcome.strPath
    Public folders = Welcome.Folders
    Public sqlitedb = Welcome.sqliteDb
    Public mysqldb = Welcome.mysqlDb
    Public odbcDriver = Restore.odbcDriver
    Public mysqlInstPath = Welcome.mysqlInstPath 'Path to MySQL server/workbench application that contains batch scripts (dropTestRegInfoMySQL.bat and runMySQL.bat)
    ''' <summary>
    ''' Compared with "MYSQL" and "SQLITE" in DoWork; any other value skips the database step and
    ''' goes straight to the content copy.
    ''' </summary>
    Public dbselection = Restore.dbSelection
    Public tempDir = Welcome.tempdir
    Public logFile = Welcome.logfile
    ''' <summary>
    ''' Opened when the form is created and closed in Load after the first entries. Every later
    ''' write reopens logFile in append mode and closes it again, so any new log line must do the
    ''' same.
    ''' </summary>
    Public appLog As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)

    ''' <summary>
    ''' Must finish counting before RunWorkerAsync, because the worker divides by xFilesCount as
    ''' soon as the first folder is copied.
    ''' </summary>
    Private Sub RestoreRun_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.DordeVex_light
            Me.CenterToParent()

            'Log entry indicating start of Restore process
            appLog.WriteLine("----------------------------------------------------")
            appLog.WriteLine("Beginning Restore Process:" & Now)
            appLog.WriteLine("----------------------------------------------------")
            'Log entry of values received from previous dialogs
            appLog.WriteLine(Now & " | Received properties: " & "lfxCopy=" & lfxcopy & ", " & "strPath=" & strPath & ", " &
                            "mysqlDb=" & mysqldb & ", " & "sqliteDb=" & sqlitedb & ", " & "odbcDriver=" & odbcDriver & "," & " " &
                            "mysqlInstPath=" & mysqlInstPath & ", " & "dbSelection=" & dbselection)
            ' After this close, appLog is not usable until it is reassigned by OpenTextFileWriter.
            appLog.Close()

            'Set xFilesCount to 1 to use as a divisor
            'File count should not be 0
            xFilesCount = 1

            'Adding file counts together for a total count of files throughout the list path(s)
            For Each folderItem In folders
                ' Missing folders are skipped here and in DordevexContentRestore alike, so the
                ' total and the copied count cover the same folders.
                If Directory.Exists(lfxcopy & folderItem) Then
                    ' Plain concatenation, so the separator has to come from a trailing backslash
                    ' on lfxcopy or a leading one on the folder entry. The folder itself counts
                    ' one, as in the copy. Example: folders of 40 and 58 files give xFilesCount =
                    ' 1 + 41 + 59 = 101.
                    xFilesCount += Directory.GetFiles(lfxcopy & folderItem, "*.*", SearchOption.AllDirectories).Length + 1
                End If
            Next

            ' Both flags must be set before RunWorkerAsync, or ReportProgress and CancelAsync
            ' would throw InvalidOperationException.
            BackgroundWorker1.WorkerReportsProgress = True
            BackgroundWorker1.WorkerSupportsCancellation = True

            ' Load runs once per form instance, so the IsBusy check only matters if the worker was
            ' already started elsewhere.
            If BackgroundWorker1.IsBusy <> True Then
                BackgroundWorker1.RunWorkerAsync()
            End If

        Catch ex As Exception
            ' Reopened because appLog was closed at the end of the logging block, and the
            ' exception may come from any later step.
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | Exception encountered ")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while checking for an existing backup. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logFile)
        End Try
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object,
                                         ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        ' Zero resets the bar and label before the database step, which may take a while with no
        ' further reports.
        BackgroundWorker1.ReportProgress(0)

        '/*************************************************************************************************************
        '# Calling either SQLite or MySQL restore, pending database selection from backup metadata.                   *
        ' *************************************************************************************************************/
        'MySQL Restore
        If dbselection = "MYSQL" Then
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | " & "Beginning MySQL database restore")
            appLog.Close()

            MysqlRestore()

            ' A fixed 10 marks the end of the database step; the content copy then reports its own
            ' file-based percentage, which can be lower than 10 until enough files are copied.
            BackgroundWorker1.ReportProgress(10)

            'SQLite Restore
        ElseIf dbselection = "SQLITE" Then
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | " & "Beginning SQLite database restore")
            appLog.Close()

            SqliteRestore()

            BackgroundWorker1.ReportProgress(10)
        End If

        ' Each restore method calls CancelAsync on failure, so a failed database step ends DoWork
        ' here with e.Cancel set and the content copy skipped.
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        Else
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | " & "Beginning F/X Server content restore")
            appLog.Close()
            'Calling subroutine to restore F/X Server content
            'The contents restored are saved in the folders subdirectories and the _install_.xml file
            DordevexContentRestore()
        End If
    End Sub

    '/**************************************************************************************************
    ' # Update progress bar
    ' **************************************************************************************************/
    Private Sub Backgroundworker1_ProgressChanged(ByVal Sender As Object, ByVal e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' Runs on the UI thread, so the controls can be changed here and not in DoWork.
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        ProgressBar1.Style = ProgressBarStyle.Marquee

        If e.ProgressPercentage <= ProgressBar1.Maximum Then
            If e.ProgressPercentage <= ProgressBar1.Maximum Then
                ' Only the upper bound is checked first; a negative percentage makes the Value
                ' assignment throw, which lands in this Catch and cancels the worker.
                Try
                    ProgressBar1.Value = e.ProgressPercentage
                    Label2.Text = e.ProgressPercentage.ToString() + " %"
                Catch myException As Exception
                    MsgBox(String.Format(myException.Message))
                    BackgroundWorker1.CancelAsync()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised once DoWork returns. e.Cancelled is set only by the check after the database step; a
    ''' cancel noticed inside DordevexContentRestore ends its loop, but DoWork then returns
    ''' normally.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        If e.Cancelled = True Then
            ProgressBar1.Value = 0
            MsgBox("Restore cancelled.")

            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | Restore process cancelled")
            appLog.Close()
            Label2.Text = ""
            Me.Hide()

            ' Returns the user to the Restore form instead of exiting, so the restore can be set
            ' up again.
            Restore.Show()

        ElseIf e.Error IsNot Nothing Then
            ' e.Error carries exceptions that the restore methods did not catch themselves, such
            ' as a failure while writing the log in DoWork.
            MsgBox("An unexpected error occurred during the restore process. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")

            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | The following error was encountered during the restore process")
            appLog.WriteLine(e.Error.Message)
            appLog.WriteLine(e.Error.StackTrace)
            appLog.Close()

            Process.Start("explorer.exe", "/select," & logFile)
            Application.Exit()

        Else
            ' Set directly because the last per-folder report can stay below 100; with the example
            ' total of 101, copying all 100 units reports 99.
            ProgressBar1.Value = 100
            MsgBox("Restore process complete!")
            Application.Exit()

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the two tables empty over ODBC, then loads the MySQL dump from lfxcopy and removes
    ''' REGINFO rows except USAGE through the mysql command-line client.
    ''' </summary>
    Private Sub MysqlRestore()
        '/**************************************************************************************************
        ' # Creating database tables and Calling mysql executable to restore lfx database
        ' **************************************************************************************************/
        Dim strConnect = "DRIVER={" & odbcDriver & "};" & "SERVER=localhost;" & "DATABASE=dordevex;" & "USER=ODBC;"
        ' The tables are dropped and recreated empty, so the dump's inserts load into the fresh
        ' structure and no rows from an earlier install remain.
        Dim sqlDropProjects = "Drop table if exists projects;"
        Dim sqlDropProjectData = "Drop table if exists project_data;"
        Dim sqlCreateProjects = "CREATE TABLE projects(project_number char(12), project_name char(50), project_descrip char(254), detail_tree char(1), detail_shrub char(1), detail_gc char(1), project_type tinyint);"
        Dim sqlCreateProjectData = "CREATE TABLE project_data(project_number char(12), data_group char(10), data_type char(30), data_code char(15), data_code2 char(55), data_code3 char(30), data_name1 char(55), data_name2 char(45), data_name3 char(50), data_attrib char(120), data_detail char(30), data_remarks text, data_symbol_group char(40), data_symbol char(50), data_symbol360 char(40), data_symbol_attrib char(25), data_symbol_scale numeric(7,2), data_num int, data_class int, data_gpm numeric(9,4), data_psi int, data_radius numeric(5,2), INDEX project_number(project_number), INDEX data_group(data_group), INDEX data_type(data_type), INDEX data_code(data_code), INDEX data_code2(data_code2), INDEX data_code3(data_code3), INDEX data_name1(data_name1), INDEX data_name2(data_name2), INDEX data_name3(data_name3), INDEX data_attrib(data_attrib), INDEX data_detail(data_detail), INDEX data_remarks(data_remarks(100)));"

        ' The commands share this one connection, which must be opened before the first
        ' ExecuteNonQuery.
        Dim cn As OdbcConnection = New OdbcConnection(strConnect)
        Dim cmdDropProjects = New OdbcCommand(sqlDropProjects, cn)
        Dim cmdDropProjectData = New OdbcCommand(sqlDropProjectData, cn)
        Dim cmdCreateProjects = New OdbcCommand(sqlCreateProjects, cn)
        Dim cmdCreateProjectData = New OdbcCommand(sqlCreateProjectData, cn)

        Try
            cn.Open()
            'Drop tables
            cmdDropProjects.ExecuteNonQuery()
            cmdDropProjectData.ExecuteNonQuery()
            'Create new tables
            cmdCreateProjects.ExecuteNonQuery()
            cmdCreateProjectData.ExecuteNonQuery()
        Catch myException As Exception
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | Exception encountered while creating new MySQL database tables")
            appLog.WriteLine(myException.Message)
            appLog.WriteLine(myException.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while creating the new MySQL database tables. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logFile)
            Application.Exit()
            ' Exit Sub inside Catch still runs the Finally block, so the connection is closed
            ' before the method returns.
            Exit Sub
        Finally
            If cn.State = ConnectionState.Open Then
                cn.Close()
            End If
        End Try
        '/**************************************************************************************************
        ' # Calling MySQL database dump file through command line to import SQL database dump
        ' **************************************************************************************************/
        Dim mysqlProc As Process = New Process
        ' cmd.exe is driven through redirected standard input, which lets the < redirection in the
        ' first command feed the dump file to mysql.
        mysqlProc.StartInfo.FileName = "cmd.exe"
        mysqlProc.StartInfo.UseShellExecute = False
        'Using working directory to locate dbms installation's bin directory, where the mysql executable resides
        'Must use single backslash for directory delimiter
        mysqlProc.StartInfo.WorkingDirectory = mysqlInstPath & "\bin"
        ' No console window is shown, and standard output is redirected but never read.
        mysqlProc.StartInfo.CreateNoWindow = True
        mysqlProc.StartInfo.RedirectStandardInput = True
        mysqlProc.StartInfo.RedirectStandardOutput = True
        mysqlProc.Start()

        ' Each line written here is read as input by cmd.exe, or by the mysql client while it is
        ' running.
        Dim stdIn As StreamWriter = mysqlProc.StandardInput

        'Import database dump into dordevex database
        stdIn.WriteLine("mysql --password=YOUR_MYSQL_PASSWORD --user=root dordevex < """ & Path.Combine(lfxcopy, "DordeVexDumpMySQL.sql") & """")
        'Open dordevex database for deleting test data
        stdIn.WriteLine("mysql --password=YOUR_MYSQL_PASSWORD --user=root dordevex ")
        ' The interactive mysql client started on the line above reads these lines from the same
        ' redirected input, up to EXIT.
        stdIn.WriteLine("use dordevex;")
        ' Runs after the import so the REGINFO rows brought in by the dump are removed, keeping
        ' only those with data_type USAGE.
        stdIn.WriteLine("DELETE FROM project_data where data_group = 'REGINFO' and data_type <> 'USAGE';")
        stdIn.WriteLine("EXIT")
        ' Closing input ends cmd.exe once it has run the queued commands; without it WaitForExit
        ' would never return.
        stdIn.Close()

        ' Blocks the worker thread, not the UI, until the shell and both mysql runs finish.
        mysqlProc.WaitForExit()

        ' A non-zero code only cancels and exits; there is no Exit Sub, so mysqlProc.Close still
        ' runs.
        If mysqlProc.ExitCode <> 0 Then
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | MySQL database restore exited with the following Exit Code: " & mysqlProc.ExitCode)
            appLog.Close()

            MsgBox("The MySQL database restore process exited with the following exit code: " & mysqlProc.ExitCode & ". A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logFile)
            Application.Exit()
        End If

        mysqlProc.Close()

    End Sub

    ''' <summary>
    ''' Extracts sqlite3.exe into a temp folder, writes a command script that recreates the database
    ''' file and loads the SQLite dump, runs it through cmd.exe, then removes the temp folder.
    ''' </summary>
    Private Sub SqliteRestore()
        Try
            ' The same folder holds the executable and the script, and it is removed as a whole at
            ' the end.
            Dim sqliteWorkingDir = My.Computer.FileSystem.SpecialDirectories.Temp & "\DordeVexMigration"
            Dim sqliteExecutable = sqliteWorkingDir & "\sqlite3.exe"

            IO.Directory.CreateDirectory(sqliteWorkingDir)

            ' Writing the embedded bytes each time overwrites any copy left by an earlier run.
            IO.File.WriteAllBytes(sqliteExecutable, My.Resources.sqlite3)

            '/**************************************************************************************************
            ' # Creating txt file with sqlite commands to create lfx.db database
            ' **************************************************************************************************/

            'Deleted existing database
            If IO.File.Exists(sqlitedb) Then
                ' The file is removed first so the .open below creates a new empty database and
                ' the CREATE TABLE lines do not fail on existing tables.
                IO.File.Delete(sqlitedb)
            End If

            'Create sqlite text file to be used to build DordeVex.db database in C:\ProgramData\DordeVex\data directory
            Dim sqliteTxtFile = sqliteWorkingDir & "\restore.txt"
            ' The sqlite3 dot-commands are given forward slashes, matching the .open path, and a
            ' quoted path, which may hold spaces.
            Dim dumpFolder = lfxcopy.Replace("\", "/")

            ' File.Create truncates any earlier script, and Using closes the file before sqlite3
            ' reads it.
            Using sw As StreamWriter = New StreamWriter(File.Create(sqliteTxtFile))
                'Add sqlite database dump commands to text file
                sw.WriteLine(".open C:/ProgramData/DordeVex/data/dordevex.db")
                'Note the tables in the asql file are backup tables
                sw.WriteLine("CREATE TABLE projects (project_number char(12), project_name char(50), project_descrip char(254), detail_tree char(1), detail_shrub char(1), detail_gc char(1), project_type tinyint );")
                sw.WriteLine("CREATE TABLE project_data (project_number char(12), data_group char(10), data_type char(30), data_code char(15), data_code2 char(55), data_code3 char(30), data_name1 char(55), data_name2 char(45), data_name3 char(50), data_attrib char(120), data_detail char(30), data_remarks text, data_symbol_group char(40), data_symbol char(50), data_symbol360 char(40), data_symbol_attrib char(25), data_symbol_scale numeric(7,2), data_num int, data_class int, data_gpm numeric(9,4), data_psi int, data_radius numeric(5,2) );")
                sw.WriteLine("CREATE INDEX project_number on project_data(project_number);")
                sw.WriteLine("CREATE INDEX data_group on project_data(data_group);")
                sw.WriteLine("CREATE INDEX data_type on project_data(data_type);")
                sw.WriteLine("CREATE INDEX data_code on project_data(data_code);")
                sw.WriteLine("CREATE INDEX data_code2 on project_data(data_code2);")
                sw.WriteLine("CREATE INDEX data_code3 on project_data(data_code3);")
                sw.WriteLine("CREATE INDEX data_name1 on project_data(data_name1);")
                sw.WriteLine("CREATE INDEX data_name2 on project_data(data_name2);")
                sw.WriteLine("CREATE INDEX data_name3 on project_data(data_name3);")
                sw.WriteLine("CREATE INDEX data_attrib on project_data(data_attrib);")
                sw.WriteLine("CREATE INDEX data_detail on project_data(data_detail);")
                sw.WriteLine("CREATE INDEX data_remarks on project_data(data_remarks);")
                ' The dump is read after the tables and indexes exist, so its rows go into the
                ' structure created above.
                sw.WriteLine(".read """ & dumpFolder & "/DordeVexDumpSQLite.sql""") 'Read the .sql file and add the data to the existing SQLite database
                ' As in the MySQL path, only REGINFO rows whose data_type is USAGE are kept after
                ' the import.
                sw.WriteLine("DELETE FROM project_data where data_group = 'REGINFO' AND data_type <> 'USAGE';")
                sw.WriteLine(".exit")
            End Using

            Dim sqliteProc As Process = New Process
            sqliteProc.StartInfo.FileName = "cmd.exe"
            sqliteProc.StartInfo.UseShellExecute = False
            'Using working directory to locate sqlite executable
            sqliteProc.StartInfo.WorkingDirectory = sqliteWorkingDir
            sqliteProc.StartInfo.CreateNoWindow = True
            sqliteProc.StartInfo.RedirectStandardInput = True
            sqliteProc.StartInfo.RedirectStandardOutput = True
            sqliteProc.Start()

            Dim sqliteIn As StreamWriter = sqliteProc.StandardInput

            ' Run from the working directory set above, so the bare name sqlite3.exe resolves to
            ' the extracted copy.
            sqliteIn.WriteLine("sqlite3.exe < """ & sqliteTxtFile & """")

            sqliteIn.Close()

            ' The script ends with .exit, and input is already closed, so the shell exits once
            ' sqlite3 finishes.
            sqliteProc.WaitForExit()

            ' As with MySQL, a non-zero code cancels and exits without leaving the method, so the
            ' cleanup below still runs.
            If sqliteProc.ExitCode <> 0 Then
                BackgroundWorker1.CancelAsync()
                appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
                appLog.WriteLine(Now & " | SQLite database restore process exited with Exit Code: " & sqliteProc.ExitCode)
                appLog.Close()

                MsgBox("The SQLite database restore process exited with Exit Code: " & sqliteProc.ExitCode & ". A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
                Process.Start("explorer.exe", "/select," & logFile)
                Application.Exit()
            End If

            sqliteProc.Close()

            'Deleting working directory with temp files
            IO.Directory.Delete(sqliteWorkingDir, True)
            ' Waits until the deleted folder no longer shows as existing before the method
            ' returns.
            While (IO.Directory.Exists(sqliteWorkingDir))
            End While
        Catch myException As Exception
            ' Any exception, including a failed extraction or deletion, cancels the worker so
            ' DoWork skips the content copy.
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | Exception encountered while restoring SQLite database")
            appLog.WriteLine(myException.Message)
            appLog.WriteLine(myException.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while restoring the SQLite database. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logFile)
            Application.Exit()
        End Try
    End Sub

    '/**************************************************************************************************
    ' # Copy DordeVex content from IntermediateLocation to ODBC data source location
    ' **************************************************************************************************/
    Private Sub DordevexContentRestore()

        ' Copies each saved folder back to its original place under strPath, reporting progress
        ' after each one, and then restores _install_.xml.
        Try
            Dim complete As Boolean = False
            ' The body sets complete to True at its end, so it runs at most once; the loop only
            ' gives a way to stop early through Exit Do.
            Do Until BackgroundWorker1.CancellationPending Or complete = True
                'Copying files and folders back to their original locations as read from the _install_.xml metadata file
                For Each folderItem In folders
                    If Directory.Exists(lfxcopy & folderItem) Then
                        ' lfxcopy and strPath are joined to the folder entry by plain
                        ' concatenation, so both must be written in the same separator style as in
                        ' Load.
                        CopyDirectory(lfxcopy & folderItem, strPath & folderItem)

                        ' Counts one extra unit per folder on top of the per-file counts from
                        ' CopyDirectory, as Load does.
                        xFilesTransferred += 1
                        ' The quotient is a Double that converts to the Integer argument by
                        ' rounding. Example: 41 copied of 101 gives 40.59 and reports 41.
                        BackgroundWorker1.ReportProgress((xFilesTransferred / xFilesCount) * 100)
                    End If

                    If BackgroundWorker1.CancellationPending Then
                        ' Leaving through Exit Do also skips the _install_.xml copy below.
                        Exit Do
                    End If
                Next

                ' Copied last, and with overwrite, so an existing _install_.xml at strPath is
                ' replaced.
                If File.Exists(Path.Combine(lfxcopy, "_install_.xml")) Then
                    File.Copy(Path.Combine(lfxcopy, "_install_.xml"), Path.Combine(strPath, "_install_.xml"), True)
                End If

                ' Setting this ends the loop on its first pass.
                complete = True

            Loop

        Catch myException As Exception
            BackgroundWorker1.CancelAsync()
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now & " | Exception encountered while restoring F/X Server content")
            appLog.WriteLine(myException.Message)
            appLog.WriteLine(myException.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while restoring F/X Server content. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logFile)
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' Exits the application straight after requesting cancellation, without waiting for
    ''' RunWorkerCompleted, so the cancelled-path messages there are not reached from this button.
    ''' </summary>
    Private Sub CancellationButton_Click(sender As Object, e As EventArgs) Handles CancellationButton.Click
        Dim response As MsgBoxResult

        response = MsgBox("Do you want to cancel the restore?", vbYesNo, "Cancel Restore")

        If response = vbYes Then
            BackgroundWorker1.CancelAsync()
            ' Dispose is called right after CancelAsync, while DoWork may still be running.
            BackgroundWorker1.Dispose()
            Application.Exit()
        End If

    End Sub

    '/**************************************************************************************************
    ' # Subroutine for copying directories and files 
    ' **************************************************************************************************/
    Private Sub CopyDirectory(ByVal sOriginal As String, ByVal sDestination As String)

        '/* Create a new instance of the DirectoryInfo object.
        '*/
        Dim oDir As New IO.DirectoryInfo(sOriginal)
        ' Copies sOriginal into sDestination recursively, overwriting files that already exist,
        ' and adds one to xFilesTransferred for each copied file.
        Dim MyFiles() As IO.FileInfo
        Dim MyFile As IO.FileInfo
        Dim MyDirectory As IO.DirectoryInfo
        '/* IF doesn't already exist, create the "destination" directory
        '*/
        IO.Directory.CreateDirectory(sDestination)
        '/* Populate an array of FileInfo objects with information about each
        '  file in the directory.
        ' */
        '/* IF File Access Authorization Denied:
        '*/
        Try
            ' Only files directly in this folder; subfolders are handled by the recursion below.
            MyFiles = oDir.GetFiles()
        Catch excpt As UnauthorizedAccessException
            ' A folder whose listing is denied is skipped with its subfolders, but the empty
            ' destination folder has already been created.
            Exit Sub
        End Try
        '/* Loop through the arrMyFiles() array and copy each file to
        '  the given destination location and overwrite existing file at copy destination
        ' */
        For Each MyFile In MyFiles
            ' The relative name is cut from FullName by the length of sOriginal, so sOriginal must
            ' match the start of FullName exactly. Example: "C:\a\b" and "C:\a\b\x.txt" leave
            ' "\x.txt", which is appended after another backslash.
            File.Copy(MyFile.FullName, sDestination & "\" & MyFile.FullName.Substring(sOriginal.Length), True)
            xFilesTransferred += 1
        Next

        '/* Recursion
        '  Loop through each of the subdirectories under the given path.
        '  Then call this function recursively to get the contents of the
        '  subdirectory.
        ' */
        Try
            ' Exceptions from subdirectories are thrown on to the handler in
            ' DordevexContentRestore, which logs them.
            For Each MyDirectory In oDir.GetDirectories()
                ' Each subfolder's relative path is built the same way, so the folder tree is
                ' rebuilt level by level under sDestination.
                CopyDirectory(MyDirectory.FullName, sDestination & "\" & MyDirectory.FullName.Substring(sOriginal.Length))
            Next
        Catch excpt As Exception
            ' Rethrowing keeps the original stack trace for the log written by
            ' DordevexContentRestore.
            Throw
        End Try

    End Sub

End Class
