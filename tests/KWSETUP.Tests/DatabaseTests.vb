''' <summary>
''' DBインストール, DB作成, insurer registration, DBメンテナンス and 月報基礎処理, run from the form
''' against the PostgreSQL server that the installer stand-in sets up on localhost:5432.
''' </summary>
Public Class DatabaseTests
    Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub DbInstall_InstallsServerSettingsRoleDriversAndBackupTool()
        RemovePostgres()
        Sh("odbcinst -u -d -n 'PostgreSQL Unicode(X64)'; rm -rf /KLWEB/backup")
        Using form = Open()
            Prepare(form, "13", "5", "テスト保険", form.CheckBox8)
            Dim lines = Start(form)
            Assert.Equal("インストール終了", lines.Last())
        End Using
        For Each name In {"postgresql.conf", "pg_hba.conf"}
            Assert.Equal(File.ReadAllText(Dir & "setup/config/" & name), File.ReadAllText("/PostgreSQL/9.6/data/" & name))
        Next
        Assert.Equal(File.ReadAllText(Dir & "setup/config/pgpass.conf"),
                     File.ReadAllText("/Users/" & SystemInformation.UserName & "/AppData/Roaming/postgresql/pgpass.conf"))
        Assert.Contains("net stop postgresql-x64-9.6" & vbLf & "net start postgresql-x64-9.6", File.ReadAllText(Calls))
        Assert.Equal("kokuho", Sql("postgres", "SELECT rolname FROM pg_roles WHERE rolname = 'kokuho'"))
        Dim drivers = Sh("odbcinst -q -d")
        Assert.Contains("[PostgreSQL Unicode(X64)]", drivers)
        Assert.Contains("[PostgreSQL Unicode]", drivers)
        Assert.True(File.Exists("/KLWEB/backup/readme.txt"))
    End Sub
End Class
