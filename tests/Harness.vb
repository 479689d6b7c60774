Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' What the tests share: the program's forms as it joins them, a fresh installation folder made the
''' current folder, the SQLite database at Welcome.sqliteDb, and a user who answers message boxes.
''' </summary>
Friend Module Harness
    Public Const ProjectsTable = "CREATE TABLE projects (project_number char(12), project_name char(50), project_descrip char(254), detail_tree char(1), detail_shrub char(1), detail_gc char(1), project_type tinyint );"
    Public Const ProjectDataTable = "CREATE TABLE project_data (project_number char(12), data_group char(10), data_type char(30), data_code char(15), data_code2 char(55), data_code3 char(30), data_name1 char(55), data_name2 char(45), data_name3 char(50), data_attrib char(120), data_detail char(30), data_remarks text, data_symbol_group char(40), data_symbol char(50), data_symbol360 char(40), data_symbol_attrib char(25), data_symbol_scale numeric(7,2), data_num int, data_class int, data_gpm numeric(9,4), data_psi int, data_radius numeric(5,2) );"
    Public Const Rows = "INSERT INTO projects VALUES('P1','First','it''s',NULL,NULL,NULL,1);" &
        "INSERT INTO project_data (project_number, data_group, data_type, data_remarks) VALUES ('P1','REGINFO','USAGE','kept'), ('P1','REGINFO','LICENSE','dropped'), ('P1','PLANTS','TREE','oak');"

    Public ReadOnly Property Forms As LocalDataMigration.My.MyProject.MyForms
        Get
            Return LocalDataMigration.My.MyProject.Forms
        End Get
    End Property

    Public ReadOnly Property Stubs As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../stubs"))

    ''' <summary>
    ''' Drops the forms of an earlier test, closing each log writer first, its answers still
    ''' waiting and the quit that its Application.Exit posted, and makes a new installation folder
    ''' (dordevex.vlx, data\ibdata1), in place of the last one, the current folder. The folder's
    ''' name holds a space. Returns its path.
    ''' </summary>
    Public Function NewInstallation() As String
        If answerer IsNot Nothing AndAlso Not answerer.HasExited Then answerer.Kill()
        Application.DoEvents()
        For Each form As Object In {Forms.m_RestoreRun, Forms.m_Restore, Forms.m_BackupRun, Forms.m_Backup, Forms.m_Welcome}
            If form IsNot Nothing Then form.appLog.Close()
        Next
        Forms.RestoreRun = Nothing
        Forms.Restore = Nothing
        Forms.BackupRun = Nothing
        Forms.Backup = Nothing
        Forms.Welcome = Nothing
        Dim folder = Path.Combine(Path.GetTempPath(), "LocalDataMigration Test")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(Path.Combine(folder, "data"))
        File.WriteAllText(Path.Combine(folder, "dordevex.vlx"), "")
        File.WriteAllText(Path.Combine(folder, "data", "ibdata1"), "")
        Environment.CurrentDirectory = folder
        Return folder
    End Function

    ''' <summary>
    ''' Runs the program in a process of its own, in the current folder, as the user starts it, for
    ''' the paths that end it with Application.Exit from a worker thread; fails unless it ends
    ''' within a minute.
    ''' </summary>
    Public Sub RunTheProgram()
        Dim program = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppContext.BaseDirectory, "LocalDataMigration.exe") & """") With {.UseShellExecute = False})
        Dim ended = program.WaitForExit(60000)
        If Not ended Then program.Kill()
        Xunit.Assert.True(ended)
    End Sub

    ''' <summary>Runs a shell command and returns its standard output; fails on a non-zero exit.</summary>
    Public Function Shell(command As String, Optional input As String = "") As String
        Dim info As New ProcessStartInfo("bash", "-s") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using proc = Process.Start(info)
            proc.StandardInput.WriteLine(command)
            proc.StandardInput.Write(input)
            proc.StandardInput.Close()
            Dim output = proc.StandardOutput.ReadToEnd()
            proc.WaitForExit()
            If proc.ExitCode <> 0 Then Throw New Exception(command & " exited with " & proc.ExitCode)
            Return output
        End Using
    End Function

    ''' <summary>Runs statements in the MySQL stand-in's dordevex database and returns their rows.</summary>
    Public Function Mysql(statements As String) As String
        Return Shell("mysql --batch --skip-column-names dordevex", statements)
    End Function

    ''' <summary>Makes a new SQLite database at Welcome.sqliteDb from the given statements.</summary>
    Public Sub NewSqliteDb(statements As String)
        Dim db = Forms.Welcome.sqliteDb.Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(db))
        File.Delete(db)
        Shell("sqlite3 '" & db & "'", statements)
    End Sub

    Private answerer As Process

    ''' <summary>
    ''' Answers the message boxes to come as a user would: clicks the buttons named, in turn, each
    ''' once it shows. Then it closes any message box that a failure brings up, so that the test goes
    ''' on to fail rather than wait.
    ''' </summary>
    Public Sub Answer(ParamArray buttons As String())
        Dim info As New ProcessStartInfo("bash", "-s " & String.Join(" ", buttons)) With {.UseShellExecute = False, .RedirectStandardInput = True}
        answerer = Process.Start(info)
        answerer.StandardInput.Write(
            "for name; do" & vbLf &
            "  for i in $(seq 600); do id=$(xdotool search --onlyvisible --name ""^$name$"" | head -n 1); [ -n ""$id"" ] && break; sleep 0.1; done" & vbLf &
            "  sleep 0.3; xdotool mousemove --window ""$id"" 5 5 click 1; sleep 0.7" & vbLf &
            "done" & vbLf &
            "while kill -0 $PPID 2>/dev/null; do" & vbLf &
            "  id=$(xdotool search --onlyvisible --name '^OK$' | head -n 1); [ -n ""$id"" ] && xdotool mousemove --window ""$id"" 5 5 click 1; sleep 0.5" & vbLf &
            "done" & vbLf)
        answerer.StandardInput.Close()
    End Sub
End Module
