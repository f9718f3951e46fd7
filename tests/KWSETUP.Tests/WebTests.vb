''' <summary>
''' IISインストール, PGインストール, the saved insurer values and the maintenance mode, run from the
''' form; C:\KLWEB is /KLWEB here and the IIS tools record their calls.
''' </summary>
Public Class WebTests
    ''' <summary>
    ''' The constructor calls Reset, restoring the shipped ini and emptying the call record, so
    ''' recorded(0) below is this test's first call.
    ''' </summary>
    Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub IisInstall_InstallsThePackagesThenTheFeatures()
        ' The IIS config folder is removed first, so finding it afterwards proves the feature step
        ' created it.
        Sh("rm -rf /Windows/System32/inetsrv/config /Windows/System32/Inetsrv")
        Using form = Open()
            Prepare(form, "13", "005", "テスト保険", form.CheckBox7)
            Assert.Equal("インストール終了", Start(form).Last())
        End Using
        Dim recorded = File.ReadAllLines(Calls)
        ' The two packages are installed quietly with msiexec before Dism enables the IIS
        ' features.
        Assert.Equal("msiexec /i " & Dir & "setupSQLSysClrTypes_64.msi /qn", recorded(0))
        Assert.Equal("msiexec /i " & Dir & "setupReportViewer.msi /qn", recorded(1))
        Assert.StartsWith("powershell Dism /online /Enable-Feature /Featurename:IIS-WebServer", recorded(2))
        Assert.True(Directory.Exists("/Windows/System32/inetsrv/config"))
    End Sub

    <Fact>
    Public Sub IisInstall_FailedPackageIsOnlyLoggedAndFailedFeaturesStopTheRun()
        ' Taking ReportViewer.msi out of setup makes that package install fail. The Finally puts
        ' it back for later tests.
        File.Move(Dir & "setup/ReportViewer.msi", Dir & "ReportViewer.msi")
        Dim failing = Path.GetTempPath() & "failing/"
        Directory.CreateDirectory(failing)
        ' This script exits with 1 and sits first on the process PATH, so the powershell call
        ' enabling the features fails.
        File.WriteAllText(failing & "powershell", "#!/bin/sh" & vbLf & "exit 1" & vbLf)
        Sh("chmod 755 " & failing & "powershell")
        Dim searchPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", failing & ":" & searchPath)
        Try
            Using form = Open()
                Prepare(form, "13", "005", "テスト保険", form.CheckBox7, form.CheckBox8)
                Dim lines = Start(form)
                ' The package failure is only logged and the run goes on to IIS. The feature
                ' failure is the final line, so DBインストール never starts.
                Assert.Equal({"ReportViewer インストールに失敗しました。", "IIS インストール開始", "IIS インストールに失敗しました。"}, lines.Skip(lines.Count - 3))
                Assert.True(form.btnExec.Enabled)
            End Using
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
            File.Move(Dir & "ReportViewer.msi", Dir & "setup/ReportViewer.msi")
        End Try
    End Sub

    <Fact>
    Public Sub PgInstall_ConfiguresIisAndDeploysTheApplication()
        ' kwold is an old application folder that the step must unregister and delete. /tmp/kwpg
        ' must be gone afterwards.
        Sh("rm -rf /KLWEB /Windows/System32/inetsrv/config /tmp/kwpg; mkdir -p /KLWEB/kwold; touch /KLWEB/kwold/old.html")
        Using form = Open()
            Prepare(form, "13", "005", "テスト保険", form.CheckBox7, form.CheckBox9)
            Assert.Equal("インストール終了", Start(form).Last())
        End Using
        Dim config = File.ReadAllText("/Windows/System32/inetsrv/config/applicationHost.config")
        Assert.Contains("physicalPath=""C:\KLWEB\kwweb""", config)
        Assert.Contains("<logFile directory=""C:\KLWEB\KLWORK\LOG"" />", config)
        ' No quoted value may point at D:, while the text "in place of D:" must remain in the
        ' file.
        Assert.DoesNotContain("""D:", config)
        Assert.Contains("in place of D:", config)
        ' Calls are read from the first iisreset onward. The paths appear without backslashes, as
        ' recorded.
        Dim recorded = File.ReadAllLines(Calls).SkipWhile(Function(c) Not c.StartsWith("iisreset")).ToList()
        Assert.Equal({"iisreset /stop",
                      "appcmd add app /Site.Name:Default Web Site /Path:/kwweb /physicalPath:C:KLWEBkwweb",
                      "appcmd add app /Site.Name:Default Web Site /Path:/kwapi /physicalPath:C:KLWEBkwapi",
                      "appcmd delete app Default Web Site/kwold"}, recorded.Take(4))
        Assert.Equal("iisreset /start", recorded.Last())
        ' The Icacls calls are sorted ordinally, so their order is not checked. KLWORK gets 2 and
        ' both applications get 1.
        Assert.Equal(New String() {"Icacls C:KLWEBKLWORK 2", "Icacls C:KLWEBkwapi 1", "Icacls C:KLWEBkwweb 1"},
                     recorded.Where(Function(c) c.StartsWith("Icacls")).OrderBy(Function(c) c, StringComparer.Ordinal))
        Assert.False(Directory.Exists("/KLWEB/kwold"))
        Assert.False(Directory.Exists("/tmp/kwpg"))
        For Each app In {"kwweb", "kwapi"}
            Assert.True(File.Exists("/KLWEB/" & app & "/index.html"))
            ' Both applications receive C_Web.config unchanged as Web.config. KLWORK gets its four
            ' folders and no Web.config.
            Assert.Equal(File.ReadAllText(Dir & "setup/config/C_Web.config"), File.ReadAllText("/KLWEB/" & app & "/Web.config"))
        Next
        Assert.Equal({"COMPLETED", "LOG", "UPLOAD", "WORK"}, Directory.GetDirectories("/KLWEB/KLWORK").Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d))
        Assert.False(File.Exists("/KLWEB/KLWORK/Web.config"))
    End Sub

    <Fact>
    Public Sub SavedValues_FirstRunSavesThemAndTheNextStartShowsThem()
        ' Removing KWSETUP.rst makes this run the first one. Only that run saves the values. The
        ' second run's values are not kept, and reopening shows 13, 005, テスト保険.
        Sh("mkdir -p /KLWEB/KLWORK; rm -f /KLWEB/KLWORK/KWSETUP.rst")
        Using form = Open()
            Prepare(form, "13", "5", "テスト保険")
            Assert.Contains("都道府県番号、保険者番号、保険者名を保存しました。", Start(form))
            Prepare(form, "14", "6", "別の保険")
            Assert.DoesNotContain("都道府県番号、保険者番号、保険者名を保存しました。", Start(form))
        End Using
        Using form = Open()
            Assert.Equal({"13", "005", "テスト保険"}, {form.txtTno.Text, form.txtHno.Text, form.txtHnm.Text})
        End Using
    End Sub

    <Theory>
    <InlineData("005", False)>
    <InlineData("000", True)>
    Public Sub Maintenance_CleansTheWorkFoldersAndRefreshesTheBackupTool(hno As String, keepsUploads As Boolean)
        ' Each work folder gets one file. LOG holds files aged now, 11 months and 13 months, so
        ' only the oldest is past the age the cleanup removes.
        Sh("rm -rf /KLWEB; mkdir -p /PostgreSQL/9.6 /KLWEB/KLWORK/{COMPLETED,UPLOAD,LOG,WORK}; cd /KLWEB/KLWORK; " &
           "touch COMPLETED/a UPLOAD/b WORK/c LOG/new; touch -d '-11 months' LOG/recent; touch -d '-13 months' LOG/old")
        SetIni("SETUP", "mode", "1")
        Using form = Open()
            Prepare(form, "13", hno, "テスト保険")
            Assert.Equal("インストール終了", Start(form).Last())
        End Using
        ' Insurer 005 empties COMPLETED and UPLOAD, while 000 keeps them. Both empty WORK and
        ' refresh the backup tool.
        Assert.Equal(keepsUploads, File.Exists("/KLWEB/KLWORK/COMPLETED/a"))
        Assert.Equal(keepsUploads, File.Exists("/KLWEB/KLWORK/UPLOAD/b"))
        Assert.Equal({"new", "recent"}, Directory.GetFiles("/KLWEB/KLWORK/LOG").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Empty(Directory.GetFiles("/KLWEB/KLWORK/WORK"))
        Assert.True(File.Exists("/KLWEB/backup/readme.txt"))
    End Sub

    <Fact>
    Public Sub Maintenance_WithoutTheInstallFoldersStopsWithItsMessage()
        ' Without /KLWEB the maintenance run stops at its check: it shows one message and logs
        ' nothing.
        Sh("rm -rf /KLWEB; mkdir -p /PostgreSQL/9.6")
        SetIni("SETUP", "mode", "1")
        Using form = Open()
            Prepare(form, "13", "005", "テスト保険")
            Assert.Empty(Start(form))
            Assert.Equal({"PGインストール先が存在しません。"}, Shown)
        End Using
    End Sub
End Class
