' Prepares the restore step of a database migration. On load it logs the inherited settings, looks
' for a MySQL ODBC driver on multi-user MySQL installs, checks that both backup dump files exist
' in the copy directory, then picks SQLite or MySQL as the target and shows the modification times
' of the target and the backup. Settings are copied from the Welcome form when this form is
' constructed. The shared log writer is opened once at construction, closed after the first
' entries, and reopened in append mode for each later entry. Next hands control to RestoreRun
' after a confirmation, and Back returns to Welcome.
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles
Public Class Restore
    Public mysqlDbModified
    Public sqliteDbModified
    Public mysqlDir
    ''' <summary>
    ''' Holds "SQLITE" or "MYSQL" once load has chosen a target; it stays Nothing if neither branch
    ''' is taken.
    ''' </summary>
    Public dbSelection
    ''' <summary>
    ''' Set by ODBCDriverCheck to the name of a matching driver subkey; Nothing means no MySQL ODBC
    ''' driver was found.
    ''' </summary>
    Public odbcDriver
    Public radioenabled = False
    ''' <summary>
    ''' Both dump paths are fixed file names under the copy directory; load requires both files to
    ''' exist even though only one of them is restored.
    ''' </summary>
    Public backedUpDbMysql = Welcome.lfxCopy & "\DordeVexDumpMySQL.sql"
    Public backedUpDbSqlite = Welcome.lfxCopy & "\DordeVexDumpSQLite.sql"
    ''' <summary>
    ''' These copy Welcome's values once, when this form is constructed, so later changes on Welcome
    ''' are not seen here.
    ''' </summary>
    Public sqliteDb = Welcome.sqliteDb
    Public mysqlDb = Welcome.mysqlDb
    Public mysqlInst = Welcome.mysqlInst
    Public lfxCopy = Welcome.lfxCopy
    Public isSingle = Welcome.isSingle
    Public tempDir = Welcome.tempdir
    Public logFile = Welcome.logfile
    ''' <summary>
    ''' Opened in append mode at construction; after the first Close, each log entry assigns a fresh
    ''' writer and closes it again so the file is not held open between entries.
    ''' </summary>
    Public appLog As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Sub Restore_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.DordeVex_light
        Me.CenterToParent()
        Me.MaximizeBox = False
        Me.FormBorderStyle = FormBorderStyle.Fixed3D
        Me.DateModifiedFieldlbl.Text = ""
        Try
            appLog.WriteLine("----------------------------------------------------")
            appLog.WriteLine("Beginning Restore Section: " & Now())
            appLog.WriteLine("----------------------------------------------------")
            ' Records every inherited value so a failed run can be traced from the log alone.
            appLog.WriteLine(Now() & " | Received properties: backedUpDbMySQL=" & backedUpDbMysql & ", backedUpDbSqlite=" & backedUpDbSqlite & ", mysqlDb=" & mysqlDb & ", sqliteDb=" & sqliteDb & "," & " mysqlInst=" & mysqlInst & ", lfxCopy=" & lfxCopy & ", isSingle=" & isSingle)
            appLog.Close()
            ' The driver check runs only for a multi-user MySQL target; single-user installs skip
            ' it entirely.
            If mysqlInst = True And Not isSingle Then
                ODBCDriverCheck()

                If odbcDriver Is Nothing Then
                    Dim noODBCDriverSelection = MsgBox("Unable to locate an installed MySQL ODBC Driver on this system which is required in order to restore to a MySQL database. Would you like to be taken to a webpage to install the appropriate ODBC driver for MySQL? If you choose no we'll be unable to continue the restore.", MsgBoxStyle.YesNo, "No ODBC Driver Found")
                    Select Case noODBCDriverSelection
                        Case MsgBoxResult.Yes
                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
                            appLog.WriteLine(Now() & " | No MySQL ODBC Driver was found on this system, bringing up a web page so the user can install the necessary driver before continuing the migration")
                            appLog.Close()
                            Process.Start("https://www.dordevex.com/_web_process_.php?q=HELP&dest=X14")
                            Dim ODBCWaitSelection = MsgBox("Click OK once the installation is complete to restart the application, or Cancel to abort the restore.", MsgBoxStyle.OkCancel, "Install ODBC Driver")
                            Select Case ODBCWaitSelection
                                Case MsgBoxResult.Ok
                                    ' Restart relaunches the application so this load, including
                                    ' the driver check, runs again after the user installs the
                                    ' driver.
                                    Application.Restart()
                                Case MsgBoxResult.Cancel
                                    Application.Exit()
                            End Select
                        Case MsgBoxResult.No
                            mysqlInst = False
                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
                            appLog.WriteLine(Now() & " | No MySQL ODBC Driver was found on this system, unable to continue using MySQL")
                            appLog.Close()
                            Application.Exit()
                            Exit Sub
                    End Select
                End If
            End If
            ' An empty Then branch means both dumps are present and loading continues; a missing
            ' file or a missing directory ends the application after logging.
            If Directory.Exists(lfxCopy) Then
                If File.Exists(backedUpDbMysql) And File.Exists(backedUpDbSqlite) Then
                Else
                    MsgBox("Unable to locate the necessary database backups in the landfxcopy directory. Please ensure a backup has been run and brought over with the utility And run again.")
                    appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
                    appLog.WriteLine(Now() & " | Unable to locate database backups in the DordeVexCopy directory, exiting migration")
                    appLog.Close()
                    Application.Exit()
                End If
            Else
                MsgBox("No landfxcopy directory found, please ensure a backup has been run and brought over with the utility and run again.")
                appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
                appLog.WriteLine(Now() & " | No DordeVexCopy directory was found, exiting migration")
                appLog.Close()
                Application.Exit()
            End If
            ' Single-user always targets SQLite, even when no SQLite file exists yet, in which
            ' case the date label is left blank. Otherwise MySQL needs both the database file and
            ' the install flag. For example, isSingle False with mysqlInst True but mysqlDb
            ' missing falls to the last branch, which offers the guide and then exits.
            If isSingle Then
                dbSelection = "SQLITE"
                Me.RestoreDBFoundlbl.Text = "Ready to restore to SQLite for a Single User installation"
                If File.Exists(sqliteDb) Then
                    Me.DateModifiedFieldlbl.Text = File.GetLastWriteTime(sqliteDb)
                Else
                    Me.DateModifiedFieldlbl.Text = ""
                End If
            ElseIf File.Exists(mysqlDb) And mysqlInst Then
                dbSelection = "MYSQL"
                Me.RestoreDBFoundlbl.Text = "Ready to restore to MySQL for a Multi-User installation"
                Me.DateModifiedFieldlbl.Text = File.GetLastWriteTime(mysqlDb)
            Else
                If MsgBox("In order to restore to a Multi-User setup a MySQL installation is required but cannot be found on this system. Click OK to be taken to the F/X Server Multi-User installation guide to correct this issue.", MsgBoxStyle.OkCancel, "No MySQL Installation Found") = MsgBoxResult.Ok Then
                    appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
                    appLog.WriteLine(Now() & " | No MySQL Server installation was found on the destination system. Bringing up a webpage for the user to instal the Multi-User version of F/X Server")
                    appLog.Close()
                    Process.Start("https://www.dordevex.com/_web_process_.php?q=HELP&dest=X17")
                End If
                Application.Exit()
            End If

            ' Shows the modification time of the backup that matches the chosen target, so the
            ' user can compare it with the live database time shown above.
            If dbSelection = "SQLITE" Then
                Me.BackedUpDBModifiedLbl.Text = File.GetLastWriteTime(backedUpDbSqlite)
            ElseIf dbSelection = "MYSQL" Then
                Me.BackedUpDBModifiedLbl.Text = File.GetLastWriteTime(backedUpDbMysql)
            End If
        Catch ex As Exception
            ' Any failure during load is logged with its message and stack trace before the user
            ' is told.
            appLog = My.Computer.FileSystem.OpenTextFileWriter(logFile, True)
            appLog.WriteLine(Now() & " | Exception encountered beginning Restore section")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()
            MsgBox("An exception was encountered while loading the Restore section. A new window will open containing the logfile for this migration attempt, please send this to Land F/X Support for further assistance.")
            ' The "/select," argument opens Explorer with the log file highlighted so it can be
            ' found and sent.
            Process.Start("explorer.exe", "/select," & logFile)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the 64-bit registry view explicitly, so the 64-bit driver list is read whatever the
    ''' process bitness. Each subkey of ODBCINST.INI whose path contains "MySQL ODBC" overwrites
    ''' odbcDriver, so the last match in enumeration order wins. The name is both stored in the
    ''' field and returned.
    ''' </summary>
    Function ODBCDriverCheck()
        Const subKey As String = "SOFTWARE\ODBC\ODBCINST.INI"

        Dim x64BaseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        Dim odbcinstKey As RegistryKey = x64BaseKey.OpenSubKey(subKey)
        Dim subKeyCheck As String
        Dim subkeyName As String

        For Each subkeyName In odbcinstKey.GetSubKeyNames()
            Using driverKey As RegistryKey = odbcinstKey.OpenSubKey(subkeyName, False)
                ' RegistryKey.ToString yields the key's full path, including the hive name, so the
                ' test below matches on the driver subkey name.
                subKeyCheck = driverKey.ToString()
            End Using

            If subKeyCheck <> "" Then
                If (subKeyCheck.IndexOf("MySQL ODBC") <> -1) Then
                    odbcDriver = subkeyName
                End If
            End If
        Next
        odbcinstKey.Close()
        x64BaseKey.Close()

        Return odbcDriver
    End Function
    Public Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click
        ' The restore replaces existing data, so nothing proceeds without an explicit Yes.
        Dim warningDialogResult = MsgBox("Are you sure you want to continue? All Land F/X data in this installation will be overwritten.", MsgBoxStyle.YesNo, "Overwrite Existing Data?")
        If warningDialogResult = MsgBoxResult.Yes Then
            RestoreRun.Show()
            ' The form is hidden rather than closed, so this instance and its fields stay alive
            ' while RestoreRun is shown.
            Me.Hide()
        End If

    End Sub

    Private Sub backButton_Click(sender As System.Object, e As System.EventArgs) Handles backButton.Click
        Welcome.Show()
        ' Closing discards this instance; returning from Welcome builds a new one that copies the
        ' settings again.
        Me.Close()
    End Sub

    Private Sub CancellationButton_Click(sender As System.Object, e As System.EventArgs) Handles CancellationButton.Click
        ' Yes exits the whole application, not just this form.
        Dim cancelBackupDialogResult = MsgBox("Do you want to cancel the backup/restore process?", MsgBoxStyle.YesNo, "Cancel Backup/Restore?")
        If cancelBackupDialogResult = MsgBoxResult.Yes Then
            Application.Exit()
        End If
    End Sub
End Class
