' Installs and configures a web application stack on one Windows machine: web server features,
' PostgreSQL and its ODBC drivers, restored databases, ODBC data sources, web application folders,
' and starter user and insurer rows. Form1_Load reads the setup INI into shared fields and sets
' the step check boxes and the two install paths. btnExec_Click checks the three input fields,
' then runs the checked steps in a fixed order and stops at the first failure it treats as fatal,
' setting Errflg. Every step reports through Msg_write, which timestamps each message to the list
' box and the log and consumes any pending Errmsg. Database steps reach PostgreSQL only through
' the data sources that ODBC_Create registers.
Imports System.Text
Imports System.IO
Public Class Form1
    Dim StrWrt As StreamWriter
    '-- PG関連
    Dim InstExe As String = "postgresql-9.6.5-1-windows-x64.exe"
    Dim InstPath As String = "PostgreSQL\9.6"
    ''' <summary>
    ''' Service name that Postgres_Setup stops and starts with net.exe, so the copied configuration
    ''' files are loaded.
    ''' </summary>
    Dim SvName As String = "postgresql-x64-9.6"

    ''' <summary>
    ''' Overwrites pOutFile in Shift_JIS with a single ALTER DATABASE rename line and returns True
    ''' only when that write finished. Failures show a message box instead of going through
    ''' Msg_write.
    ''' </summary>
    Private Function Sql_write(ByVal pOutFile As String, ByVal pDb1 As String, ByVal pDb2 As String) As Boolean
        Sql_write = False
        '出力ファイルをオープンする
        Dim enc As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim sw As StreamWriter = Nothing
        ' IoOpen is set only after the constructor succeeds, so Finally never calls Close on a
        ' writer that is still Nothing.
        Dim IoOpen As Boolean = False
        Try
            sw = New StreamWriter(pOutFile, False, enc)
            IoOpen = True

            Dim wkstr As String

            ' For example, pDb1 "klbasekt" and pDb2 "klkyo" give "alter database klbasekt rename
            ' To klkyo" followed by CRLF.
            wkstr = "alter database " & pDb1 & " rename To " & pDb2 & vbCrLf
            sw.Write(wkstr)

            Sql_write = True
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If IoOpen Then
                sw.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Prefixes the text with the current time, adds it to the list box, scrolls to it and passes
    ''' it to LogWrite. Returns False only when the log write fails. Every caller in this form
    ''' ignores the result.
    ''' </summary>
    Private Function Msg_write(ByVal pMess As String) As Boolean
        Dim dt As Date
        Dim dt_str As String

        dt = Now
        dt_str = dt.ToString("yyyy/MM/dd HH:mm:ss")
        ' Any pending Errmsg is appended once and then cleared, so an error text set by a helper
        ' shows only with the next message.
        If Errmsg <> "" Then
            pMess = pMess & " Error:" & Errmsg
            Errmsg = ""
        End If
        lsMesss.Items.Add(dt_str & " " & pMess)
        lsMesss.SelectedIndex = lsMesss.Items.Count - 1
        If LogWrite(dt_str & " " & pMess) = False Then
            ' Errmsg here is whatever the LogWrite call left in it.
            lsMesss.Items.Add("LogWrite:ログの書き込みに失敗しました。 " & Errmsg)
            lsMesss.SelectedIndex = lsMesss.Items.Count - 1
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resets every setting before reading, so a key missing from the INI keeps its default.
    ''' Returns False only when the INI file does not exist, and then Form1_Load disables btnExec.
    ''' </summary>
    Private Function Init_set() As Boolean
        Dim wkens As Boolean = False

        Ver = ""
        Mode = 0
        Dbdrive = ""
        Pgdrive = ""
        Dbpass = ""

        ' Index 0 of Db is never used. Entries start at 1, so DbCount is both the count and the
        ' last index.
        ReDim Db(0)
        DbCount = 0
        Pg = ""
        Exec = ""
        Chitan = "0"
        ' The startup folder and iniFile are joined by plain concatenation, with no separator
        ' added here.
        If FileExists(System.Windows.Forms.Application.StartupPath & iniFile) = False Then
            Return wkens
        End If
        Dim wkStr As String = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "SETUP", "ver")
        If wkStr <> "" Then Ver = wkStr : Me.Text = Ver
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "SETUP", "mode")
        If wkStr <> "" Then Mode = wkStr
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "SETUP", "dbdrv")
        If wkStr <> "" Then Dbdrive = wkStr
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "SETUP", "pgdrv")
        If wkStr <> "" Then Pgdrive = wkStr
        ' The password that the data sources log in with, shown for the PostgreSQL installer.
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "SETUP", "dbpass")
        If wkStr <> "" Then Dbpass = wkStr : lbDbpass.Text = Dbpass
        Dim wkDb As String = "db"
        ' Reads db1, db2, … until the first missing key, so the numbering in the INI must be
        ' contiguous. For example, db1 and db2 present and db3 absent leave Db with three slots
        ' and DbCount = 2. Db_Create then restores Db(1) and Db(2).
        For I As Integer = 1 To 1000
            wkDb = "db" & I.ToString
            wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", wkDb)
            If wkStr = "" Then
                Exit For
            End If
            ReDim Preserve Db(I)
            Db(I) = wkStr
            DbCount = I
        Next
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", "pg")
        If wkStr <> "" Then Pg = wkStr
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", "exe")
        If wkStr <> "" Then Exec = wkStr
        ' The maintenance step runs Exec in Kl_Mente, so its check box is usable only when the exe
        ' key is set.
        If Exec = "" Then
            CheckBox11.Checked = False
            CheckBox11.Enabled = False
        Else
            CheckBox11.Checked = True
            CheckBox11.Enabled = True
        End If

        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", "appconfig")
        If wkStr <> "" Then appConfig = wkStr
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", "sitelist")
        If wkStr <> "" Then SiteList = wkStr
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", "dellist")
        If wkStr <> "" Then DelList = wkStr
        wkStr = Inifile_Read(System.Windows.Forms.Application.StartupPath & iniFile, "INSTALL", "chitan")
        If wkStr <> "" Then Chitan = wkStr
        wkens = True

        Init_set = wkens
    End Function
    ''' <summary>
    ''' Reads the three saved entries from KWSETUP.rst under the KLWORK folder of the program path
    ''' to prefill the form. The local iniFile hides the shared field of the same name. Returns
    ''' False only when the file is absent.
    ''' </summary>
    Private Function Result_set() As Boolean
        Dim wkens As Boolean = False
        Dim iniFile As String = lbPgpath.Text & "\KLWORK\KWSETUP.rst"

        If FileExists(iniFile) = False Then
            Return wkens
        End If
        Dim wkStr As String = Inifile_Read(iniFile, "RESULT", "都道府県番号")
        If wkStr <> "" Then txtTno.Text = wkStr
        wkStr = Inifile_Read(iniFile, "RESULT", "保険者番号")
        If wkStr <> "" Then txtHno.Text = wkStr
        wkStr = Inifile_Read(iniFile, "RESULT", "保険者名")
        If wkStr <> "" Then txtHnm.Text = wkStr
        wkens = True

        Result_set = wkens
    End Function
    Private Function Result_put() As Boolean
        Dim wkens As Boolean = False
        Dim iniFile As String = lbPgpath.Text & "\KLWORK\KWSETUP.rst"

        ' Writes only when no result file exists yet, so the values saved on the first run are
        ' kept and never overwritten. Returns False in that case, and when a write fails.
        If FileExists(iniFile) Then
            Return wkens
        End If
        If Not Inifile_Write(iniFile, "RESULT", "都道府県番号", txtTno.Text) Then Return wkens
        If Not Inifile_Write(iniFile, "RESULT", "保険者番号", txtHno.Text) Then Return wkens
        If Not Inifile_Write(iniFile, "RESULT", "保険者名", txtHnm.Text) Then Return wkens
        wkens = True

        Result_put = wkens
    End Function

    ''' <summary>
    ''' Copies the template named by appConfig to TmpPath\applicationHost.config line by line. Only
    ''' lines inside the sites element have "D:" replaced by the program path. IIS_Configure then
    ''' copies the result over the system file.
    ''' </summary>
    Private Function Config_Chg() As Boolean
        Dim wkReda As String = ""
        Dim wkens As Boolean = False
        Dim Reader As StreamReader = Nothing
        Dim enc As Encoding = Encoding.GetEncoding("utf-8")
        Dim IoOpen As Boolean = False
        Dim sitefg As Boolean = False
        Dim SW As StreamWriter = Nothing

        Try
            Reader = New StreamReader(ExPath & "SETUP\Config\" & appConfig, enc)
            SW = New StreamWriter(TmpPath & "applicationHost.config", False, Encoding.GetEncoding("utf-8"))
            IoOpen = True
            Do Until Reader.EndOfStream = True
                wkReda = Reader.ReadLine
                ' The flag is raised before the replace, so the line holding "<sites>" is itself
                ' rewritten. On the "</sites>" line the flag drops first, so that line is written
                ' unchanged.
                If wkReda.IndexOf("<sites>") >= 0 Then
                    sitefg = True
                End If
                If wkReda.IndexOf("</sites>") >= 0 Then
                    sitefg = False
                End If
                If sitefg = True Then
                    ' With lbPgpath "C:\KLWEB", physicalPath="D:\app1" becomes
                    ' physicalPath="C:\KLWEB\app1". Any "D:" outside the sites element stays as it
                    ' is.
                    wkReda = wkReda.Replace("D:", lbPgpath.Text)
                End If
                SW.Write(wkReda & vbCrLf)
            Loop
            If IoOpen Then
                Reader.Close()
                SW.Close()
                IoOpen = False
            End If

            wkens = True
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            If SW IsNot Nothing Then SW.Close()
            Msg_write("applicationHost.config 設定に失敗しました。 " & ex.Message)
        End Try

        Config_Chg = wkens
    End Function
    ''' <summary>
    ''' Builds a merged configuration in TmpPath. It copies the live system applicationHost.config,
    ''' and at its first "&lt;bindings&gt;" line it inserts every application block from the
    ''' template whose path is not yet present, with "D:" replaced by the program path.
    ''' </summary>
    Private Function Config_Chg2() As Boolean
        Dim wkReda As String = ""
        Dim wkReda2 As String = ""
        Dim wkens As Boolean = False
        Dim Reader As StreamReader = Nothing
        Dim Reader2 As StreamReader = Nothing
        Dim enc As Encoding = Encoding.GetEncoding("utf-8")
        Dim IoOpen As Boolean = False
        Dim sitemt As Integer = -1
        Dim site(sitemt) As String
        Dim wkstr As String = ""
        Dim delfg As Boolean = False
        Dim sitefg As Boolean = False
        Dim SW As StreamWriter = Nothing

        Try
            Reader = New StreamReader("C:\Windows\System32\Inetsrv\Config\applicationHost.config", enc)
            Reader2 = New StreamReader(ExPath & "SETUP\Config\" & appConfig, enc)
            SW = New StreamWriter(TmpPath & "applicationHost.config", False, Encoding.GetEncoding("utf-8"))
            IoOpen = True
            Do Until Reader.EndOfStream = True
                wkReda = Reader.ReadLine
                ' Parses the application name. For example, <application path="/app1"
                ' applicationPool="pool1"> loses its prefix, quotes and ">" to become "app1
                ' applicationPool=pool1", and the substring before the space gives "app1". Only
                ' applications seen before the first "<bindings>" line are collected.
                If wkReda.IndexOf("<application path=") >= 0 Then
                    wkstr = wkReda.Replace("<application path=""/", "").Replace("""", "").Replace(">", "").Trim
                    If wkstr <> "" And wkstr.IndexOf("applicationPool=") >= 0 Then
                        wkstr = wkstr.Substring(0, wkstr.IndexOf("applicationPool=") - 1)
                        sitemt = sitemt + 1
                        ReDim Preserve site(sitemt)
                        site(sitemt) = wkstr
                    End If
                End If
                ' The first "<bindings>" line reads Reader2 to its end. Later "<bindings>" lines
                ' find Reader2 exhausted and add nothing.
                If wkReda.IndexOf("<bindings>") >= 0 Then
                    sitefg = True
                End If
                If sitefg = True Then
                    delfg = True
                    ' delfg starts True, so template lines before its first application are
                    ' copied. A name already in site clears delfg on the application line itself,
                    ' and everything up to that block's "</application>" is skipped.
                    Do Until Reader2.EndOfStream = True
                        wkReda2 = Reader2.ReadLine
                        If wkReda2.IndexOf("<application path=") >= 0 Then
                            wkstr = wkReda2.Replace("<application path=""/", "").Replace("""", "").Replace(">", "").Trim
                            If wkstr <> "" And wkstr.IndexOf("applicationPool=") >= 0 Then
                                wkstr = wkstr.Substring(0, wkstr.IndexOf("applicationPool=") - 1)
                                For W As Integer = 0 To sitemt
                                    If site(W) = wkstr Then
                                        delfg = False
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        ' The check comes before the reset below, so the closing line of a skipped
                        ' block is also left out.
                        If delfg = True Then
                            wkReda2 = wkReda2.Replace("D:", lbPgpath.Text)
                            SW.Write(wkReda2 & vbCrLf)
                        End If
                        If wkReda2.IndexOf("</application>") >= 0 Then
                            delfg = True
                        End If
                    Loop
                    sitefg = False
                End If

                ' The live file's current line is written after any inserted template lines, so
                ' the template content lands just above the "<bindings>" line.
                SW.Write(wkReda & vbCrLf)
            Loop
            If IoOpen Then
                Reader.Close()
                Reader2.Close()
                SW.Close()
                IoOpen = False
            End If
            wkens = True
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            If Reader2 IsNot Nothing Then Reader2.Close()
            If SW IsNot Nothing Then SW.Close()
            Msg_write("applicationHost.config 変更に失敗しました。 " & ex.Message)
        End Try

        Config_Chg2 = wkens
    End Function
    ''' <summary>
    ''' Registers each entry of the SiteList file as an application under "Default Web Site" using
    ''' appcmd. A failed entry is logged and the loop moves on. The result is False only when
    ''' reading the list throws.
    ''' </summary>
    Private Function Site_Add() As Boolean
        Dim wkReda As String = ""
        Dim wkens As Boolean = False
        Dim Reader As StreamReader = Nothing
        Dim enc As Encoding = Encoding.GetEncoding("utf-8")
        Dim IoOpen As Boolean = False
        Dim wkstr As String = ""
        Dim com As String = "C:\Windows\System32\inetsrv\appcmd.exe"
        Dim arg1 As String = "add app /Site.Name:" & Chr(34) & "Default Web Site" & Chr(34) & " /Path:"
        Dim arg2 As String = " /physicalPath:"

        Try
            Reader = New StreamReader(ExPath & "SETUP\Config\" & SiteList, enc)
            IoOpen = True
            Do Until Reader.EndOfStream = True
                wkReda = Reader.ReadLine
                ' Blank lines and lines starting with ";" are skipped.
                If wkReda <> "" AndAlso wkReda.Substring(0, 1) <> ";" Then
                    ' For the line "app1" with lbPgpath "C:\KLWEB", the arguments are add app
                    ' /Site.Name:"Default Web Site" /Path:/app1 /physicalPath:C:\KLWEB\app1.
                    wkstr = arg1 & "/" & wkReda & arg2 & lbPgpath.Text & "\" & wkReda
                    ' RunAs results above zero are treated as failure throughout this form.
                    If RunAs(com, wkstr) > 0 Then
                        Msg_write("サイトの登録に失敗しました。(" & wkReda & ") " & Errmsg)
                    Else
                        Msg_write("サイトを登録しました。(" & wkReda & ")")
                    End If
                End If
            Loop
            If IoOpen Then
                Reader.Close()
                IoOpen = False
            End If
            wkens = True
        Catch ex As Exception
            Msg_write("サイトの登録に失敗しました。 " & ex.Message)
        End Try

        Site_Add = wkens
    End Function
    ''' <summary>
    ''' For each entry of the DelList file, removes the application from "Default Web Site" and then
    ''' deletes its folder under the program path together with everything in it. As in Site_Add, a
    ''' failed entry is logged and the loop continues.
    ''' </summary>
    Private Function Site_Del() As Boolean
        Dim wkReda As String = ""
        Dim wkens As Boolean = False
        Dim Reader As StreamReader = Nothing
        Dim enc As Encoding = Encoding.GetEncoding("utf-8")
        Dim IoOpen As Boolean = False
        Dim wkstr As String = ""
        Dim com As String = "C:\Windows\System32\inetsrv\appcmd.exe"
        Dim arg1 As String = "delete app " & Chr(34) & "Default Web Site/"

        Try
            Reader = New StreamReader(ExPath & "SETUP\Config\" & DelList, enc)
            IoOpen = True
            Do Until Reader.EndOfStream = True
                wkReda = Reader.ReadLine
                If wkReda <> "" AndAlso wkReda.Substring(0, 1) <> ";" Then
                    Msg_write(com & " " & arg1 & wkReda & Chr(34))
                    ' The argument for "app1" is delete app "Default Web Site/app1". The folder is
                    ' deleted only when appcmd succeeds.
                    If RunAs(com, arg1 & wkReda & Chr(34)) > 0 Then
                        Msg_write("サイトの削除に失敗しました。(" & wkReda & ") " & Errmsg)
                    Else
                        Try
                            System.IO.Directory.Delete(lbPgpath.Text & "\" & wkReda, True)
                            Msg_write("サイトを削除しました。(" & wkReda & ")")
                        Catch ex As Exception
                            Msg_write("サイトの削除に失敗しました。 " & ex.Message)
                        End Try
                    End If
                End If
            Loop
            If IoOpen Then
                Reader.Close()
                IoOpen = False
            End If
            wkens = True
        Catch ex As Exception
            Msg_write("サイトの削除に失敗しました。 " & ex.Message)
        End Try

        Site_Del = wkens
    End Function

    ''' <summary>
    ''' Runs the PostgreSQL installer and then the follow-up steps in order. Each failure returns
    ''' False at once and leaves the remaining steps undone.
    ''' </summary>
    Private Function Postgres_Setup() As Boolean
        Postgres_Setup = False
        Dim wkens As Boolean = False

        Try
            Msg_write("PostgreSQL インストール開始")
            If RunAs(ExPath & "setup\" & InstExe, "") > 0 Then
                Msg_write("PostgreSQL インストールに失敗しました。")
                Return wkens
            End If
            '-- postgresql.confをコピーする。
            Msg_write("postgresql.conf ファイル複写")
            ' The configuration files are copied into lbDbpath\data, overwriting existing ones.
            ' They take effect only after the service restart below, which is why the restart
            ' comes after both copies and before psql is used.
            If Not CopyFile(ExPath & "setup\config\postgresql.conf", lbDbpath.Text & "\data\postgresql.conf", True) Then
                Msg_write("postgresql.conf ファイル複写に失敗しました。")
                Return wkens
            End If
            '-- pg_hba.confをコピーする。
            Msg_write("pg_hba.conf ファイル複写")
            If Not CopyFile(ExPath & "setup\config\pg_hba.conf", lbDbpath.Text & "\data\pg_hba.conf", True) Then
                Msg_write("pg_hba.conf ファイル複写に失敗しました。")
                Return wkens
            End If
            '-- pgpass.confをコピーする。
            Dim wkPath As String = "C:\Users\" & SystemInformation.UserName & "\AppData\Roaming\postgresql"
            Msg_write(wkPath & " 作成")
            If DirectoryExists(wkPath) = False Then
                If CreateDirectory(wkPath) = False Then
                    Msg_write(wkPath & " 作成に失敗しました。")
                    Return wkens
                End If
            End If
            Msg_write("pgpass.conf 複写")
            If Not CopyFile(ExPath & "setup\config\pgpass.conf", wkPath & "\pgpass.conf", True) Then
                Msg_write("pgpass.conf 複写に失敗しました。")
                Return wkens
            End If
            'サービスを再起動する

            Msg_write("PostgreSQL 停止")
            ' A failed stop aborts the setup before the start is attempted. The one-second sleep
            ' gives the service time to finish stopping.
            If RunAs("net.exe", "stop " & SvName) > 0 Then
                Msg_write("PostgreSQL 停止に失敗しました。")
                Return wkens
            End If
            Sleep(1000)
            Msg_write("PostgreSQL 起動")
            If RunAs("net.exe", "start " & SvName) > 0 Then
                Msg_write("PostgreSQL 起動に失敗しました。")
                Return wkens
            End If
            '-- KokuhoLineWebユーザーを作成する。
            Msg_write("PostgreSQL ユーザ作成")
            ' Runs CRTROLE.sql as the postgres user through the freshly restarted server.
            If RunAs(lbDbpath.Text & "\bin\psql.exe", "-U postgres -f " & ExPath & "setup\CRTROLE.sql") > 0 Then
                Msg_write("PostgreSQL ユーザ作成に失敗しました。")
                Return wkens
            End If
            '-- psqlodbc_x64をインストールする。
            Msg_write("psqlodbc_x64 インストール")
            ' Both the 64-bit and 32-bit drivers are installed silently, because ODBC_Create
            ' registers each data source with both the 64-bit and 32-bit odbcconf.
            If RunAs("msiexec", "/i " & ExPath & "setup\psqlodbc_x64.msi /qn") > 0 Then
                Msg_write("psqlodbc_x64 インストールに失敗しました。")
                Return wkens
            End If
            '-- psqlodbc_x86をインストールする。
            Msg_write("psqlodbc_x86 インストール")
            If RunAs("msiexec", "/i " & ExPath & "setup\psqlodbc_x86.msi /qn") > 0 Then
                Msg_write("psqlodbc_x86 インストールに失敗しました。")
                Return wkens
            End If
            Msg_write("PostgreSQL インストール終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("PostgreSQL インストールに失敗しました。 " & ex.Message)
        End Try

        Return wkens
    End Function

    ''' <summary>
    ''' Restores each database file named in the INI, then renames two of the restored databases.
    ''' Returns True at once with nothing done when no db keys were read.
    ''' </summary>
    Private Function Db_Create() As Boolean
        Db_Create = False
        Dim wkens As Boolean = False
        Dim wksql As Boolean = False

        If DbCount = 0 Then
            Return True
        End If

        Try
            Msg_write("PostgresSQL データベース作成開始")
            ' Db.Count - 1 equals DbCount after Init_set, so this visits Db(1) through
            ' Db(DbCount). pg_restore -C connects to the postgres database and creates the
            ' database named in the archive before restoring into it.
            For I As Integer = 1 To Db.Count - 1
                Msg_write(Db(I) & " 作成")
                If RunAs(lbDbpath.Text & "\bin\pg_restore.exe", "-C -d postgres -U postgres " & ExPath & "setup\kwdb\" & Db(I)) > 0 Then
                    Msg_write(Db(I) & " 作成に失敗しました。")
                    Return wkens
                End If
            Next
            Msg_write("dbrename1.sql ファイル作成開始")
            ' If writing the SQL file fails, the rename is skipped and does not count as a
            ' failure. A failed psql run only sets wksql, so the second rename is still attempted
            ' and each temporary file is deleted.
            If Sql_write(TmpPath & "dbrename1.sql", "klbasekt", "klkyo") Then
                Msg_write("klkyo データーベース名変更開始")
                If RunAs(lbDbpath.Text & "\bin\psql.exe", "-U postgres -f " & TmpPath & "dbrename1.sql") > 0 Then
                    Msg_write("klkyo データーベース名変更に失敗しました。")
                    wksql = True
                End If
                Msg_write("dbrename1.sql ファイル削除開始")
                DeleteFile(TmpPath & "dbrename1.sql")
            End If
            ' With txtHno "123", klbasedt is renamed to kl123, the name ODBC_Create and
            ' Hokensya_Add use.
            If txtHno.Text <> "" Then
                Msg_write("dbrename2.sql ファイル作成開始")
                If Sql_write(TmpPath & "dbrename2.sql", "klbasedt", "kl" & txtHno.Text) Then
                    Msg_write("kl" & txtHno.Text & " データーベース名変更開始")
                    If RunAs(lbDbpath.Text & "\bin\psql.exe", "-U postgres -f " & TmpPath & "dbrename2.sql") > 0 Then
                        Msg_write("kl" & txtHno.Text & " データーベース名変更に失敗しました。")
                        wksql = True
                    End If
                    Msg_write("dbrename2.sql ファイル削除開始")
                    DeleteFile(TmpPath & "dbrename2.sql")
                End If
            End If

            ' Either rename failing makes the whole step fail, and only after both were tried.
            If wksql Then
                Return wkens
            End If

            Msg_write("PostgresSQL データベース作成終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("PostgresSQL データベース作成に失敗しました。 " & ex.Message)
        End Try

        Return wkens
    End Function
    ''' <summary>
    ''' Registers system data sources for klkyo and, when a number was entered, for kl plus that
    ''' number. Each is registered through both the 64-bit and 32-bit odbcconf, by way of cmd /C.
    ''' Hokensya_Set, Hokensya_Add, Chitan_Chg and Kiso_Chg connect only through these names, so
    ''' this step must run before them.
    ''' </summary>
    Private Function ODBC_Create() As Boolean
        ODBC_Create = False
        Dim wkens As Boolean = False
        Dim wkarg As String = ""
        Dim wkName As String = ""
        ' Appended right after the PWD value. Its leading "|" keeps it a separate attribute in the
        ' pipe-separated list that CONFIGSYSDSN takes.
        Dim wkOpt As String = "|CommLog=0|Debug=0|Fetch=100|UseDeclareFetch=0|UnknownSizes=0|TextAsLongVarchar=1|UnknownsAsLongVarchar=0|BoolsAsChar=1|Parse=0|MaxVarcharSize=255|MaxLongVarcharSize=8190|ReadOnly=0|ShowOidColumn=0|FakeOidIndex=0|RowVersioning=0|ShowSystemTables=0|UpdatableCursors=1|LFConversion=1|TrueIsMinus1=0|BI=0|AB=0|ByteaAsLongVarBinary=1|UseServerSidePrepare=1|LowerCaseIdentifier=0|SSLmode=disable|KeepaliveTime=-1|KeepaliveInterval=-1|XaOpt=1"

        Try
            'odbcconfコマンドで登録する。
            Msg_write("PostgresSQL ODBCデータソース作成開始")
            ' The 64-bit entry uses the "PostgreSQL Unicode(X64)" driver from System32, and the
            ' 32-bit one below uses "PostgreSQL Unicode" from SysWOW64. All of them connect to
            ' localhost:5432 as kokuho with the INI password.
            wkarg = "/C C:\Windows\System32\odbcconf /A {CONFIGSYSDSN " & Chr(34) & "PostgreSQL Unicode(X64)" & Chr(34) & " " & Chr(34) & "DSN=klkyo|DATABASE=klkyo|SERVER=localhost|PORT=5432|UID=kokuho|PWD=" & Dbpass & wkOpt & Chr(34) & "}"
            If RunAs("C:\Windows\System32\cmd.exe", wkarg) > 0 Then
                Msg_write("klkyo ODBC64 データソースの作成に失敗しました。")
                Return wkens
            End If
            wkarg = "/C C:\Windows\SysWOW64\odbcconf.exe /A {CONFIGSYSDSN " & Chr(34) & "PostgreSQL Unicode" & Chr(34) & " " & Chr(34) & "DSN=klkyo|DATABASE=klkyo|SERVER=localhost|PORT=5432|UID=kokuho|PWD=" & Dbpass & wkOpt & Chr(34) & "}"
            If RunAs("C:\Windows\System32\cmd.exe", wkarg) > 0 Then
                Msg_write("klkyo ODBC32 データソースの作成に失敗しました。")
                Return wkens
            End If
            If txtHno.Text <> "" Then
                wkName = "kl" & txtHno.Text
                wkarg = "/C C:\Windows\System32\odbcconf /A {CONFIGSYSDSN " & Chr(34) & "PostgreSQL Unicode(X64)" & Chr(34) & " " & Chr(34) & "DSN=" & wkName & "|DATABASE=" & wkName & "|SERVER=localhost|PORT=5432|UID=kokuho|PWD=" & Dbpass & wkOpt & Chr(34) & "}"
                If RunAs("C:\Windows\System32\cmd.exe", wkarg) > 0 Then
                    Msg_write(wkName & " ODBC64 データソースの作成に失敗しました。")
                    Return wkens
                End If
                wkName = "kl" & txtHno.Text
                wkarg = "/C C:\Windows\SysWOW64\odbcconf /A {CONFIGSYSDSN " & Chr(34) & "PostgreSQL Unicode" & Chr(34) & " " & Chr(34) & "DSN=" & wkName & "|DATABASE=" & wkName & "|SERVER=localhost|PORT=5432|UID=kokuho|PWD=" & Dbpass & wkOpt & Chr(34) & "}"
                If RunAs("C:\Windows\System32\cmd.exe", wkarg) > 0 Then
                    Msg_write(wkName & " ODBC32 データソースの作成に失敗しました。")
                    Return wkens
                End If
            End If
            ' Sets UniqueIndex in the ODBC.INI keys of both data sources, in both the 64-bit and
            ' WOW6432Node views. btnExec_Click refuses an empty number, so the kl key name always
            ' carries a number when called from there.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\klkyo", "UniqueIndex", "1")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\kl" & txtHno.Text, "UniqueIndex", "1")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\ODBC\ODBC.INI\klkyo", "UniqueIndex", "1")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\ODBC\ODBC.INI\kl" & txtHno.Text, "UniqueIndex", "1")
            Msg_write("PostgresSQL ODBCデータソース作成終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("PostgresSQL ODBCデータソース作成に失敗しました。 " & ex.Message)
        End Try

        Return wkens
    End Function
    ''' <summary>
    ''' Only the feature enabling is fatal. Failures of the two MSI packages are logged and setup
    ''' goes on.
    ''' </summary>
    Private Function IIS_Setup() As Boolean
        IIS_Setup = False
        Dim wkens As Boolean = False

        Try
            Msg_write("SQLSysClrTypes インストール開始")
            If RunAs("msiexec", "/i " & ExPath & "setup\SQLSysClrTypes_64.msi /qn") > 0 Then
                Msg_write("SQLSysClrTypes インストールに失敗しました。")
            End If
            Msg_write("ReportViewer インストール開始")
            If RunAs("msiexec", "/i " & ExPath & "setup\ReportViewer.msi /qn") > 0 Then
                Msg_write("ReportViewer インストールに失敗しました。")
            End If
            Msg_write("IIS インストール開始")
            ' DISM is started through powershell with /ALL, so parent features the listed ones
            ' depend on are enabled too.
            If RunAs("powershell", "Dism /online /Enable-Feature /Featurename:IIS-WebServer /ALL /Featurename:IIS-ASPNET45 /Featurename:IIS-ApplicationInit /Featurename:IIS-ISAPIFilter /Featurename:IIS-ISAPIExtensions /Featurename:IIS-NetFxExtensibility45") > 0 Then
                Msg_write("IIS インストールに失敗しました。")
                Return wkens
            End If
            Msg_write("IIS インストール終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("IIS_Setup に失敗しました。 " & ex.Message)
        End Try

        Return wkens
    End Function
    ''' <summary>
    ''' Stops IIS, rewrites its configuration, adds and removes applications, and deploys the zipped
    ''' web folders under the program path, then starts IIS again. Any early return below leaves IIS
    ''' stopped, because the start happens only at the end.
    ''' </summary>
    Private Function IIS_Configure() As Boolean
        IIS_Configure = False
        Dim wkens As Boolean = False
        Dim wkstr As String = lbPgpath.Text & "\"

        Try
            Msg_write("PGインストール開始")
            Msg_write("IIS 停止")
            ' A failed stop is only logged.
            If RunAs("iisreset.exe", " /stop") > 0 Then
                Msg_write("IIS 停止に失敗しました。")
            End If
            Sleep(500)

            ' Only a failure to build the temporary file ends the step. A failed copy over the
            ' system file or a failed cleanup is logged and the step goes on.
            If appConfig <> "" Then
                Msg_write("設定ファイル 変更")
                If Config_Chg() = False Then
                    Msg_write("設定ファイル 変更に失敗しました。")
                    Return wkens
                Else
                    Msg_write("設定ファイル 複写")
                    If Not CopyFile(TmpPath & "applicationHost.config", "C:\Windows\System32\Inetsrv\Config\applicationHost.config", True) Then
                        Msg_write("設定ファイル 複写に失敗しました。")
                    Else
                        Msg_write("作業用設定ファイル 削除")
                        If Not DeleteFile(TmpPath & "applicationHost.config") Then
                            Msg_write("作業用設定ファイル 削除に失敗しました。")
                        End If
                    End If
                End If
            End If
            ' Both results are ignored, since those methods log each failing entry themselves.
            If SiteList <> "" Then
                Call Site_Add()
            End If
            If DelList <> "" Then
                Call Site_Del()
            End If

            If Pg <> "" Then
                If DirectoryExists(lbPgpath.Text) = False Then
                    Msg_write(lbPgpath.Text & " 作成")
                    If CreateDirectory(lbPgpath.Text) = False Then
                        Msg_write(lbPgpath.Text & " 作成に失敗しました。")
                        Return wkens
                    End If
                End If

                ' The name is lowercased before ".zip" is removed, so "Web1.ZIP" gives the folder
                ' "web1" under TmpPath.
                Dim wkFold = Pg.ToLower.Replace(".zip", "")
                Msg_write(Pg & " 解凍 しばらく時間がかかります。")
                If Not ZipFile(1, ExPath & "setup\kwpg\" & Pg, TmpPath & wkFold) Then
                    Msg_write(Pg & " 解凍に失敗しました。")
                    Return wkens
                End If
                Dim FileList As ArrayList = Nothing '取得結果代入先

                Msg_write(TmpPath & wkFold & " ルートフォルダ 抽出")
                ' FileList is filled by GetAllDirectories. Each entry is copied to a folder of the
                ' same final name under the program path.
                If Not GetAllDirectories(TmpPath & wkFold, "*", FileList) Then
                    Msg_write(TmpPath & wkFold & " ルートフォルダ 抽出に失敗しました。")
                    Return wkens
                End If

                For Each KLfold As Object In FileList
                    Dim wkName As String = Path.GetFileName(KLfold)
                    Msg_write(wkstr & wkName & " 複写")
                    ' FolderCopy.bat exit codes up to 7 are accepted here. Only higher codes count
                    ' as failure, unlike the "> 0" test used elsewhere.
                    If RunAs(ExPath & "setup\bat\FolderCopy.bat", KLfold & " " & wkstr & wkName) > 7 Then
                        Msg_write(ExPath & "setup\bat\FolderCopy.bat " & KLfold & " " & wkstr & wkName)
                        Msg_write(wkstr & wkName & " 複写に失敗しました。")
                        Return wkens
                    End If
                    Msg_write(wkstr & wkName & " サイト設定")
                    ' KLWORK gets Icacls.bat with argument 2 and no Web.config. Every other folder
                    ' gets a Web.config and Icacls.bat with argument 1.
                    If wkName = "KLWORK" Then
                        If RunAs(ExPath & "setup\bat\Icacls.bat", wkstr & wkName & " 2") > 0 Then
                            Msg_write(wkstr & wkName & " 設定に失敗しました。")
                            Return wkens
                        End If
                    Else
                        Msg_write("Web.config 複写")
                        ' CheckBox5 means the program path is on C, so C_Web.config is used then
                        ' and D_Web.config for D.
                        If CheckBox5.Checked Then
                            '-- 複写する。
                            If Not CopyFile(ExPath & "setup\config\C_Web.config", wkstr & wkName & "\Web.config", True) Then
                                Msg_write(wkstr & wkName & " Web.config 複写に失敗しました。")
                                Return wkens
                            End If
                        Else
                            '-- 複写する。
                            If Not CopyFile(ExPath & "setup\config\D_Web.config", wkstr & wkName & "\Web.config", True) Then
                                Msg_write(wkstr & wkName & " Web.config 複写に失敗しました。")
                                Return wkens
                            End If
                        End If
                        If RunAs(ExPath & "setup\bat\Icacls.bat", wkstr & wkName & " 1") > 0 Then
                            Msg_write(wkstr & wkName & " サイト設定に失敗しました。")
                            Return wkens
                        End If
                    End If
                Next
                Msg_write(TmpPath & wkFold & " 削除")
                ' The extracted folder is removed only after every folder was copied and set up.
                If RunAs(ExPath & "setup\bat\FolderDel.bat", TmpPath & wkFold) > 0 Then
                    Msg_write(TmpPath & wkFold & " 削除に失敗しました。")
                    Return wkens
                End If
            End If
            Msg_write("IIS 開始")
            If RunAs("iisreset.exe", " /start") > 0 Then
                Msg_write("IIS 開始に失敗しました。")
            End If
            Sleep(500)
            Msg_write("PGインストール終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("IIS_Configure に失敗しました。  " & ex.Message)
        End Try

        Return wkens
    End Function

    ''' <summary>
    ''' A failed copy is logged but still returns True. False comes only from an exception.
    ''' </summary>
    Private Function Backup_Tool() As Boolean
        Backup_Tool = False
        Dim wkens As Boolean = False

        Try
            Msg_write("BACKUP TOOL の複写開始")
            If Not CopyFolder(ExPath & "setup\backup", lbPgpath.Text & "\backup") Then
                Msg_write("BACKUP TOOL の複写に失敗しました。")
            End If

            Msg_write("BACKUP TOOL の複写終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("BACKUP TOOL の複写に失敗しました。  " & ex.Message)
        End Try

        Return wkens
    End Function

    ''' <summary>
    ''' Runs the configured program from setup\exesql with the database name as its only argument,
    ''' for example "kl123" for number 123.
    ''' </summary>
    Private Function Kl_Mente() As Boolean
        Kl_Mente = False
        Dim wkens As Boolean = False
        Dim wkCom As String = ExPath & "setup\exesql"

        Try
            Msg_write("DBメンテナンス開始")
            ' CDbl throws on a non-numeric chitan value, and the Catch below turns that into
            ' False. Chitan_Chg's own result is ignored.
            If CDbl(Chitan) > 0 Then
                Call Chitan_Chg()
            End If
            Msg_write(wkCom & "\" & Exec & " kl" & txtHno.Text & " 実行")
            If RunAs(wkCom & "\" & Exec, "kl" & txtHno.Text) > 0 Then
                Msg_write(wkCom & "\" & Exec & " kl" & txtHno.Text & " 実行に失敗しました。")
                Return wkens
            End If
            Msg_write("DBメンテナンス終了")
            wkens = True ' 終了
        Catch ex As Exception
            Msg_write("DBメンテナンス に失敗しました。  " & ex.Message)
        End Try

        Return wkens
    End Function
    ''' <summary>
    ''' Inserts the starter KLUSER rows for the entered insurer into klkyo, or only refreshes the
    ''' KLNENDO row when the kh row already exists. It then sets KLNENDO recseq 1 from the current
    ''' year and month. Returns True only after the statements ran.
    ''' </summary>
    Private Function Hokensya_Set() As Boolean
        Hokensya_Set = False
        Dim wkens As Boolean = False
        Dim sqlYear As Integer = 0
        Dim sqlStr As String = ""
        Dim sqlStr2 As String = ""
        Dim strConnect As String = ""
        Dim sqlConnection As Odbc.OdbcConnection = Nothing
        Dim sqlCom As Odbc.OdbcCommand = Nothing
        Dim sqlDataReader As Odbc.OdbcDataReader = Nothing

        ' The month picks a branch of the UPDATE below. The year is the base for the values
        ' written there.
        sqlYear = Val(Now.ToString("yyyy"))
        Dim sqlMonth As Integer = Val(Now.ToString("MM"))
        sqlStr = ""
        sqlStr2 = ""

        sqlStr = "INSERT INTO KLUSER ("
        sqlStr = sqlStr & "id, Name, pass, tcd, hcd, klgetu, klnen, klhen, kljis, kljit, klbet1, klbet2, chtuika, chkiban, chjigyo, chhen, ken, gap, nofu, titan, gyomu, ibun, opt1, opt2, opt3, CDate, udate,chmis,opt4,opt5,chsan"
        sqlStr = sqlStr & ")"
        sqlStr = sqlStr & " VALUES("
        ' id and pass are both "kh" plus the number, for example "kh123". The name has its single
        ' quotes doubled. tcd and hcd go in as numbers through Val.
        sqlStr = sqlStr & " '" & "kh" & txtHno.Text & "'"
        sqlStr = sqlStr & ",'" & txtHnm.Text.Replace("'", "''") & "'"
        sqlStr = sqlStr & ",'" & "kh" & txtHno.Text & "'"
        sqlStr = sqlStr & "," & Val(txtTno.Text)
        sqlStr = sqlStr & "," & Val(txtHno.Text)
        sqlStr = sqlStr & ",'" & "1" & "'"
        sqlStr = sqlStr & ",'" & "1" & "'"
        sqlStr = sqlStr & ",'" & "1" & "'"
        sqlStr = sqlStr & ",'" & "1" & "'"
        ' The range tests compare text. btnExec_Click pads and limits the number, so for "000"
        ' through "399" exactly one of the three blocks below applies, for example "150" only the
        ' second. The twelve values of that block fill kljit through gyomu in column order.
        If txtHno.Text = "000" Then '--国組
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
        End If
        If txtHno.Text >= "001" And txtHno.Text <= "299" Then '--協会けんぽ
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
        End If
        If txtHno.Text >= "300" And txtHno.Text <= "399" Then '健康保険組合
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "1" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
            sqlStr = sqlStr & ",'" & "0" & "'"
        End If
        ' By position, these four values fill the four columns after gyomu in the column list.
        sqlStr = sqlStr & ",'" & "0" & "'"
        sqlStr = sqlStr & ",'" & "0" & "'"
        sqlStr = sqlStr & ",'" & "1" & "'" '--ibun
        sqlStr = sqlStr & ",'" & "0" & "'"
        sqlStr = sqlStr & ", now()" '--cdate
        sqlStr = sqlStr & ", null" '--udate
        ' These two choices fill chmis and chsan by position. Numbers 300–399 get '0' for chmis,
        ' and 000–299 get '1' for chsan.
        If txtHno.Text >= "300" And txtHno.Text <= "399" Then
            sqlStr = sqlStr & ",'0'" '--健康保険組合
        Else
            sqlStr = sqlStr & ",'1'" '--健康保険組合
        End If
        sqlStr = sqlStr & ",'0'" '--opt4
        sqlStr = sqlStr & ",'0'" '--opt5
        If txtHno.Text >= "000" And txtHno.Text <= "299" Then
            sqlStr = sqlStr & ",'1'" '--扶養控除 国保、協会のみ
        Else
            sqlStr = sqlStr & ",'0'" '--扶養控除
        End If
        sqlStr = sqlStr & ");"

        sqlStr2 = "UPDATE KLNENDO SET"
        ' Every month from 1 to 12 falls in exactly one case. For sqlYear Y in month 3, klnen and
        ' klhen are Y-1 and kljis is Y-2. In month 12, klnen is Y and kljis is Y-1.
        Select Case sqlMonth
            Case 12
                sqlStr2 = sqlStr2 & " klgetu = " & 9999
                sqlStr2 = sqlStr2 & ",klnen  = " & sqlYear
                sqlStr2 = sqlStr2 & ",klhen  = " & sqlYear
                sqlStr2 = sqlStr2 & ",kljis  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",kljit  = " & sqlYear - 0
                sqlStr2 = sqlStr2 & ",klbet1 = " & 9999
                sqlStr2 = sqlStr2 & ",klbet2 = " & sqlYear - 0
                sqlStr2 = sqlStr2 & ",chtuika = " & 2009
                sqlStr2 = sqlStr2 & ",chkiban = " & sqlYear
                sqlStr2 = sqlStr2 & ",chjigyo = " & sqlYear
                sqlStr2 = sqlStr2 & ",chhen = " & sqlYear
                sqlStr2 = sqlStr2 & ",nofu  = " & sqlYear
                sqlStr2 = sqlStr2 & ",titan = " & 9999
                sqlStr2 = sqlStr2 & ",gyomu = " & 9999
                sqlStr2 = sqlStr2 & ",ibun  = " & 9999
                sqlStr2 = sqlStr2 & ",opt1  = " & 0
                sqlStr2 = sqlStr2 & ",opt2  = " & 0
                sqlStr2 = sqlStr2 & ",opt3  = " & 0
                sqlStr2 = sqlStr2 & ",chmis = " & sqlYear

            Case 1 To 4
                sqlStr2 = sqlStr2 & " klgetu = " & 9999
                sqlStr2 = sqlStr2 & ",klnen  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",klhen  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",kljis  = " & sqlYear - 2
                sqlStr2 = sqlStr2 & ",kljit  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",klbet1 = " & 9999
                sqlStr2 = sqlStr2 & ",klbet2 = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chtuika = " & 2009
                sqlStr2 = sqlStr2 & ",chkiban = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chjigyo = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chhen = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",nofu  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",titan = " & 9999
                sqlStr2 = sqlStr2 & ",gyomu = " & 9999
                sqlStr2 = sqlStr2 & ",ibun  = " & 9999
                sqlStr2 = sqlStr2 & ",opt1  = " & 0
                sqlStr2 = sqlStr2 & ",opt2  = " & 0
                sqlStr2 = sqlStr2 & ",opt3  = " & 0
                sqlStr2 = sqlStr2 & ",chmis = " & sqlYear - 1

            Case 5 To 8
                sqlStr2 = sqlStr2 & " klgetu = " & 9999
                sqlStr2 = sqlStr2 & ",klnen  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",klhen  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",kljis  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",kljit  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",klbet1 = " & 9999
                sqlStr2 = sqlStr2 & ",klbet2 = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chtuika = " & 2009
                sqlStr2 = sqlStr2 & ",chkiban = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chjigyo = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chhen = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",nofu  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",titan = " & 9999
                sqlStr2 = sqlStr2 & ",gyomu = " & 9999
                sqlStr2 = sqlStr2 & ",ibun  = " & 9999
                sqlStr2 = sqlStr2 & ",opt1  = " & 0
                sqlStr2 = sqlStr2 & ",opt2  = " & 0
                sqlStr2 = sqlStr2 & ",opt3  = " & 0
                sqlStr2 = sqlStr2 & ",chmis = " & sqlYear - 1

            ' In months 9 to 11 some columns take Y and others Y-1. klnen takes Y only when
            ' sqlYear is 2022.
            Case 9 To 11
                sqlStr2 = sqlStr2 & " klgetu = " & 9999
                If sqlYear = 2022 Then
                    sqlStr2 = sqlStr2 & ",klnen  = " & sqlYear
                Else
                    sqlStr2 = sqlStr2 & ",klnen  = " & sqlYear - 1
                End If

                sqlStr2 = sqlStr2 & ",klhen  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",kljis  = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",kljit  = " & sqlYear
                sqlStr2 = sqlStr2 & ",klbet1 = " & 9999
                sqlStr2 = sqlStr2 & ",klbet2 = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chtuika = " & 2009
                sqlStr2 = sqlStr2 & ",chkiban = " & sqlYear
                sqlStr2 = sqlStr2 & ",chjigyo = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",chhen = " & sqlYear - 1
                sqlStr2 = sqlStr2 & ",nofu  = " & sqlYear
                sqlStr2 = sqlStr2 & ",titan = " & 9999
                sqlStr2 = sqlStr2 & ",gyomu = " & 9999
                sqlStr2 = sqlStr2 & ",ibun  = " & 9999
                sqlStr2 = sqlStr2 & ",opt1  = " & 0
                sqlStr2 = sqlStr2 & ",opt2  = " & 0
                sqlStr2 = sqlStr2 & ",opt3  = " & 0
                sqlStr2 = sqlStr2 & ",chmis = " & sqlYear

        End Select

        sqlStr2 = sqlStr2 & " where recseq = 1;"

        sqlConnection = Nothing
        sqlCom = Nothing

        strConnect = "DSN=" & "klkyo" & ";" &
                         "UID=" & "kokuho" & ";" &
                         "PWD=" & Dbpass & ";"
        Msg_write(" 保険者設定開始")
        Try
            sqlConnection = New Odbc.OdbcConnection(strConnect)
            sqlConnection.Open()
            sqlCom = sqlConnection.CreateCommand
            ' Only the presence of a matching row matters. The reader is closed before
            ' ExecuteNonQuery reuses the same command.
            sqlCom.CommandText = "SELECT ID FROM KLUSER Where ID = 'kh" & txtHno.Text & "';"
            sqlDataReader = sqlCom.ExecuteReader
            'データ１件の取得
            If sqlDataReader.HasRows Then
                sqlCom.CommandText = sqlStr2
            Else
                ' For a new insurer, one command runs three statements: the INSERT, a copy in
                ' which every "kh123" becomes "kh1232" (id and pass both), and the UPDATE. Both
                ' inserted rows share tcd and hcd, so Chitan_Chg and Kiso_Chg update both.
                sqlCom.CommandText = sqlStr & sqlStr.Replace("kh" & txtHno.Text, "kh" & txtHno.Text & "2") & sqlStr2
            End If

            sqlDataReader.Close()
            sqlCom.ExecuteNonQuery()

            ' The result is set through the function name. On any exception it stays False, and
            ' the Finally closes and disposes the connection and command either way.
            Hokensya_Set = True
            Msg_write(" 保険者設定終了")
        Catch odbcex As Odbc.OdbcException
            Dim wkstr As String = ""
            For I As Integer = 0 To odbcex.Errors.Count - 1
                wkstr = wkstr & odbcex.Errors(I).Message & " "
            Next
            Msg_write(" 保険者設定 に失敗しました。  " & wkstr)
        Catch ex As Exception
            Msg_write(" 保険者設定 に失敗しました。  " & ex.Message)
        Finally
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
            End If
            If Not sqlCom Is Nothing Then
                sqlCom.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the prefecture name from the kl-number database and inserts a row into its insurer
    ''' master. btnExec_Click treats a failure here as non-fatal.
    ''' </summary>
    Private Function Hokensya_Add() As Boolean
        Hokensya_Add = False
        Dim wkens As Boolean = False
        Dim sqlStr As String = ""
        Dim sqlStr2 As String = ""
        Dim tnm As String = ""
        Dim sqlCom As Odbc.OdbcCommand = Nothing
        Dim sqlConnection As Odbc.OdbcConnection = Nothing
        Dim sqlDataReader As Odbc.OdbcDataReader = Nothing

        ' txtTno goes into the SQL as typed, so it must be numeric, which btnExec_Click checks.
        sqlStr2 = "SELECT tnm FROM 都道府県ﾏｽﾀ WHERE tcd = " & txtTno.Text & ";"

        Dim strConnect = "DSN=" & "kl" & txtHno.Text & ";" &
                        "UID=" & "kokuho" & ";" &
                        "PWD=" & Dbpass & ";"
        Msg_write(" 保険者マスタ作成開始")
        Try
            sqlConnection = New Odbc.OdbcConnection(strConnect)
            sqlConnection.Open()
            Dim selCom As New Odbc.OdbcCommand(sqlStr2, sqlConnection, Nothing)
            sqlDataReader = selCom.ExecuteReader()
            ' With no matching prefecture row, tnm stays empty and the insert still runs.
            If sqlDataReader.HasRows Then
                sqlDataReader.Read()
                tnm = sqlDataReader.Item("tnm")
            End If
            sqlDataReader.Close()
            selCom.Dispose()

            sqlStr = "INSERT INTO 保険者マスタ ("
            sqlStr = sqlStr & "tcd, hcd, hcd8, parentcd, div, divx, tnm, hnm, zip, add1, add2, sel, sel2, zkm, oldkbn, oldhcd, newhcd, koukbn"
            sqlStr = sqlStr & ") VALUES("
            ' tcd and hcd go in as raw text, so "005" appears as 005, a numeric literal. Both
            ' names have their single quotes doubled.
            sqlStr = sqlStr & txtTno.Text & "," & txtHno.Text & ",null,null,1,1,'" & tnm.Replace("'", "''") & "','" & txtHnm.Text.Replace("'", "''") & "',null,null,null,1,1,0,0,null,null,0)"
            sqlStr = sqlStr & ";"

            sqlCom = sqlConnection.CreateCommand
            sqlCom.CommandText = sqlStr
            sqlCom.ExecuteNonQuery()

            Hokensya_Add = True
            Msg_write(" 保険者マスタ作成終了")
        Catch odbcex As Odbc.OdbcException
            Dim wkstr As String = ""
            For I As Integer = 0 To odbcex.Errors.Count - 1
                wkstr = wkstr & odbcex.Errors(I).Message & " "
            Next
            Msg_write(" 保険者マスタ作成 に失敗しました。  " & wkstr)
        Catch ex As Exception
            Msg_write(" 保険者マスタ作成 に失敗しました。  " & ex.Message)
        Finally
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
            End If
            If Not sqlCom Is Nothing Then
                sqlCom.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sets titan to the INI chitan value on every KLUSER row in klkyo with the entered tcd and
    ''' hcd, which includes both rows from Hokensya_Set. Returns True only when the update ran.
    ''' </summary>
    Private Function Chitan_Chg() As Boolean
        Chitan_Chg = False
        Dim wkens As Boolean = False
        Dim sqlStr As String = ""
        sqlStr = "UPDATE KLUSER Set"
        sqlStr = sqlStr & " titan = '" & Chitan & "'"
        ' Val keeps the comparison numeric, so "005" matches hcd 5.
        sqlStr = sqlStr & " WHERE TCD = " & Val(txtTno.Text)
        sqlStr = sqlStr & " AND HCD = " & Val(txtHno.Text)
        sqlStr = sqlStr & ";"

        Dim sqlConnection As Odbc.OdbcConnection = Nothing
        Dim sqlCom As Odbc.OdbcCommand = Nothing
        Dim strConnect As String = "DSN=" & "klkyo" & ";" &
                        "UID=" & "kokuho" & ";" &
                        "PWD=" & Dbpass & ";"
        Msg_write(" 地単区分変更開始")

        Try
            sqlConnection = New Odbc.OdbcConnection(strConnect)
            sqlConnection.Open()
            sqlCom = sqlConnection.CreateCommand
            sqlCom.CommandText = sqlStr
            sqlCom.ExecuteNonQuery()
            Chitan_Chg = True
            Msg_write(" 地単区分変更終了")
        Catch odbcex As Odbc.OdbcException
            Dim wkstr As String = ""
            For I As Integer = 0 To odbcex.Errors.Count - 1
                wkstr = wkstr & odbcex.Errors(I).Message & " "
            Next
            Msg_write(" 地単区分変更 に失敗しました。  " & wkstr)
        Catch ex As Exception
            Msg_write(" 地単区分変更 に失敗しました。  " & ex.Message)
        Finally
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
            End If
            If Not sqlCom Is Nothing Then
                sqlCom.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as Chitan_Chg, but sets klgetu to '2' on the matching KLUSER rows.
    ''' </summary>
    Private Function Kiso_Chg() As Boolean
        Kiso_Chg = False
        Dim wkens As Boolean = False
        Dim sqlStr As String = ""
        sqlStr = "UPDATE KLUSER Set"
        sqlStr = sqlStr & " klgetu = '2'"
        sqlStr = sqlStr & " WHERE TCD = " & Val(txtTno.Text)
        sqlStr = sqlStr & " AND HCD = " & Val(txtHno.Text)
        sqlStr = sqlStr & ";"

        Dim sqlConnection As Odbc.OdbcConnection = Nothing
        Dim sqlCom As Odbc.OdbcCommand = Nothing
        Dim strConnect As String = "DSN=" & "klkyo" & ";" &
                        "UID=" & "kokuho" & ";" &
                        "PWD=" & Dbpass & ";"
        Msg_write(" 月報基礎有効開始")

        Try
            sqlConnection = New Odbc.OdbcConnection(strConnect)
            sqlConnection.Open()
            sqlCom = sqlConnection.CreateCommand
            sqlCom.CommandText = sqlStr
            sqlCom.ExecuteNonQuery()
            Kiso_Chg = True
            Msg_write(" 月報基礎有効終了")
        Catch odbcex As Odbc.OdbcException
            Dim wkstr As String = ""
            For I As Integer = 0 To odbcex.Errors.Count - 1
                wkstr = wkstr & odbcex.Errors(I).Message & " "
            Next
            Msg_write(" 月報基礎有効 に失敗しました。  " & wkstr)
        Catch ex As Exception
            Msg_write(" 月報基礎有効 に失敗しました。  " & ex.Message)
        Finally
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
            End If
            If Not sqlCom Is Nothing Then
                sqlCom.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Clears work folders under KLWORK of the program path. Each failure is logged and the
    ''' remaining folders are still processed. The result is False if any deletion failed.
    ''' </summary>
    Private Function TmpFileDel() As Boolean
        TmpFileDel = True
        Dim wkstr As String = lbPgpath.Text & "\KLWORK\"

        Msg_write(" 一時ファイル削除開始")
        ' COMPLETED and UPLOAD are cleared for every number except "000".
        If txtHno.Text <> "000" Then
            Msg_write(wkstr & "COMPLETED フォルダ内削除")
            If Not DeleteAll(wkstr & "COMPLETED", 0) Then
                Msg_write(wkstr & "COMPLETED フォルダ内のファイル削除に失敗しました。")
                TmpFileDel = False
            End If
            Msg_write(wkstr & "UPLOAD フォルダ内削除")
            If Not DeleteAll(wkstr & "UPLOAD", 0) Then
                Msg_write(wkstr & "UPLOAD フォルダ内のファイル削除に失敗しました。")
                TmpFileDel = False
            End If
        End If

        Msg_write(wkstr & "LOG フォルダ内削除")
        ' LOG is cleared with DeleteAll's second argument set to -12, while the other folders pass
        ' 0.
        If Not DeleteAll(wkstr & "LOG", -12) Then
            Msg_write(wkstr & "LOG フォルダ内のファイル削除に失敗しました。")
            TmpFileDel = False
        End If
        Msg_write(wkstr & "WORK フォルダ内削除")
        '-- WORKフォルダのファイルは全削除
        If Not DeleteAll(wkstr & "WORK", 0) Then
            Msg_write(wkstr & "WORK フォルダ内のファイル削除に失敗しました。")
            TmpFileDel = False
        End If

        ' Clears any Errmsg left by a failed deletion, so it is not appended to the closing
        ' message.
        Errmsg = ""

        Msg_write(" 一時ファイル削除終了")

        Return TmpFileDel
    End Function
    ''' <summary>
    ''' The setup log in TmpPath is deleted on exit only when no step set Errflg, so after a failure
    ''' it stays for inspection.
    ''' </summary>
    Private Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnEnd.Click
        If Errflg = False Then
            Call DeleteFile(TmpPath & "KWSETUP.log")
        End If
        '-- 画面を終了する。
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows admin status and free space, loads the INI, and sets the step check boxes and drive
    ''' choices from it. Stops with btnExec disabled when the INI is absent.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim wkadmin As Boolean = False
        If IsAdministrator() Then
            wkadmin = True
        End If
        '-- ログインユーザ名
        lbTmpPath.Text = TmpPath
        If wkadmin Then
            lbUserName.Text = UserName & "（管理者）"
            lbUserName.ForeColor = Color.White
        Else
            lbUserName.Text = UserName & "（一般ユーザー）"
            lbUserName.ForeColor = Color.Red
        End If
        '--インストール
        lsMesss.Items.Clear()

        If Init_set() = False Then
            MessageBox.Show(
                "設定ファイルが存在しません。",
                "インストール",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
            btnExec.Enabled = False
            Exit Sub
        End If

        ' Free space is shown in MB. For example, 52,428,800,000 bytes / 1,048,576 gives "50,000
        ' MB". A value of zero or less leaves the label blank.
        Dim wkDF As Long = DrvSpace("D")
        If wkDF > 0 Then
            lbDFree.Text = "Dドライブ:" & Format(wkDF / (1024 * 1024), "###,##0") & " MB"
        Else
            lbDFree.Text = ""
        End If
        Dim wkCF As Long = DrvSpace("C")
        If wkCF > 0 Then
            lbCFree.Text = "Cドライブ:" & Format(wkCF / (1024 * 1024), "###,##0") & " MB"
        Else
            lbCFree.Text = ""
        End If

        ' The IIS configuration step can be chosen only when a pg zip or a delete list is
        ' configured. An appconfig or sitelist value alone does not enable it.
        If Pg = "" And DelList = "" Then
            CheckBox9.Checked = False
            CheckBox9.Enabled = False
        Else
            CheckBox9.Checked = True
        End If
        If DbCount = 0 Then
            CheckBox10.Checked = False
            CheckBox10.Enabled = False
        Else
            CheckBox10.Checked = True
        End If

        ' Mode 0 selects the IIS and PostgreSQL install steps and the Kiso_Chg step. Any other
        ' mode disables both install steps.
        If Mode = 0 Then
            CheckBox1.Checked = True
            CheckBox2.Enabled = False
            CheckBox7.Checked = True
            CheckBox7.Enabled = True
            CheckBox8.Checked = True
            CheckBox8.Enabled = True
            CheckBox12.Checked = True
        Else
            CheckBox1.Enabled = False
            CheckBox2.Checked = True
            CheckBox7.Checked = False
            CheckBox7.Enabled = False
            CheckBox8.Checked = False
            CheckBox8.Enabled = False
        End If
        ' D wins when both drives have the folder, because it is checked second. A Dbdrive or
        ' Pgdrive other than "C", empty included, selects D below.
        If Mode = 1 Then
            If DirectoryExists("C:\PostgreSQL") Then Dbdrive = "C"
            If DirectoryExists("D:\PostgreSQL") Then Dbdrive = "D"
            If DirectoryExists("C:\KLWEB") Then Pgdrive = "C"
            If DirectoryExists("D:\KLWEB") Then Pgdrive = "D"
        End If
        If Dbdrive = "C" Then
            CheckBox3.Checked = True
        Else
            CheckBox4.Checked = True
        End If
        If Pgdrive = "C" Then
            CheckBox5.Checked = True
        Else
            CheckBox6.Checked = True
        End If
        ' A blank D label, meaning no free space could be read, forces both paths to C and
        ' disables the D choices.
        If lbDFree.Text = "" Then
            CheckBox3.Checked = True : CheckBox4.Enabled = False
            CheckBox5.Checked = True : CheckBox6.Enabled = False
        End If
        ' Runs last, after the drive check box handlers have filled lbPgpath, so the saved result
        ' file is read from the chosen program path.
        Call Result_set()
    End Sub

    ''' <summary>
    ''' Forcing the box back to checked means the user cannot clear it. The mode is effectively
    ''' fixed by the INI.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        CheckBox1.Checked = True
    End Sub
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        CheckBox2.Checked = True
    End Sub
    ''' <summary>
    ''' Each handler of the pair sets the other box, which raises its handler. This stops because
    ''' setting Checked to its current value raises no event. Checking box 4 clears box 3, whose
    ''' handler re-checks box 4 with no change and sets the same D path.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked Then
            CheckBox4.Checked = False
            lbDbpath.Text = "C:\" & InstPath
        Else
            CheckBox4.Checked = True
            lbDbpath.Text = "D:\" & InstPath
        End If
    End Sub
    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked Then
            CheckBox3.Checked = False
            lbDbpath.Text = "D:\" & InstPath
        Else
            CheckBox3.Checked = True
            lbDbpath.Text = "C:\" & InstPath
        End If
    End Sub
    ''' <summary>
    ''' Same pairing as CheckBoxes 3 and 4, for the program path "C:\KLWEB" or "D:\KLWEB".
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked Then
            CheckBox6.Checked = False
            lbPgpath.Text = "C:\KLWEB"
        Else
            CheckBox6.Checked = True
            lbPgpath.Text = "D:\KLWEB"
        End If
    End Sub
    Private Sub CheckBox6_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox6.CheckedChanged
        If CheckBox6.Checked Then
            CheckBox5.Checked = False
            lbPgpath.Text = "D:\KLWEB"
        Else
            CheckBox5.Checked = True
            lbPgpath.Text = "C:\KLWEB"
        End If
    End Sub
    ''' <summary>
    ''' Checks the inputs, then runs the checked steps in order. A fatal failure sets Errflg and
    ''' re-enables btnExec for another try. After a full run the button stays disabled.
    ''' </summary>
    Private Sub btnExec_Click(sender As Object, e As EventArgs) Handles btnExec.Click
        If CheckBox1.Checked Then Mode = 0 Else Mode = 1
        If txtTno.Text = "" Then
            MessageBox.Show(
                "都道府県番号を入力してください。",
                "インストール",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTno.Focus()
            Return
        End If
        If IsNumeric(txtTno.Text) = False Then
            MessageBox.Show(
            "正しい都道府県番号を入力してください。",
            "インストール",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTno.Focus()
            Return
        End If
        If txtHno.Text = "" Then
            MessageBox.Show(
                "保険者番号を入力してください。",
                "インストール",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtHno.Focus()
            Return
        End If
        If IsNumeric(txtHno.Text) = False Then
            MessageBox.Show(
            "正しい保険者番号を入力してください。",
            "インストール",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtHno.Focus()
            Return
        End If
        ' Numbers above 399 are refused, which keeps the text range tests in Hokensya_Set within
        ' their three blocks.
        If Val(txtHno.Text) > 399 Then
            MessageBox.Show(
            "正しい保険者番号を入力してください。",
            "インストール",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtHno.Focus()
            Return
        End If
        ' Hokensya_Set and TmpFileDel compare txtHno as text against three-character values, so
        ' they depend on the number being padded here.
        If txtHno.Text.Length < 3 Then
            txtHno.Text = cmRight("000" & txtHno.Text, 3)
            txtHno.Refresh()
        End If
        If txtHnm.Text = "" Then
            MessageBox.Show(
                "保険者名を入力してください。",
                "インストール",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtHnm.Focus()
            Return
        End If
        ' The name limit of 20 is measured with LenB, not with the character count.
        If LenB(txtHnm.Text) > 20 Then
            MessageBox.Show(
                "保険者名は２０バイトまでです。",
                "インストール",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtHnm.Focus()
            Return
        End If
        ' In mode 1 both install paths must already exist.
        If Mode = 1 Then
            If DirectoryExists(lbDbpath.Text) = False Then
                MessageBox.Show(
                    "DBインストール先が存在しません。",
                    "インストール",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                CheckBox3.Focus()
                Return
            End If
            If DirectoryExists(lbPgpath.Text) = False Then
                MessageBox.Show(
                    "PGインストール先が存在しません。",
                    "インストール",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                CheckBox5.Focus()
                Return
            End If
        End If

        ' Disabling the button stops a second run from starting while steps are still running.
        btnExec.Enabled = False
        Errmsg = ""
        Msg_write("インストール開始")
        ' Step order matters: PostgreSQL is installed before restores, data sources are registered
        ' before the ODBC steps, and the KLUSER rows exist before Kl_Mente and Kiso_Chg update
        ' them.
        If CheckBox7.Checked = True Then
            If IIS_Setup() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If
        End If
        If CheckBox8.Checked = True Then
            If Postgres_Setup() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If
            ' A failed backup copy sets Errflg but does not stop the run.
            If Backup_Tool() = False Then
                Errflg = True
            End If
        End If
        If CheckBox9.Checked = True Then
            If IIS_Configure() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If
        End If
        ' Database creation and data source registration share one check box and always run
        ' together.
        If CheckBox10.Checked = True Then
            If Db_Create() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If
            If ODBC_Create() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If

            ' The starter rows are written only in mode 0.
            If Mode = 0 Then
                If Hokensya_Set() = False Then
                    Errflg = True
                    btnExec.Enabled = True
                    Exit Sub
                End If
                ' This failure is non-fatal. The run continues, and Errmsg is cleared so the next
                ' message does not carry it.
                If Hokensya_Add() = False Then
                    Errflg = True
                    btnExec.Enabled = True
                    Errmsg = ""
                End If
            End If
        End If
        ' Also runs Chitan_Chg when chitan is above zero. That updates the rows Hokensya_Set
        ' inserted.
        If CheckBox11.Checked = True Then
            If Kl_Mente() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If
        End If
        If CheckBox12.Checked = True Then
            If Kiso_Chg() = False Then
                Errflg = True
                btnExec.Enabled = True
                Exit Sub
            End If
        End If
        ' Mode 1 also clears the KLWORK work folders and, when a backup folder ships with the
        ' setup, copies the backup tool again.
        If Mode = 1 Then
            If TmpFileDel() = False Then
                Errflg = True
            End If
            If DirectoryExists(ExPath & "setup\backup") Then
                If Backup_Tool() = False Then
                    Errflg = True
                End If
            End If
        End If
        ' Runs even after non-fatal failures, but saves only when no result file exists yet.
        If Result_put() Then
            Msg_write("都道府県番号、保険者番号、保険者名を保存しました。")
        End If
        Msg_write("インストール終了")
    End Sub

    ''' <summary>
    ''' Runs the PostgreSQL uninstaller from the selected database path and only logs a failure.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        '-- postgresqlをアンインストールする。
        Msg_write("PostgreSQL アンインストール開始")
        If RunAs(lbDbpath.Text & "\uninstall-postgresql.exe", "") > 0 Then
            Msg_write("PostgreSQL アンインストールに失敗しました。")
        End If

    End Sub

    ''' <summary>
    ''' Lets through digits and backspace only. Pasted text raises no KeyPress, so btnExec_Click
    ''' still checks IsNumeric.
    ''' </summary>
    Private Sub txtTno_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTno.KeyPress
        If e.KeyChar < "0"c OrElse "9"c < e.KeyChar Then
            '0～9以外の時は、イベントをキャンセルする
            If e.KeyChar <> ControlChars.Back Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub txtHno_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtHno.KeyPress
        If e.KeyChar < "0"c OrElse "9"c < e.KeyChar Then
            '0～9以外の時は、イベントをキャンセルする
            If e.KeyChar <> ControlChars.Back Then
                e.Handled = True
            End If
        End If
    End Sub
End Class
