' Runs the first step of a backup/restore wizard. It finds the installation folder (the current
' directory first, then a folder browser or a typed path), decides whether to back up or to
' restore an earlier dump, and checks which local database is available: a MySQL Server install
' with its ibdata1 file, or the SQLite file under common application data. Load, the Next button
' and the Browse button each run the same order: locate the folder until lfxInst is set, then
' CheckBackup, then DBSearch. The public fields hold the paths and flags these steps share, and
' Next shows the Backup or Restore form according to those flags. Progress and exceptions go to
' one log file in the temp folder.
Imports System.IO
Imports Microsoft.Win32

Public Class Welcome
    ''' <summary>
    ''' Vendor key read from the 32-bit registry view under HKLM. It stays Nothing when that key is
    ''' absent, and it is what LocateMysqlInstallation returns.
    ''' </summary>
    Public mysqlReg As RegistryKey
    ''' <summary>
    ''' Untyped, so it holds an Object. It is set to the Location value of the last matching "MySQL
    ''' Server" subkey, with any trailing backslash removed, and stays Nothing when no server is
    ''' found.
    ''' </summary>
    Public mysqlInstPath
    Public mysqlInstVer As String
    Public mysqlInstReg

    Public strPath As String
    ''' <summary>
    ''' When not empty, this path is put back into strPath after a rejected or cancelled browse, and
    ''' it is emptied once used.
    ''' </summary>
    Public tempPath As String = ""
    Public lfxCopy As String
    Public mysqlDb As String
    Public programData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    ''' <summary>
    ''' Whether this one fixed file exists is the only test made for a SQLite database.
    ''' </summary>
    Public sqliteDb As String = Path.Combine(programData, "DordeVex\data\dordevex.db")
    ''' <summary>
    ''' Each entry begins with a backslash, so it must be appended to a root by string
    ''' concatenation. Path.Combine would treat it as rooted and drop the root.
    ''' </summary>
    Public Folders As New List(Of String) _
        From {"\Admin", "\Administration", "\Blocks", "\Data\backup", "\Details", "\Fonts", "\Hatch\Layers", "\Lighting", "\Linetypes", "\Patterns", "\Sketchup", "\Revit", "\Rhino"}
    Public vlx As String = "dordevex.vlx"
    ''' <summary>
    ''' Starts as "ibdata1". LocateMysqlDb stores the picked file's name here, and any other value
    ''' switches its loop to the "wrong file" prompt.
    ''' </summary>
    Public mysqlFileName As String = "ibdata1"

    Public dbExportMysql As String
    Public dbExportSqlite As String
    ''' <summary>
    ''' Set when the folder browser is cancelled. It ends the locate loops in Load and
    ''' LocateInstallation, and BrowseButton_Click and DBSearch clear it.
    ''' </summary>
    Public browseCancel As Boolean = False

    ''' <summary>
    ''' Becomes True once a folder containing the file named by vlx is confirmed. Nothing in this
    ''' class sets it back to False.
    ''' </summary>
    Public lfxInst As Boolean = False
    Public mysqlInst As Boolean = False
    Public isSingle As Boolean = False
    ''' <summary>
    ''' CheckBackup sets isBackup or isRestore. isSingle then chooses SQLite over MySQL for a
    ''' restore.
    ''' </summary>
    Public isBackup As Boolean = False
    Public isRestore As Boolean = False

    Public tempdir As String = My.Computer.FileSystem.SpecialDirectories.Temp
    Public logfile As String = Path.Combine(tempdir, "DordeVexLocalDataMigration.log")
    ''' <summary>
    ''' Opened at construction with append False, so each run truncates the previous log. Every
    ''' later write reopens the file in append mode and closes it again.
    ''' </summary>
    Public appLog As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logfile, False)

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Sub Welcome_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.DordeVex_light
        Me.CenterToScreen()

        Try
            appLog.WriteLine("----------------------------------------------------")
            appLog.WriteLine("Land F/X Local Data Migration logfile:  " & Now)
            appLog.WriteLine("----------------------------------------------------")
            ' Closed right after the header so that each later step can reopen the file for
            ' appending.
            appLog.Close()
            ' Usually a single pass, because LocateInstallation runs its own dialog loop. Stopping
            ' on browseCancel keeps Load from prompting again after the user cancels.
            Do Until lfxInst = True Or browseCancel = True
                LocateInstallation()
            Loop
            ' The backup and database checks run only when a folder was found. After a cancel the
            ' form stays open, and Next or Browse can finish the job.
            If lfxInst = True Then
                CheckBackup()
                DBSearch()
            End If
        Catch ex As Exception
            ' Reopened in append mode so the header written above is kept.
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | " & "Exception encountered in initial load function")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered during the startup procedures. A new window will open ")
            ' The /select switch opens Explorer with the log file highlighted.
            Process.Start("explorer.exe", "/select," & logfile)
        End Try
    End Sub

    Private Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click
        ' Once a folder is located, the flags pick the next form. If neither flag is set, the form
        ' is still hidden.
        If lfxInst = True Then
            If isBackup = True Then
                Backup.Show()
            ElseIf isRestore = True Then
                Restore.Show()
            End If
            Me.Hide()
        Else
            ' With no folder located yet, the typed path is validated and the checks run, but the
            ' form stays; a second click moves on.
            CheckTextBox()
            If lfxInst = True Then
                CheckBackup()
                DBSearch()
            Else
                MsgBox("You must browse to your Land F/X Installation before continuing.")
            End If
        End If
    End Sub
    Private Sub CancellationButton_Click(sender As Object, e As EventArgs) Handles CancellationButton.Click
        Dim exitAnswer As MsgBoxResult
        exitAnswer = MsgBox("Do you want to cancel the backup/restore process?", MsgBoxStyle.YesNo, "Cancel Backup/Restore?")
        ' Any answer other than Yes leaves the wizard running.
        If exitAnswer <> vbYes Then
            Exit Sub
        Else
            Application.Exit()
        End If
    End Sub

    Public Sub BrowseButton_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click
        ' Cleared first so a cancel from an earlier browse does not end the dialog loop in
        ' LocateInstallation at once. It is cleared again afterwards so this cancel does not carry
        ' over either. A folder found by this browse is checked for a backup and its databases,
        ' as Load does.
        browseCancel = False
        ' Remembers whether a folder was already located. The checks below run only when this
        ' browse changes that from False to True, so a second successful browse does not ask the
        ' backup and database questions again.
        Dim found = lfxInst
        LocateInstallation()
        browseCancel = False
        If lfxInst = True And found = False Then
            CheckBackup()
            DBSearch()
        End If
    End Sub

    ''' <summary>
    ''' Returns strPath. When the current directory holds the file named by vlx, all paths are
    ''' derived from it without a dialog. Otherwise the folder browser repeats until the file is
    ''' found or the user cancels.
    ''' </summary>
    Public Function LocateInstallation()
        Try
            strPath = Environment.CurrentDirectory
            If File.Exists(Path.Combine(strPath, vlx)) Then
                lfxInst = True
                TextBox1.Text = strPath
                ' For strPath C:\Install this gives C:\Install\DordeVexCopy,
                ' C:\Install\data\ibdata1 and both dump files inside the copy folder.
                lfxCopy = Path.Combine(strPath, "DordeVexCopy")
                mysqlDb = Path.Combine(strPath, "data\ibdata1")
                dbExportMysql = Path.Combine(lfxCopy, "DordeVexDumpMySQL.sql")
                dbExportSqlite = Path.Combine(lfxCopy, "DordeVexDumpSQLite.sql")
            Else
                MsgBox("The Migration Tool does not appear to be running from within a Land F/X installation, please browse to " &
                       "your Land F/X installation to continue.")
                ' With strPath cleared, the loop first tests the bare file name against the
                ' current directory, which has just failed. So the dialog is always shown at least
                ' once.
                strPath = ""
                If strPath = "" Then
                    Do Until File.Exists(Path.Combine(strPath, vlx)) Or browseCancel = True
                        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
                            TextBox1.Text = FolderBrowserDialog1.SelectedPath
                            strPath = FolderBrowserDialog1.SelectedPath
                            ' After a rejection the path is reset, so the loop condition fails
                            ' again and the dialog reopens.
                            If Not File.Exists(Path.Combine(strPath, vlx)) Then
                                MsgBox("That does not appear to be an active Land F/X installation, please select an appropriate Land F/X folder and try again.")
                                If tempPath <> "" Then
                                    strPath = tempPath
                                    TextBox1.Text = tempPath
                                    tempPath = ""
                                Else
                                    strPath = ""
                                    TextBox1.Text = Nothing
                                End If
                            Else
                                lfxInst = True
                                lfxCopy = Path.Combine(strPath, "DordeVexCopy")
                                mysqlDb = Path.Combine(strPath, "data\ibdata1")
                                dbExportMysql = Path.Combine(lfxCopy, "DordeVexDumpMySQL.sql")
                                dbExportSqlite = Path.Combine(lfxCopy, "DordeVexDumpSQLite.sql")
                            End If
                        Else
                            ' A cancel ends this loop and the one in Load, and lfxInst keeps its
                            ' earlier value.
                            browseCancel = True
                            ' With tempPath at its initial value, strPath is simply emptied here.
                            If tempPath IsNot Nothing Then
                                strPath = tempPath
                                tempPath = ""
                            End If
                        End If
                    Loop
                End If
            End If
        Catch ex As Exception
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | " & "Exception encountered locating MySQL database file")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered while locating the Land F/X installation. A new window will open containing the logfile for this " &
                   "migration attempt, please send this to Land F/X Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            ' An exception here ends the application, after the log has been written and shown.
            Application.Exit()
        End Try
        Return strPath
    End Function

    ''' <summary>
    ''' Returns isBackup. When the copy folder holds both dump files, the user is asked whether to
    ''' restore, and the SQLite dump's timestamp is shown in the prompt. Yes sets isRestore; No sets
    ''' isBackup. A missing folder or a missing dump file sets isBackup without asking.
    ''' </summary>
    Public Function CheckBackup()

        Try
            If Directory.Exists(lfxCopy) Then
                If File.Exists(dbExportMysql) And File.Exists(dbExportSqlite) Then
                    ' The date is converted to a String using the current culture's format.
                    Dim sqlLastWrite As String = File.GetLastWriteTime(dbExportSqlite)
                    Dim restoreBackup As MsgBoxResult = MsgBox("A backup from " & sqlLastWrite & " was found, do you want to restore using this backup?",
                                                               MsgBoxStyle.YesNo, "Backup Found")
                    Select Case restoreBackup
                        Case vbYes
                            isRestore = True
                            ' The question is worded so that Yes means multi-user. isSingle is set
                            ' only on No, and a multi-user restore goes through MySQL.
                            Dim installSingle As MsgBoxResult = MsgBox("Is this installation going to be for a Multi-User environment or accessed by multiple users at a time?",
                                               MsgBoxStyle.YesNo, "Install Type")
                            Select Case installSingle
                                Case vbYes
                                Case vbNo
                                    isSingle = True
                            End Select
                        Case vbNo
                            isBackup = True
                    End Select
                Else
                    isBackup = True
                End If
            Else
                isBackup = True
            End If
            If isRestore = True Then
                ' On a restore, answering No ends the tool with the instruction to carry it and
                ' the copy folder to the new system. Yes continues on this machine.
                Dim sourceOrDestination As MsgBoxResult = MsgBox("Is this your destination or new system?",
                                                                   MsgBoxStyle.YesNo, "Destination System")
                Select Case sourceOrDestination
                    Case vbYes
                    Case vbNo
                        MsgBox("It's time to restore to your new system, please bring the Migration Tool and the DordeVexCopy directory to your new system and run the tool again to complete the migration.", MsgBoxStyle.OkOnly, "Backup Complete")
                        ' Application.Exit does not return from this method at once, so the log
                        ' lines below still run.
                        Application.Exit()
                End Select
            End If
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            If isRestore = True Then
                appLog.WriteLine(Now & " | " & "User has chosen to restore the content of the existing DordeVex backup")
                If isSingle = True Then
                    appLog.WriteLine(Now & " | " & "User has chosen to restore to a Single User environment using SQLite")
                Else
                    appLog.WriteLine(Now & " | " & "User has chosen to restore to a Multi-User environment using MySQL")
                End If
            Else
                appLog.WriteLine(Now & " | " & "Backing up the current Land F/X installation")
            End If
            appLog.Close()
        Catch ex As Exception
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | " & "Exception encountered while checking for an existing backup")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered while checking for an existing backup. A new window will open containing the logfile for this " &
                   "migration attempt, please send this to Land F/X Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
        End Try
        Return isBackup
    End Function

    ''' <summary>
    ''' Returns lfxInst. Paths are rebuilt from the text box only when strPath is empty, so a typed
    ''' value is used after a failed check has cleared strPath. A trailing backslash is added when
    ''' missing: "C:\Install" becomes "C:\Install\".
    ''' </summary>
    Public Function CheckTextBox()
        Try
            If strPath = "" Then
                If TextBox1.Text.EndsWith("\") Then
                    strPath = TextBox1.Text
                Else
                    strPath = TextBox1.Text & "\"
                End If
                lfxCopy = strPath & "\DordeVexCopy"
                mysqlDb = strPath & "\data\ibdata1"
                dbExportMysql = Path.Combine(lfxCopy, "DordeVexDumpMySQL.sql")
                dbExportSqlite = Path.Combine(lfxCopy, "DordeVexDumpSQLite.sql")
            End If

            If Not File.Exists(strPath & "\" & vlx) Then
                MsgBox("That does not appear to be an active Land F/X installation, please select the appropriate Land F/X folder and try again.")
                ' Cleared so that the next Next click rebuilds every path from the text box.
                strPath = ""
            Else
                lfxInst = True
            End If
        Catch ex As Exception
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | " & "Exception encountered in CheckTextBox function")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered while checking for an active Land F/X installation. A new window will open containing the logfile for this " &
                   "migration attempt, please send this to Land F/X Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
        End Try
        Return lfxInst
    End Function

    ''' <summary>
    ''' Returns mysqlInst. The registry lookup is skipped for a single-user restore, so only SQLite
    ''' is checked there. If MySQL is present but LocateMysqlDb gives up, or there is no MySQL at
    ''' all, the SQLite file must exist. Otherwise the user is told and the application exits,
    ''' whatever button is pressed.
    ''' </summary>
    Public Function DBSearch()
        If isSingle <> True Then
            LocateMysqlInstallation()
        End If
        If mysqlInst = True Then
            ' Cleared so that a cancel from the folder browse does not carry past this point.
            browseCancel = False
            LocateMysqlDb()
            If mysqlDb Is Nothing Then
                If Not File.Exists(sqliteDb) Then
                    MsgBox("No local databases found on this system, please ensure there is an active Local Data Land F/X installation " &
                           "on this system and try again.", MsgBoxStyle.OkCancel, "No Local Database Found")
                    Application.Exit()
                End If
            End If
        Else
            If Not File.Exists(sqliteDb) Then
                MsgBox("No local databases found on this system, please ensure there is an active Local Data Land F/X installation " &
                           "on this system and try again.", MsgBoxStyle.OkCancel, "No Local Database Found")
                Application.Exit()
            End If
            mysqlInst = False
        End If
        Return mysqlInst
    End Function

    ''' <summary>
    ''' Scans every subkey of the vendor key whose name contains "MySQL Server". When several match,
    ''' the last one in enumeration order that has a Location wins. The server counts as installed
    ''' only when both bin\mysql.exe and bin\mysqldump.exe exist under that path.
    ''' </summary>
    Public Function LocateMysqlInstallation()
        Try
            mysqlReg = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\MySQL AB")
            If mysqlReg IsNot Nothing Then
                mysqlInstReg = mysqlReg.GetSubKeyNames()
                For Each item In mysqlInstReg
                    If item.ToString.Contains("MySQL Server") Then
                        Dim RegKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(Path.Combine("SOFTWARE\WOW6432Node\MySQL AB", item))
                        Dim RegValue = RegKey?.GetValue("Location")
                        If RegValue IsNot Nothing Then
                            ' Trailing backslashes are removed, so a Location ending in "\" is
                            ' stored without it.
                            mysqlInstPath = RegValue.ToString.TrimEnd("\")
                        End If
                    End If
                Next
            Else
                mysqlInst = False
            End If
            ' With no vendor key or no Location, mysqlInstPath stays Nothing and mysqlInst keeps
            ' its current value.
            If mysqlInstPath IsNot Nothing Then
                If File.Exists(Path.Combine(mysqlInstPath, "bin\mysql.exe")) And File.Exists(Path.Combine(mysqlInstPath, "bin\mysqldump.exe")) Then
                    mysqlInst = True
                Else
                    MsgBox("There appears to be a partial installation of MySQL Server on this system, unfortunately we're missing the " &
                           "components necessary to backup or restore using MySQL so that option will be unavailable." & vbCrLf & "Please verify " &
                           "your MySQL Server installation and try again.")
                    mysqlInst = False
                End If
            End If

            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            If mysqlInst = True Then
                appLog.WriteLine(Now & " | " & "MySQL Server Installation located at: " & mysqlInstPath)
            Else
                appLog.WriteLine(Now & " | " & "No MySQL Server installation found on local system")
            End If
            appLog.Close()
        Catch ex As Exception
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | " & "Exception encountered while checking for MySQL Server installation")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered while locating a MySQL Server installation. A new window will open containing the logfile for this " &
                   "migration attempt, please send this to Land F/X Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
        End Try
        Return mysqlReg
    End Function

    ''' <summary>
    ''' Returns mysqlDb, which is either a path that exists or Nothing. The default is data\ibdata1
    ''' under the installation folder. If that file is missing, the user is asked to pick it, and
    ''' the loop repeats until the file exists or the user declines.
    ''' </summary>
    Public Function LocateMysqlDb()
        Try
            If mysqlInst = True Then
                ' File.Exists returns False for Nothing, so a cleared mysqlDb keeps the loop
                ' running.
                Do Until File.Exists(mysqlDb)
                    If Not File.Exists(mysqlDb) And mysqlFileName = "ibdata1" And mysqlInst = True Then
                        Dim locateDb As MsgBoxResult =
                            MsgBox("Unable to locate the Land F/X MySQL database named ibdata1, would you like to locate manually? If not we " &
                                   "can only proceed with SQLite.", MsgBoxStyle.YesNo, "MySQL database not found")
                        Select Case locateDb
                            Case vbYes
                                Using fileDialog As OpenFileDialog = New OpenFileDialog()
                                    ' Cancelling the file dialog leaves both fields unchanged, so
                                    ' the same prompt appears on the next pass.
                                    If fileDialog.ShowDialog() = DialogResult.OK Then
                                        mysqlDb = fileDialog.FileName
                                        mysqlFileName = Path.GetFileName(mysqlDb)
                                        ' Only a file named exactly ibdata1 is accepted. Any other
                                        ' choice clears mysqlDb, and the new name triggers the
                                        ' second prompt within the same pass.
                                        If mysqlFileName <> "ibdata1" Then
                                            mysqlDb = Nothing
                                        End If
                                    End If
                                End Using
                            Case vbNo
                                MsgBox("Without a local MySQL database selected we cannot backup or restore to/from MySQL")
                                ' Declining clears the database and turns MySQL off. DBSearch
                                ' reads that and falls back to SQLite.
                                mysqlInst = False
                                mysqlDb = Nothing
                                Exit Do
                        End Select
                    End If
                    ' Reached on the same pass right after a wrongly named file is picked. It
                    ' keeps asking until ibdata1 is chosen or the user declines.
                    If Not File.Exists(mysqlDb) And mysqlFileName <> "ibdata1" Then
                        Dim locateDb As MsgBoxResult =
                            MsgBox("That does not appear to the be the Land F/X database file, would you like to try to locate the file ibdata1 again?",
                                   MsgBoxStyle.YesNo, "Incorrect File Selected")
                        Select Case locateDb
                            Case vbYes
                                Using fileDialog As OpenFileDialog = New OpenFileDialog()
                                    If fileDialog.ShowDialog() = DialogResult.OK Then
                                        mysqlDb = fileDialog.FileName
                                        mysqlFileName = Path.GetFileName(mysqlDb)
                                        If mysqlFileName <> "ibdata1" Then
                                            mysqlDb = Nothing
                                        End If
                                    End If
                                End Using
                            Case vbNo
                                MsgBox("Without a local MySQL database selected we cannot backup or restore to/from MySQL")
                                mysqlFileName = Nothing
                                mysqlDb = Nothing
                                mysqlInst = False
                                Exit Do
                        End Select
                    End If
                Loop
            End If
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            ' The success line needs both the flag and a path. A decline or a missing server logs
            ' the failure line instead.
            If mysqlInst = True And mysqlDb IsNot Nothing Then
                appLog.WriteLine(Now & " | " & "Valid MySQL database file located")
            Else
                appLog.WriteLine(Now & " | " & "Incomplete MySQL Server installation found on local system, unable to continue using MySQL.")
            End If
            appLog.Close()
        Catch ex As Exception
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now & " | " & "Exception encountered locating MySQL database file")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered while locating the MySQL database file. A new window will open containing the logfile for this " &
                   "migration attempt, please send this to Land F/X Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            ' Any exception here ends the application, after the log has been written and shown.
            Application.Exit()
        End Try
        Return mysqlDb
    End Function

End Class
