Imports System.Data.Odbc

''' <summary>
''' DBインストール, DB作成, insurer registration, DBメンテナンス and 月報基礎処理, run from the form
''' against the PostgreSQL server that the installer stand-in sets up on localhost:5432.
''' </summary>
Public Class DatabaseTests
    ''' <summary>
    ''' The constructor calls Reset, so every test starts from the shipped kwsetup.ini, with no
    ''' progress log, no recorded calls and no dialog texts left by an earlier test.
    ''' </summary>
    Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Each selector is applied to the form that is opened here, so callers can name boxes before
    ''' any form exists. Prefecture 13 and the name テスト保険 are fixed. Only the picked step boxes are
    ''' checked. The result is the lines that pressing start added, without their time prefix.
    ''' </summary>
    Private Shared Function Run(hno As String, ParamArray steps As Func(Of Form1, CheckBox)()) As List(Of String)
        Using form = Open()
            Prepare(form, "13", hno, "テスト保険", steps.Select(Function(s) s(form)).ToArray())
            Return Start(form)
        End Using
    End Function

    ''' <summary>Fresh databases klkyo and kl&lt;hno&gt; made by DB作成, with the insurer registered.</summary>
    Private Shared Sub CreateDatabases(hno As String)
        EnsurePostgres()
        ' DropDatabases also drops klbasekt, klbasedt and klkyo. DB作成 then starts from an empty
        ' server, because an existing klbasekt makes its restore fail, as the failed-restore test
        ' shows.
        DropDatabases("kl" & hno)
        Assert.Equal("インストール終了", Run(hno, Function(f) f.CheckBox10).Last())
    End Sub

    <Fact>
    Public Sub DbInstall_InstallsServerSettingsRoleDriversAndBackupTool()
        ' Uninstalling the server and removing the driver and the backup folder means each thing
        ' found afterwards was put there by DBインストール itself.
        RemovePostgres()
        Sh("odbcinst -u -d -n 'PostgreSQL Unicode(X64)'; rm -rf /KLWEB/backup")
        Assert.Equal("インストール終了", Run("005", Function(f) f.CheckBox8).Last())
        For Each name In {"postgresql.conf", "pg_hba.conf"}
            Assert.Equal(File.ReadAllText(Dir & "setup/config/" & name), File.ReadAllText("/PostgreSQL/9.6/data/" & name))
        Next
        Assert.Equal(File.ReadAllText(Dir & "setup/config/pgpass.conf"),
                     File.ReadAllText("/Users/" & SystemInformation.UserName & "/AppData/Roaming/postgresql/pgpass.conf"))
        ' The stop and start must be adjacent lines in the call record, in that order.
        Assert.Contains("net stop postgresql-x64-9.6" & vbLf & "net start postgresql-x64-9.6", File.ReadAllText(Calls))
        ' Sql trims psql's unaligned output, so one matching row comes back as the bare role name,
        ' and no row comes back as an empty string.
        Assert.Equal("kokuho", Sql("postgres", "SELECT rolname FROM pg_roles WHERE rolname = 'kokuho'"))
        Dim drivers = Sh("odbcinst -q -d")
        Assert.Contains("[PostgreSQL Unicode(X64)]", drivers)
        Assert.Contains("[PostgreSQL Unicode]", drivers)
        Assert.True(File.Exists("/KLWEB/backup/readme.txt"))
    End Sub

    <Fact>
    Public Sub DbInstall_FailedInstallerStopsTheRunAndEnablesStart()
        EnsurePostgres()
        Using form = Open()
            Prepare(form, "13", "005", "テスト保険", form.CheckBox8, form.CheckBox12)
            Dim lines = Start(form)
            ' The installer failure must be the final line, so the checked 月報基礎処理 step adds
            ' nothing after it.
            Assert.Equal("PostgreSQL インストールに失敗しました。", lines.Last())
            Assert.True(form.btnExec.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DbCreate_RestoresRenamesAndRegistersBothDataSources()
        EnsurePostgres()
        DropDatabases("kl005")
        ' The insurer number is given unpadded as "5". The form pads it to 005, so the database is
        ' named kl005.
        Assert.Equal("インストール終了", Run("5", Function(f) f.CheckBox10).Last())
        ' klbasekt and klbasedt no longer exist after the renames, so only two rows remain.
        ' Ordered by name, kl005 comes before klkyo because '0' sorts before 'k'.
        Assert.Equal("kl005" & vbLf & "klkyo", Sql("postgres", "SELECT datname FROM pg_database WHERE datname IN ('klbasekt', 'klbasedt', 'klkyo', 'kl005') ORDER BY 1"))
        For Each dsn In {"klkyo", "kl005"}
            ' Opening through the DSN shows that the data source was registered and that kokuho
            ' can log in to the new database.
            Using connection As New OdbcConnection("DSN=" & dsn & ";UID=kokuho;PWD=YOUR_DB_PASSWORD")
                connection.Open()
            End Using
            ' Both the 64-bit and the 32-bit registry views must carry UniqueIndex = 1 for each
            ' DSN.
            For Each key In {"SOFTWARE\ODBC\ODBC.INI\", "SOFTWARE\WOW6432Node\ODBC\ODBC.INI\"}
                Assert.Equal("1", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\" & key & dsn, "UniqueIndex", Nothing))
            Next
        Next
    End Sub

    <Fact>
    Public Sub DbCreate_FailedRestoreStopsTheRunBeforeTheRenames()
        EnsurePostgres()
        DropDatabases("kl005")
        ' A klbasekt that already exists makes the restore fail before any rename.
        Sql("postgres", "CREATE DATABASE klbasekt")
        Using form = Open()
            Prepare(form, "13", "005", "テスト保険", form.CheckBox10)
            Dim lines = Start(form)
            Assert.Equal("klbasekt 作成に失敗しました。", lines.Last())
            Assert.True(form.btnExec.Enabled)
        End Using
        ' klbasedt and klkyo are absent, so the run stopped right after the failed restore. Only
        ' the klbasekt made above remains.
        Assert.Equal("klbasekt", Sql("postgres", "SELECT datname FROM pg_database WHERE datname IN ('klbasekt', 'klbasedt', 'klkyo')"))
    End Sub

    <Theory>
    <InlineData("000", "101011111100|1001")>
    <InlineData("005", "100011100001|1001")>
    <InlineData("350", "011000000000|0000")>
    Public Sub Registration_AddsBothUsersWithTheFlagsOfTheNumberRangeTheYearsAndTheMaster(hno As String, flags As String)
        CreateDatabases(hno)
        ' CInt drops the padding: "005" becomes 5. So hcd holds 5, while the ids keep the padded
        ' kh005.
        Dim hcd = CInt(hno)
        ' The flag columns are joined with || into four fields, and psql joins columns with |. For
        ' 005 the first row reads kh005|テスト保険|kh005|13|5|1111|100011100001|1001|0010. Only rows
        ' with cdate set and no udate count.
        Assert.Equal({"kh" & hno & "|テスト保険|kh" & hno & "|13|" & hcd & "|1111|" & flags & "|0010",
                      "kh" & hno & "2|テスト保険|kh" & hno & "2|13|" & hcd & "|1111|" & flags & "|0010"},
                     Sql("klkyo", "SELECT id, name, pass, tcd, hcd, klgetu||klnen||klhen||kljis, kljit||klbet1||klbet2||chtuika||chkiban||chjigyo||chhen||ken||gap||nofu||titan||gyomu, chmis||opt4||opt5||chsan, ibun||opt1||opt2||opt3 FROM kluser WHERE cdate IS NOT NULL AND udate IS NULL ORDER BY id").Split(CChar(vbLf)))
        Assert.Equal(ExpectedYears(Now), Sql("klkyo", "SELECT klgetu, klnen, klhen, kljis, kljit, klbet1, klbet2, chtuika, chkiban, chjigyo, chhen, nofu, titan, gyomu, ibun, opt1, opt2, opt3, chmis FROM klnendo WHERE recseq = 1"))
        Assert.Equal("13|" & hcd & "|東京都|テスト保険|1|1|1|1|0|0|0", Sql("kl" & hno, "SELECT tcd, hcd, tnm, hnm, div, divx, sel, sel2, zkm, oldkbn, koukbn FROM 保険者マスタ"))
    End Sub

    ''' <summary>KLNENDO's row 1 as the fiscal years of the month the run falls in set it.</summary>
    Private Shared Function ExpectedYears(today As Date) As String
        ' The ten array entries fill, in order, the columns listed below. The other nine columns
        ' are fixed: 9999, 2009 or 0.
        Dim y = today.Year
        ' klnen, klhen, kljis, kljit, klbet2, chkiban, chjigyo, chhen, nofu, chmis
        Dim years As Integer()
        Select Case today.Month
            Case 12 : years = {y, y, y - 1, y, y, y, y, y, y, y}
            ' From January to April everything is one year back and kljis two years back. In March
            ' 2024 the row reads
            ' 9999|2023|2023|2022|2023|9999|2023|2009|2023|2023|2023|2023|9999|9999|9999|0|0|0|2023.
            Case 1 To 4 : years = {y - 1, y - 1, y - 2, y - 1, y - 1, y - 1, y - 1, y - 1, y - 1, y - 1}
            Case 5 To 8 : years = Enumerable.Repeat(y - 1, 10).ToArray()
            ' September to November. In October 2024, kljit, chkiban, nofu and chmis are 2024, and
            ' the rest are 2023. When y is 2022, klnen stays at y.
            Case Else : years = {If(y = 2022, y, y - 1), y - 1, y - 1, y, y - 1, y, y - 1, y - 1, y, y}
        End Select
        Return String.Join("|", New Integer() {9999, years(0), years(1), years(2), years(3), 9999, years(4), 2009, years(5),
                                 years(6), years(7), years(8), 9999, 9999, 9999, 0, 0, 0, years(9)})
    End Function

    <Fact>
    Public Sub Registration_OfAKnownInsurerOnlyUpdatesTheYears()
        CreateDatabases("005")
        ' Every user's name and every klnen are overwritten, so the rerun below shows which of the
        ' two the registration rewrites.
        Sql("klkyo", "UPDATE kluser SET name = 'old'; UPDATE klnendo SET klnen = 0")
        SetIni("INSTALL", "db1", "")
        Assert.Equal("インストール終了", Run("005", Function(f) f.CheckBox10).Last())
        Assert.Equal("old" & vbLf & "old", Sql("klkyo", "SELECT name FROM kluser"))
        Assert.NotEqual("0", Sql("klkyo", "SELECT klnen FROM klnendo"))
    End Sub

    <Fact>
    Public Sub Registration_LogsInWithThePasswordOfTheSettings()
        ' The role's password is changed to match the setting, so logging in succeeds only if the
        ' form reads dbpass. Reset restores the ini but not the server, hence the Finally below.
        SetIni("SETUP", "dbpass", "kwpass2")
        EnsurePostgres()
        Sql("postgres", "ALTER ROLE kokuho PASSWORD 'kwpass2'")
        Try
            CreateDatabases("005")
            Assert.Equal("kh005" & vbLf & "kh0052", Sql("klkyo", "SELECT id FROM kluser ORDER BY id"))
        Finally
            Sql("postgres", "ALTER ROLE kokuho PASSWORD 'YOUR_DB_PASSWORD'")
        End Try
    End Sub

    <Fact>
    Public Sub DbMaintenance_SetsChitanAndRunsTheMaintenanceProgram()
        CreateDatabases("005")
        Dim lines = Run("005", Function(f) f.CheckBox11)
        Assert.Contains(Dir & "setup\exesql\dbmente.exe kl005 実行", lines)
        Assert.Contains("DBメンテナンス終了", lines)
        Assert.Equal("インストール終了", lines.Last())
        ' With chitan as shipped, titan becomes 1 for both users of insurer 13/5.
        Assert.Equal("1" & vbLf & "1", Sql("klkyo", "SELECT titan FROM kluser WHERE tcd = 13 AND hcd = 5"))
    End Sub

    <Fact>
    Public Sub DbMaintenance_WithoutChitanAndAFailingProgramStopsTheRun()
        ' With chitan at 0 the 地単区分変更 step is skipped. Insurer 398 has no database, so dbmente
        ' fails, and the checked CheckBox12 never starts.
        SetIni("INSTALL", "chitan", "0")
        Using form = Open()
            Prepare(form, "13", "398", "テスト保険", form.CheckBox11, form.CheckBox12)
            Dim lines = Start(form)
            Assert.Equal(Dir & "setup\exesql\dbmente.exe kl398 実行に失敗しました。", lines.Last())
            Assert.DoesNotContain(" 地単区分変更開始", lines)
            Assert.True(form.btnExec.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub MonthlyBase_SetsKlgetuOfTheInsurer()
        CreateDatabases("005")
        Assert.Equal("インストール終了", Run("005", Function(f) f.CheckBox12).Last())
        ' Registration leaves klgetu at 1 (the leading digit of 1111). 月報基礎処理 raises it to 2 for
        ' both users.
        Assert.Equal("2" & vbLf & "2", Sql("klkyo", "SELECT klgetu FROM kluser WHERE tcd = 13 AND hcd = 5"))
    End Sub
End Class
