Imports System.IO
Imports Xunit

''' <summary>
''' Showing Welcome derives everything checked here from the current folder that NewInstallation
''' set: the installation path, its text box, and the DordeVexCopy folder with both dump paths
''' inside it.
''' </summary>
Public Class StartTests
    <Fact>
    Sub WelcomeFindsTheInstallationItRunsFrom()
        Dim folder = NewInstallation()
        NewSqliteDb(ProjectsTable)

        Forms.Welcome.Show()

        With Forms.Welcome
            Assert.True(.lfxInst)
            Assert.Equal(folder, .strPath)
            Assert.Equal(folder, .TextBox1.Text)
            Assert.Equal(Path.Combine(folder, "DordeVexCopy"), .lfxCopy)
            Assert.Equal(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpMySQL.sql"), .dbExportMysql)
            Assert.Equal(Path.Combine(folder, "DordeVexCopy", "DordeVexDumpSQLite.sql"), .dbExportSqlite)
        End With
    End Sub
End Class
