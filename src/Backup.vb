' Picks which local database, SQLite or MySQL, is to be backed up and checks it before handing off
' to the BackupRun form. On load it copies paths and the MySQL install flag from Welcome and asks
' whether the install is multi-user. It then sets dbSelection from which database files exist and
' how large the SQLite file is. For MySQL it finds an ODBC driver in the registry and uses it to
' confirm two required tables exist, setting shared flags that the load handler reads back. Each
' log entry reopens the shared log writer in append mode and closes it straight after.
Imports System.IO
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports System.Data.Odbc
Imports Microsoft.Win32

Public Class Backup

    ''' <summary>
    ''' Last write times of the two database files, held as text through implicit DateTime-to-String
    ''' conversion; they stay Nothing when the file is missing and are shown in
    ''' DateModifiedFieldlbl.
    ''' </summary>
    Public sqlitedbmodified As String
    Public mysqldbmodified As String
    Public sqliteDb As String
    Public mysqlDb As String
    Public mysqlInst As String
    ''' <summary>
    ''' Set to "MYSQL" or "SQLITE" by Backup_Load; any other path leaves it Nothing, and only
    ''' "MYSQL" triggers the driver and table checks.
    ''' </summary>
    Public dbSelection As String
    Public mysqlReg54 As String
    Public mysqlReg55 As String
    ''' <summary>
    ''' Registry subkey name of the MySQL ODBC driver found by ODBCDriverCheck, used as the DRIVER
    ''' value of the connection string in CheckForTables; Nothing means no matching driver was
    ''' found.
    ''' </summary>
    Public odbcDriver As String
    Public radioenabled = False
    ''' <summary>
    ''' Set True by CheckForTables when the projects and project_data tables are found; Backup_Load
    ''' needs both True to continue without the missing-tables prompt.
    ''' </summary>
    Public projTbl As Boolean = False
    Public projDatTbl As Boolean = False
    ''' <summary>
    ''' Record whether a service named exactly MySQL exists and whether it is running; in this class
    ''' they only decide which log messages are written.
    ''' </summary>
    Public msqlSrvc As Boolean = False
    Public msqlSrvcRun As Boolean = False
    ''' <summary>
    ''' Copied from Welcome when this form is constructed, so Welcome must have set them before the
    ''' form is first used.
    ''' </summary>
    Public tempDir = Welcome.tempdir
    Public logfile = Welcome.logfile
    ''' <summary>
    ''' Opened in append mode as soon as the form is constructed; Backup_Load writes the section
    ''' header with it and closes it, and every later log write reassigns it to a fresh append-mode
    ''' writer.
    ''' </summary>
    Public appLog As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
    Sub Backup_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        DBFoundLbl.Text = ""
        DateModifiedFieldlbl.Text = ""

        Try

            mysqlInst = Welcome.mysqlInst 'receive radiobutton selection and establish working database
            sqliteDb = Welcome.sqliteDb
            mysqlDb = Welcome.mysqlDb

            appLog.WriteLine("----------------------------------------------------") 'break to determine start of new attempt
            appLog.WriteLine("Beginning Backup Section: " + Now())
            appLog.WriteLine("----------------------------------------------------")

            appLog.WriteLine(Now() & " | Received properties: mysqlInst=" & mysqlInst & ", sqliteDB=" & sqliteDb & ", mysqlDB=" & mysqlDb)

            ' Closing here flushes the header to disk before any prompt appears, so the log is
            ' complete even if the user exits at the first dialog.
            appLog.Close()

            If File.Exists(sqliteDb) Then 'get the last modified date of the db file
                sqlitedbmodified = File.GetLastWriteTime(sqliteDb)
            End If

            If File.Exists(mysqlDb) Then
                mysqldbmodified = File.GetLastWriteTime(mysqlDb)
            End If

            Icon = My.Resources.DordeVex_light
            CenterToParent()
            MaximizeBox = False
            FormBorderStyle = FormBorderStyle.Fixed3D

            ' The form stays hidden while the prompts run and is shown again at the end of the
            ' Try, so the user only sees it once a database type has been settled.
            Me.Hide()

            Select Case MsgBox("Are you backing up a Multi-User NorvoRo installation that's accessed by multiple users at once?", MsgBoxStyle.YesNo, "Install Type")

                Case vbYes

                    appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                    appLog.WriteLine(Now() & " | User has chosen to backup a Multi-User installation using MySQL")
                    appLog.Close()

                    ' The MySQL path needs both the MySQL data file on disk and mysqlInst
                    ' comparing equal to True; And evaluates both operands.
                    If File.Exists(mysqlDb) And mysqlInst = True Then 'look to see if mysql db and install are found

                        dbSelection = "MYSQL"
                        DBFoundLbl.Text = "Ready to backup Multi-User MySQL installation"
                        DateModifiedFieldlbl.Text = mysqldbmodified

                    Else

                        appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                        appLog.WriteLine(Now() & " | Unable to locate a complete MySQL installation required to backup the chosen database type, the migration will now exit.")
                        appLog.Close()
                        MsgBox("We're unable to locate a complete MySQL installation required in order to backup a Multi-User NorvoRo installation. If you're sure this is the proper installation type please contact NorvoRo support for further assistance.", MsgBoxStyle.OkOnly, "Incomplete Multi-User Installation")
                        Application.Exit()

                    End If

                Case vbNo

                    appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                    appLog.WriteLine(Now() & " | User has chosen to backup a Single User installation using SQLite")
                    appLog.Close()

                    If File.Exists(sqliteDb) Then 'check for a found sqlite db file and size if it's chosen

                        ' Worked example: a 15000-byte SQLite file fails this strict greater-than
                        ' test and the code falls through to the MySQL check, while a 15001-byte
                        ' file is chosen for SQLite.
                        If FileLen(sqliteDb) > 15000 Then 'is this an empty db?

                            dbSelection = "SQLITE"
                            DBFoundLbl.Text = "Ready to backup Single User SQLite installation"
                            DateModifiedFieldlbl.Text = sqlitedbmodified

                        Else 'it's the size of an empty db, so lets look for mysql

                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                            appLog.WriteLine(Now() & " | The SQLite database file on this system is the size of an empty db. Checking for a MySQL database and installation as a failover")
                            appLog.Close()

                            ' If MySQL is also unavailable here, no message is shown, dbSelection
                            ' stays Nothing and the form later appears with blank labels.
                            If File.Exists(mysqlDb) And mysqlInst = True Then

                                dbSelection = "MYSQL"
                                DBFoundLbl.Text = "Ready to backup Single User MySQL installation"
                                DateModifiedFieldlbl.Text = mysqldbmodified

                                appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                                appLog.WriteLine(Now() & " | Valid MySQL installation found, switching database types to MySQL")
                                appLog.Close()

                            End If

                        End If

                    ElseIf File.Exists(mysqlDb) And mysqlInst = True Then

                        ' Reached when no SQLite file exists at all, so MySQL is used as the
                        ' single-user database.
                        dbSelection = "MYSQL"
                        DBFoundLbl.Text = "Ready to backup Single User MySQL installation"
                        DateModifiedFieldlbl.Text = mysqldbmodified

                    Else

                        MsgBox("We're unable to locate a complete NorvoRo installation to backup. If you're sure this system has a running installation please contact NorvoRo support for further assistance.", MsgBoxStyle.OkOnly, "Incomplete Single User Installation")
                        appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                        appLog.WriteLine(Now() & " | A complete NorvoRo installation could not be located. The migration will now exit.")
                        appLog.Close()
                        Application.Exit()

                    End If

            End Select

            ' Only the MySQL path needs the driver and table checks, and the driver lookup has to
            ' come first because CheckForTables builds its connection string from odbcDriver.
            If dbSelection = "MYSQL" Then

                ODBCDriverCheck()

                If odbcDriver Is Nothing Then

                    Select Case MsgBox("Unable to locate an installed MySQL ODBC Driver on this system which is required in order to backup a MySQL database. Would you like to be taken to a webpage to install the appropriate ODBC driver for MySQL? If you choose no we'll be unable to continue the process.", MsgBoxStyle.YesNo, "No ODBC Driver Found")

                        Case vbYes

                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                            appLog.WriteLine(Now() & " | No MySQL ODBC Driver was found on this system, bringing up a web page so the user can install the necessary driver before continuing the migration")
                            appLog.Close()
                            ' Opens the driver help page in the default browser, then waits on the
                            ' next dialog so the user can install the driver before choosing to
                            ' restart.
                            Process.Start("https://www.landfx.com/_web_process_.php?q=HELP&dest=X14")

                            Select Case MsgBox("Click OK once the installation is complete to restart the application, or Cancel to abort the restore.", MsgBoxStyle.OkCancel, "Install ODBC Driver")

                                Case vbOK

                                    ' Restarting runs Backup_Load again from the start, so the
                                    ' registry lookup is repeated and can pick up a newly
                                    ' installed driver.
                                    Application.Restart()

                                Case vbCancel

                                    Application.Exit()

                            End Select


                        Case vbNo
                            mysqlInst = False
                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                            appLog.WriteLine(Now() & " | No MySQL ODBC Driver was found on this system, unable to continue using MySQL")
                            appLog.Close()
                            Application.Exit()
                            Exit Sub

                    End Select

                End If

                ' CheckForTables reports through projTbl and projDatTbl as a side effect; its
                ' return value is not used here.
                CheckForTables()

                ' Either missing table triggers the prompt; choosing Yes only opens Explorer on
                ' the log file and does not exit.
                If projTbl = False Or projDatTbl = False Then

                    appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                    appLog.WriteLine(Now() & " | The required NorvoRo database tables were not found in the MySQL database on this system, exiting migration.")
                    appLog.Close()

                    Select Case MsgBox("We were unable to locate the required NorvoRo tables in the MySQL database on this system. If you're sure MySQL is the proper database type selection, click Yes to open a new window containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.", MsgBoxStyle.YesNo, "Unable to Locate NorvoRo Database Tables")

                        Case vbYes
                            ' The /select, argument makes Explorer open the containing folder with
                            ' the log file highlighted.
                            Process.Start("explorer.exe", "/select," & logfile)
                        Case vbNo
                            Application.Exit()
                    End Select

                End If

            End If

            Me.Show()

        Catch ex As Exception

            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now() & " | Exception encountered while beginning the backup section")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while loading the backup function of the migration. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)

        End Try

    End Sub

    ''' <summary>
    ''' Hides rather than closes this form, so it is not disposed and its public fields stay set
    ''' while BackupRun is shown.
    ''' </summary>
    Public Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        BackupRun.Show()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Returns to Welcome so the user can go back a step; this form is closed rather than hidden.
    ''' </summary>
    Private Sub backButton_Click(sender As Object, e As EventArgs) Handles backButton.Click

        Welcome.Show()
        Me.Close()

    End Sub

    Private Sub CancellationButton_Click(sender As Object, e As EventArgs) Handles CancellationButton.Click

        Dim CancelMsgBox = MsgBox("Do you want to cancel the backup/restore process?", vbYesNo, "Cancel Backup/Restore?")

        If CancelMsgBox = vbYes Then

            Application.Exit()

        End If

    End Sub

    ''' <summary>
    ''' Reads the 64-bit view of HKLM\SOFTWARE\ODBC\ODBCINST.INI, opens each subkey and tests its
    ''' full key path for the text MySQL ODBC. If several drivers match, the last subkey in
    ''' enumeration order wins. When none match, odbcDriver keeps its previous value, and the same
    ''' value is returned.
    ''' </summary>
    Function ODBCDriverCheck() 'get and confirm the odbc driver listed in the registry

        Dim KeyName As String = "SOFTWARE\ODBC\ODBCINST.INI"
        Dim baseReg As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        Dim odbcinstReg As RegistryKey = baseReg.OpenSubKey(KeyName)
        Dim driverKeyName As String
        Dim subkey As String

        For Each subkey In odbcinstReg.GetSubKeyNames()

            Using driverKey As RegistryKey = odbcinstReg.OpenSubKey(subkey, False)
                ' RegistryKey.ToString gives the full key path ending with the subkey name, so the
                ' test below effectively matches against the driver name, for example any subkey
                ' whose name contains MySQL ODBC.
                driverKeyName = driverKey.ToString
            End Using

            If driverKeyName <> "" Then 'perform a loop to find a subkey with the figure                

                If driverKeyName.IndexOf("MySQL ODBC") <> -1 Then
                    odbcDriver = subkey 'give full name of the listed driver to odbcDriver variable
                End If

            End If

        Next
        odbcinstReg.Close()
        baseReg.Close()

        Return odbcDriver

    End Function

    ''' <summary>
    ''' Works in two stages: a service scan that only logs, then an ODBC schema query for the two
    ''' required tables. The inner Try keeps a service-scan failure separate in the log from a
    ''' database failure. Returns projTbl, while Backup_Load reads both table flags directly.
    ''' </summary>
    Function CheckForTables() 'Check for proper mysql tables here

        Try

            Try

                For Each sc As ServiceController In ServiceController.GetServices

                    ' The match is exact and case-sensitive, so a service registered under another
                    ' name leaves msqlSrvc False; that case is logged and the table check still
                    ' runs.
                    If sc.ServiceName = "MySQL" Then

                        msqlSrvc = True

                        appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                        appLog.WriteLine(Now() & " | Installed MySQL service found")
                        appLog.Close()

                        If sc.Status = System.ServiceProcess.ServiceControllerStatus.Running Then

                            msqlSrvcRun = True

                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                            appLog.WriteLine(Now() & " | MySQL service is currently running")
                            appLog.Close()


                        Else

                            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                            appLog.WriteLine(Now() & " | MySQL service is not currently running")
                            appLog.Close()

                        End If

                    End If

                Next

                If msqlSrvc = False Then

                    appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                    appLog.WriteLine(Now() & " | Unable to locate an installed service named MySQL. Assuming the service is simply named something else we will continue")
                    appLog.Close()

                End If


            Catch ex As Exception

                appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
                appLog.WriteLine(Now() & " | Exception encountered while checking for MySQL service")
                appLog.WriteLine(ex.Message)
                appLog.WriteLine(ex.StackTrace)
                appLog.Close()

                MsgBox("An exception was encountered while checking the local system for the MySQL service. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
                Process.Start("explorer.exe", "/select," & logfile)
                Application.Exit()

            End Try

            ' Connects to the dordevex database on the local server as user ODBC, with no password
            ' in the string; the driver name is wrapped in braces because registry driver names
            ' contain spaces.
            Dim ConnectionString As String = "DRIVER={" & odbcDriver & "};SERVER=localhost;DATABASE=dordevex;" & "USER=ODBC;"
            Dim Connection As New OdbcConnection(ConnectionString)
            Dim checklist As New List(Of String) From {"projects", "project_data"}
            Connection.Open()
            ' GetSchema("Tables") returns one row per table with a TABLE_NAME column; the
            ' connection is closed right away because only this metadata is needed.
            Dim dt As DataTable = Connection.GetSchema("Tables") 'populate the dt table object with existing tables
            Connection.Close()
            Dim dv As DataView = dt.DefaultView

            ' Index 0 of checklist sets projTbl and index 1 sets projDatTbl, so the list order
            ' must match this mapping. Example: if only project_data exists, the projects filter
            ' yields 0 rows, leaving projTbl False while projDatTbl becomes True.
            For x As Integer = 0 To 1

                ' Each name is placed inside single quotes in a DataView filter expression; the
                ' two fixed names contain no quotes, so the expression stays well formed.
                dv.RowFilter = String.Format("TABLE_NAME='{0}'", checklist.Item(x))

                If dv.Count > 0 Then
                    If x = 0 Then
                        projTbl = True
                    Else
                        projDatTbl = True
                    End If
                End If

            Next

        Catch ex As Exception


            appLog = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
            appLog.WriteLine(Now() & " | Exception encountered while checking MySQL database for NorvoRo tables")
            appLog.WriteLine(ex.Message)
            appLog.WriteLine(ex.StackTrace)
            appLog.Close()

            MsgBox("An exception was encountered while checking the MySQL database for the proper tables. A new window will open containing the logfile for this migration attempt, please send this to NorvoRo Support for further assistance.")
            Process.Start("explorer.exe", "/select," & logfile)
            Application.Exit()

        End Try

        ' Only projTbl is returned; projDatTbl reaches the caller solely through its field.
        Return projTbl

    End Function

End Class
