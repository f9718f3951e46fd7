Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens KWSETUP's Form1 in this process, joined as Sub Main joins it, and reads what its steps
''' leave on this machine, where drive C: is the root.
''' </summary>
Module Host
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Ini As String = Dir & "kwsetup.ini"
    Public ReadOnly LogFile As String = Path.GetTempPath() & "KWSETUP.log"
    Public Const Calls As String = "/Windows/calls.log"
    ''' <summary>The texts of the message boxes closed since Reset.</summary>
    Public ReadOnly Shown As New List(Of String)

    ''' <summary>Puts back the shipped settings and clears the log and the stand-ins' record.</summary>
    Public Sub Reset()
        If Not File.Exists(Ini & ".orig") Then File.Copy(Ini, Ini & ".orig")
        File.Copy(Ini & ".orig", Ini, True)
        File.Delete(LogFile)
        File.Delete(Calls)
        Shown.Clear()
    End Sub

    Public Sub SetIni(section As String, key As String, value As String)
        Inifile_Write(Ini, section, key, value)
    End Sub

    ''' <summary>Opens the form as Main does; message boxes are closed and their texts kept.</summary>
    Public Function Open() As Form1
        ExPath = AppDomain.CurrentDomain.BaseDirectory
        TmpPath = Path.GetTempPath()
        UserName = SystemInformation.UserName
        ' A new process starts with these as their initializers leave them.
        Errflg = False
        appConfig = "" : SiteList = "" : DelList = ""
        Dim form As New Form1
        WithDialogs(Sub() form.Show())
        Return form
    End Function

    ''' <summary>Fills the insurer fields and checks only the given step boxes.</summary>
    Public Sub Prepare(form As Form1, tno As String, hno As String, hnm As String, ParamArray steps As CheckBox())
        form.txtTno.Text = tno
        form.txtHno.Text = hno
        form.txtHnm.Text = hnm
        For Each box In {form.CheckBox7, form.CheckBox8, form.CheckBox9, form.CheckBox10, form.CheckBox11, form.CheckBox12}
            box.Checked = steps.Contains(box)
        Next
    End Sub

    ''' <summary>Presses 開始 and returns the lines it added to the list, without their time.</summary>
    Public Function Start(form As Form1) As List(Of String)
        Dim before = form.lsMesss.Items.Count
        WithDialogs(Sub() form.btnExec.PerformClick())
        Return form.lsMesss.Items.Cast(Of String)().Skip(before).Select(Function(l) l.Substring(20)).ToList()
    End Function

    Private Sub WithDialogs(action As Action)
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is Form1).ToList()
                    Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Shown.Add(CStr(text?.GetValue(dialog)))
                    dialog.Close()
                Next
            End Sub
        closer.Start()
        Try
            action()
            Application.DoEvents()
        Finally
            closer.Dispose()
        End Try
    End Sub

    ''' <summary>Runs bash commands; returns what they printed, trimmed.</summary>
    Public Function Sh(commands As String) As String
        Dim info As New ProcessStartInfo("/bin/bash") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            p.StandardInput.Write(commands & vbLf)
            p.StandardInput.Close()
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>A query as postgres on the installed server; the rows one a line, columns joined by |.</summary>
    Public Function Sql(database As String, query As String) As String
        Return Sh("PGPASSWORD=YOUR_DB_PASSWORD psql -h localhost -U postgres -d " & database & " -tA 2>&1 <<'EOF'" & vbLf & query & vbLf & "EOF")
    End Function

    ''' <summary>Runs DBインストール from the form when no server answers on localhost:5432.</summary>
    Public Sub EnsurePostgres()
        If Sh("pg_isready -q -h localhost -p 5432; echo $?") = "0" Then Return
        RemovePostgres()
        Using form = Open()
            Prepare(form, "13", "5", "テスト保険", form.CheckBox8)
            Assert.Contains("インストール終了", Start(form))
        End Using
    End Sub

    Public Sub RemovePostgres()
        Sh("[ -x /PostgreSQL/9.6/uninstall-postgresql.exe ] && /PostgreSQL/9.6/uninstall-postgresql.exe; rm -rf /PostgreSQL /Users")
    End Sub

    ''' <summary>Drops the databases that DB作成 makes, so that it can run again.</summary>
    Public Sub DropDatabases(ParamArray names As String())
        For Each name In names.Concat({"klbasekt", "klbasedt", "klkyo"})
            Sql("postgres", "DROP DATABASE IF EXISTS " & name)
        Next
    End Sub
End Module
