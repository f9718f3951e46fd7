''' <summary>Start, input checks, drive choice and the progress log (Form1 as Main opens it).</summary>
Public Class StartTests
    ''' <summary>
    ''' Reset runs first, so each test sees the shipped settings and an empty log.
    ''' </summary>
    Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub Start_ShowsUserTempPathTitleAndTheIniSteps()
        Using form = Open()
            Assert.Equal(SystemInformation.UserName & "（管理者）", form.lbUserName.Text)
            Assert.Equal(Path.GetTempPath(), form.lbTmpPath.Text)
            Assert.Equal("KWSETUP 1.0.0", form.Text)
            Assert.True(form.CheckBox1.Checked)
            Assert.False(form.CheckBox2.Checked)
            ' With the shipped ini, all six step boxes start checked and enabled. The box text
            ' names a failing box in the assertion message.
            For Each box In {form.CheckBox7, form.CheckBox8, form.CheckBox9, form.CheckBox10, form.CheckBox11, form.CheckBox12}
                Assert.True(box.Checked And box.Enabled, box.Text)
            Next
            Assert.True(form.btnExec.Enabled)
            Assert.Empty(Shown)
            ' Drive C is the root here; this machine has no drive D, so both targets stay on C.
            Dim free = CInt(Sh("df -m --output=avail / | tail -1"))
            Assert.Matches("^Cドライブ:[0-9,]+ MB$", form.lbCFree.Text)
            ' Splitting "Cドライブ:12,345 MB" on ':' and ' ' gives the figure at index 1, which reads
            ' as 12345 once the comma is removed.
            Assert.InRange(CInt(form.lbCFree.Text.Split(":"c, " "c)(1).Replace(",", "")), free - 100, free + 100)
            Assert.Equal("", form.lbDFree.Text)
            Assert.False(form.CheckBox4.Enabled Or form.CheckBox6.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Start_MaintenanceModeAndMissingEntriesDisableTheirSteps()
        ' Mode 1 unchecks and disables CheckBox1 and checks CheckBox2. With the four INSTALL
        ' entries emptied, boxes 7 to 11 end up unchecked and disabled.
        SetIni("SETUP", "mode", "1")
        For Each key In {"db1", "pg", "dellist", "exe"}
            SetIni("INSTALL", key, "")
        Next
        Using form = Open()
            Assert.False(form.CheckBox1.Checked Or form.CheckBox1.Enabled)
            Assert.True(form.CheckBox2.Checked)
            For Each box In {form.CheckBox7, form.CheckBox8, form.CheckBox9, form.CheckBox10, form.CheckBox11}
                Assert.False(box.Checked Or box.Enabled, box.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithoutIniShowsMessageAndDisablesStart()
        File.Delete(Ini)
        Using form = Open()
            Assert.Equal({"設定ファイルが存在しません。"}, Shown)
            Assert.False(form.btnExec.Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData("", "5", "保険", "都道府県番号を入力してください。")>
    <InlineData("1a", "5", "保険", "正しい都道府県番号を入力してください。")>
    <InlineData("13", "", "保険", "保険者番号を入力してください。")>
    <InlineData("13", "x", "保険", "正しい保険者番号を入力してください。")>
    <InlineData("13", "400", "保険", "正しい保険者番号を入力してください。")>
    <InlineData("13", "5", "", "保険者名を入力してください。")>
    <InlineData("13", "5", "ＡＢＣＤＥＦＧＨＩＪＫ", "保険者名は２０バイトまでです。")>
    Public Sub Start_RejectsBadInputWithItsMessageAndRunsNothing(tno As String, hno As String, hnm As String, message As String)
        ' Each row breaks one field. Eleven full-width letters take 22 bytes in a
        ' two-byte-per-character encoding, which is over the 20-byte limit.
        Using form = Open()
            Prepare(form, tno, hno, hnm, form.CheckBox8)
            ' Rejected input adds no list line, and exactly one dialog text is recorded.
            Assert.Empty(Start(form))
            Assert.Equal({message}, Shown)
        End Using
    End Sub

    <Fact>
    Public Sub Start_PadsTheInsurerNumberAndTakesOnlyDigitsAndBackspace()
        Using form = Open()
            ' No step is checked, yet the run still ends with インストール終了 and leaves the number
            ' padded to three digits.
            Prepare(form, "13", "5", "保険")
            Assert.Equal("インストール終了", Start(form).Last())
            Assert.Equal("005", form.txtHno.Text)
            For Each box In {form.txtTno, form.txtHno}
                ' Of '7', 'a', '-' and backspace, only the digit and backspace get through, in
                ' both boxes.
                Assert.Equal({True, False, False, True}, ("7a-" & ControlChars.Back).Select(Function(key) Takes(box, key)))
            Next
        End Using
    End Sub

    ''' <summary>Delivers a key to the box as typing does; True when the box takes it.</summary>
    Private Shared Function Takes(box As TextBox, key As Char) As Boolean
        ' OnKeyPress is protected, so it is invoked by reflection to raise the box's KeyPress
        ' handlers. A handler refuses a key by setting Handled.
        Dim e As New KeyPressEventArgs(key)
        GetType(TextBox).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {e})
        Return Not e.Handled
    End Function

    <Fact>
    Public Sub DriveChoice_KeepsOneBoxOfEachPairAndItsPath()
        Using form = Open()
            ' Each pair keeps exactly one box checked: checking one unchecks its partner, and
            ' unchecking one checks its partner. lbDbpath follows boxes 3/4 and lbPgpath follows
            ' boxes 5/6.
            form.CheckBox4.Checked = True
            Assert.False(form.CheckBox3.Checked)
            Assert.Equal("D:\PostgreSQL\9.6", form.lbDbpath.Text)
            form.CheckBox4.Checked = False
            Assert.True(form.CheckBox3.Checked)
            Assert.Equal("C:\PostgreSQL\9.6", form.lbDbpath.Text)
            form.CheckBox5.Checked = False
            Assert.True(form.CheckBox6.Checked)
            Assert.Equal("D:\KLWEB", form.lbPgpath.Text)
            form.CheckBox6.Checked = False
            Assert.True(form.CheckBox5.Checked)
            Assert.Equal("C:\KLWEB", form.lbPgpath.Text)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ProgressLog_KeepsEveryLineAndEndDeletesItOnlyWithoutFailure(fail As Boolean)
        ' The maintenance program fails for an insurer that has no database. Without chitan the
        ' run opens no data source: one looked up before DB作成 made it stays unknown to this process.
        SetIni("INSTALL", "chitan", "0")
        Using form = Open()
            ' The failing case runs only DBメンテナンス for 398. The passing case checks no step at all.
            If fail Then Prepare(form, "13", "398", "保険", form.CheckBox11) Else Prepare(form, "13", "5", "保険")
            Start(form)
            ' The log file holds every list line, time included, each ended by a line feed.
            Assert.Equal(String.Concat(form.lsMesss.Items.Cast(Of String)().Select(Function(l) l & vbLf)), File.ReadAllText(LogFile))
            form.btnEnd.PerformClick()
            Assert.False(form.Visible)
        End Using
        ' Closing with 終了 hides the form. The log survives only when a step failed.
        Assert.Equal(fail, File.Exists(LogFile))
    End Sub
End Class
