' Shared global state and helper routines for a setup program. Main records the executable folder,
' the temp folder and the user name, then runs Form1. The helpers read and write INI values
' through the kernel32 profile API, copy, move and delete files and folders, launch processes with
' or without elevation, wait while keeping the UI responsive, extract or create zip archives,
' append to a log, and slice strings by characters or by Shift_JIS bytes. Most helpers return a
' success flag or code and put the exception text into the shared Errmsg. Only RunAs clears Errmsg
' first, so callers that read it should clear it themselves before the call. Main must run before
' LogWrite, because the log path is built from TmpPath.
Imports KWSETUP.Form1
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO.Compression
Imports System.ComponentModel
Imports Microsoft.Win32

''' <summary>
''' A Module, so every Public member below is reachable from any form without qualification and
''' shares one copy of each variable.
''' </summary>
Module modCommon

    '変数 
    Public Db() As String 'FOXPRO資材ファイル

    ''' <summary>
    ''' The ANSI entry point is used. Inifile_Read passes a space-padded String as lpReturnedString
    ''' and reads the value out of it up to the first null character.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Public Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Long, ByVal bInheritHandle As Long, ByVal dwProcessId As Long) As Long
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long
    Public Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, ByVal lpExitCode As Long) As Long
    ''' <summary>
    ''' Standard Win32 values: the access right requested from OpenProcess, and the exit code
    ''' GetExitCodeProcess reports while the process is still running.
    ''' </summary>
    Public Const PROCESS_QUERY_INFORMATION As Long = &H400&
    Public Const STILL_ACTIVE As Long = &H103&

    ''' <summary>
    ''' Set once in Main. Both folder strings come from APIs that end them with a separator, so file
    ''' names can be appended directly.
    ''' </summary>
    Public ExPath As String = ""
    Public TmpPath As String = ""
    Public UserName As String = ""

    Public iniFile As String = "\kwsetup.ini"
    Public appConfig As String = ""

    Public SiteList As String = ""
    Public DelList As String = ""
    Public Chitan As String = "0"
    Public Mode As Byte = 0
    Public Dbdrive As String = ""   'FoxPro実データ(.dbf)が有るドライブ
    Public Dbpath As String = ""    'FoxPro実データ(.dbf)が有るパス(Dbdrive直下の場合は空文字)
    Public Dbpass As String = ""    'PostgreSQLのパスワード(kwsetup.iniのdbpass)
    Public Pgdrive As String = ""   'FoxPro実行パスがネットワークの場合のドライブ
    Public Pgpath As String = ""    'FoxPro現行パスがネットワークの場合のパス(Pgdrive直下の場合は空文字)
    Public DbCount As Integer = 0   'FoxPro資材(Db)の件数
    Public Pg As String = ""        'FoxPro実行パスがネットワークの場合のネットワークパス
    Public Ver As String = ""       'FoxPro実行パスのバージョン
    Public Exec As String = ""      'FoxProへのパス+実行Exe
    ''' <summary>
    ''' Errmsg holds the message of the most recent caught exception from the helpers below. Helpers
    ''' that swallow a failure without setting it leave the older text in place.
    ''' </summary>
    Public Errflg As Boolean = False
    Public Errmsg As String = ""

    '---------------------------------------------------------------------
    'メインの起動関数(Form Mainのスタートアップ オブジェクトに指定)
    '---------------------------------------------------------------------
    ''' <summary>
    ''' メインの起動関数(ログインフォームを別開発の場合に指定する)
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Public Sub Main()
        ' Runs on an STA thread, which WinForms needs and which the WScript.Shell COM object used
        ' in Process_Start expects.
        ExPath = AppDomain.CurrentDomain.BaseDirectory
        TmpPath = Path.GetTempPath()

        '*********************
        'ユーザー名を取得
        '*********************
        UserName = SystemInformation.UserName

        'フォーム実行
        Application.EnableVisualStyles()
        ' Must be called before any window is created, so it comes ahead of Application.Run.
        Application.SetCompatibleTextRenderingDefault(False)
        ' Blocks until Form1 closes; the program ends when this returns.
        Application.Run(New Form1)
    End Sub

    '-------------------------------------------------------------------
    '管理者権限
    '-------------------------------------------------------------------
    ''' <summary>
    ''' 実行時の管理者権限の確認
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsAdministrator() As Boolean
        'ドメイン ユーザーがローカル コンピューターの Administrators グループに属しているか調べ、
        'Administrators グループに属していれば True、そうでなければ False を返す
        'ただし、WindowsビスタやWindows7では、Administratorsグループに属している
        'ドメイン ユーザーでも、管理者として実行していない場合、
        'Administratorsグループに属していないと判断される
        ' セキュリティ ポリシーをWindowsPrincipalにセット
        System.AppDomain.CurrentDomain. _
            SetPrincipalPolicy(System.Security.Principal. _
                PrincipalPolicy.WindowsPrincipal)
        ' 現在のユーザーが、Administratorsグループに属するか調べる
        Dim wp As WindowsPrincipal = _
            CType(Thread.CurrentPrincipal,  _
                  WindowsPrincipal)
        ' The cast above succeeds only because the principal policy was switched to
        ' WindowsPrincipal first. Under the default policy, Thread.CurrentPrincipal is not a
        ' WindowsPrincipal.
        Return wp.IsInRole(WindowsBuiltInRole.Administrator)
    End Function


    '----------------------------------------------------------------------
    ' iniファイルの読込
    '----------------------------------------------------------------------
    ''' <summary>
    ''' iniファイルの項目を取得
    ''' </summary>
    ''' <param name="pFile"></param>
    ''' <param name="pApp"></param>
    ''' <param name="pKey"></param>
    ''' <returns></returns>
    ''' <remarks>ファイル名の絶対パスが必須でっせ</remarks>
    Public Function Inifile_Read(ByVal pFile As String, ByVal pApp As String, ByVal pKey As String) As String
        Dim str As String
        Dim result As Integer

        ' A 255-character buffer, so the API copies at most 254 characters of a value plus the
        ' terminating null; longer values come back truncated.
        str = Space(255)
        Inifile_Read = ""
        ' With an empty default, a missing section or key makes the API copy nothing and return 0.
        result = GetPrivateProfileString(pApp, pKey, "", str, str.Length, pFile)
        ' The return value is the number of characters copied, so an existing key with an empty
        ' value also gives 0 and the function returns "".
        If result Then
            ' Cuts at the first null. Example: for the value C:\work the API writes 7 characters
            ' and a null, InStr finds the null at position 8, and Left keeps 7 characters.
            Inifile_Read = Strings.Left(str, InStr(str, vbNullChar) - 1)
        End If
    End Function

    '----------------------------------------------------------------------
    ' iniファイルの書込
    '----------------------------------------------------------------------
    ''' <summary>
    ''' iniファイルの項目のセット
    ''' </summary>
    ''' <param name="pFile"></param>
    ''' <param name="pApp"></param>
    ''' <param name="pKey"></param>
    ''' <param name="pParam"></param>
    ''' <remarks></remarks>
    Public Function Inifile_Write(ByVal pFile As String, ByVal pApp As String, ByVal pKey As String, ByVal pParam As String) As Boolean
        Dim result As Long

        ' The API returns 0 when the write fails, and then this returns False. Errmsg is not set.
        result = WritePrivateProfileString(pApp, pKey, pParam, pFile)
        ' The Win32 call creates the file and section when they are absent, and replaces an
        ' existing value for the same key.
        Inifile_Write = (result <> 0)
    End Function

    '-------------------------------------------------------------------------
    'ファイルコピー
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' ファイルコピー
    ''' </summary>
    ''' <param name="pSourceFile"></param>
    ''' <param name="pDestFile"></param>
    ''' <param name="pOvrFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyFile(ByVal pSourceFile As String, ByVal pDestFile As String, ByVal pOvrFile As Boolean) As Boolean
        ' Starts as True; only a caught exception turns it to False.
        CopyFile = True

        Try
            'コピー先に同名のファイルが既にある場合、
            '読み取り専用属性を外しておかないと例外が発生することがあるので注意。
            If pOvrFile Then
                ' Only when overwriting: File.Copy refuses to replace a read-only destination. The
                ' And Not clears just that bit and leaves the other attributes as they were.
                If File.Exists(pDestFile) Then
                    Dim atr As FileAttributes = File.GetAttributes(pDestFile)
                    atr = atr And (Not FileAttributes.ReadOnly)
                    File.SetAttributes(pDestFile, atr)
                End If
            End If
            ' When pOvrFile is False and the destination exists, File.Copy throws, so the result
            ' is False and Errmsg holds the reason.
            File.Copy(pSourceFile, pDestFile, pOvrFile)
        Catch ex As Exception
            Errmsg = ex.Message
            CopyFile = False
        End Try

    End Function

    '-------------------------------------------------------------------------
    'ファイル移動
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' ファイル移動
    ''' </summary>
    ''' <param name="pSourceFile"></param>
    ''' <param name="pDestFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FileMove(ByVal pSourceFile As String, ByVal pDestFile As String) As Boolean
        FileMove = True

        Try
            'コピー先に同名のファイルが既にある場合、
            If Not File.Exists(pDestFile) Then      '上書き不可
                Try
                    File.Move(pSourceFile, pDestFile)
                Catch fe As Exception
                    FileMove = False
                End Try
            Else
                FileMove = False
            End If
        Catch ex As Exception
            Errmsg = ex.Message
            FileMove = False
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    '指定フォルダーの書類を全件削除する
    '----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Folder内の書類(ファイル)を削除する
    ''' </summary>
    ''' <param name="pFolder">削除するファイルのあるfolder</param>
    ''' <param name="pdelMM">更新日の判定に使う月数(0の場合は全件削除)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteAll(ByVal pFolder As String, Optional ByVal pdelMM As Integer = 0) As Boolean
        DeleteAll = True
        ' The cutoff is now plus pdelMM months, formatted as yyyyMMdd so that comparing the
        ' strings orders them like dates. With pdelMM = -3, files last written more than three
        ' months before today are deleted. A positive value pushes the cutoff into the future, so
        ' nearly every file qualifies.
        Dim chkDay As String = DateAdd(DateInterval.Month, pdelMM, Date.Now).ToString("yyyyMMdd")

        Try
            ' Only files directly in pFolder; subfolders and their contents are left alone.
            For Each delFile As String In Directory.GetFiles(pFolder)
                If pdelMM <> 0 Then
                    Dim fday As String = File.GetLastWriteTime(delFile).ToString("yyyyMMdd")
                    ' Strict less-than on whole days: a file written on the cutoff day is kept,
                    ' whatever its time of day.
                    If fday < chkDay Then
                        File.Delete(delFile)
                    End If
                Else
                    File.Delete(delFile)
                End If
            Next
        Catch ex As Exception
            ' The first failing delete ends the loop. Files already deleted stay deleted, and the
            ' remaining ones are not tried.
            Errmsg = ex.Message
            DeleteAll = False
        End Try
    End Function

    '-------------------------------------------------------------------------
    'ファイル削除
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' ファイルを削除
    ''' </summary>
    ''' <param name="pDelFile"></param>
    ''' <remarks></remarks>
    Public Function DeleteFile(ByVal pDelFile As String) As Boolean
        Dim delFlg As Boolean = True

        Try
            '削除
            Try
                ' File.Delete does not throw when the file does not exist, so a missing file
                ' counts as success.
                File.Delete(pDelFile)
            Catch fe As Exception
                ' Any delete failure is swallowed here without setting Errmsg.
                delFlg = False
            End Try
            Return delFlg
        Catch ex As Exception
            Errmsg = ex.Message
            delFlg = False
        End Try
        Return delFlg
    End Function

    '-------------------------------------------------------------------
    'ファイルの存在確認
    '-------------------------------------------------------------------
    ''' <summary>
    ''' ファイルの存在確認
    ''' </summary>
    ''' <param name="pCheckFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FileExists(ByVal pCheckFile As String) As Boolean
        FileExists = True

        Try
            ' File.Exists returns False instead of throwing for invalid or inaccessible paths, so
            ' the catch branch is a fallback.
            If File.Exists(pCheckFile) Then
                FileExists = True
            Else
                FileExists = False
            End If
        Catch ex As Exception
            Errmsg = ex.Message
            FileExists = False
        End Try

    End Function

    '-------------------------------------------------------------------
    'パス作成
    '-------------------------------------------------------------------
    ''' <summary>
    ''' パスの作成
    ''' </summary>
    ''' <param name="pCrtDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateDirectory(ByVal pCrtDir As String) As Boolean
        CreateDirectory = True

        Try
            ' Creates every missing parent folder as well. A folder that already exists is not an
            ' error, so the result is True.
            Directory.CreateDirectory(pCrtDir)
        Catch ex As Exception
            Errmsg = ex.Message
            CreateDirectory = False
        End Try

    End Function

    '-------------------------------------------------------------------
    'フォルダの存在確認
    '-------------------------------------------------------------------
    ''' <summary>
    ''' フォルダの存在確認
    ''' </summary>
    ''' <param name="pCheckDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DirectoryExists(ByVal pCheckDir As String) As Boolean
        DirectoryExists = True

        Try
            If Directory.Exists(pCheckDir) Then
                DirectoryExists = True
            Else
                DirectoryExists = False
            End If
        Catch ex As Exception
            Errmsg = ex.Message
            DirectoryExists = False
        End Try

    End Function

    '----------------------------------------------------------------------------------------
    '対象のディレクトリのファイルをすべて配列pFilesに格納する。
    '----------------------------------------------------------------------------------------
    ''' <summary>
    ''' 対象のディレクトリのファイルをすべて配列pFilesに格納する。
    ''' </summary>
    ''' <param name="pDir"></param>
    ''' <param name="pPattern"></param>
    ''' <param name="pFiles"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllFiles(ByVal pDir As String, ByVal pPattern As String, _
                                ByRef pFiles As ArrayList) As Boolean

        Try
            Dim strings() As String
            ' The pattern is matched in pDir only, without descending into subfolders.
            strings = Directory.GetFiles(pDir, pPattern)
            '配列にコピー
            pFiles.AddRange(strings)
            ' Counts the whole list, so pre-existing entries make the result True even when
            ' nothing matched.
            If pFiles.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Errmsg = ex.Message
            Return False
        End Try

    End Function

    '------------------------------------------------
    '対象のディレクトリ下のフォルダを全て取得する
    '------------------------------------------------
    ''' <summary>
    ''' 対象のディレクトリ下のフォルダを全て取得する
    ''' </summary>
    ''' <param name="pDir"></param>
    ''' <param name="pPattern"></param>
    ''' <param name="pDirs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllDirectories(ByVal pDir As String, ByVal pPattern As String, _
                                      ByRef pDirs As ArrayList) As Boolean

        Try
            Dim strings() As String
            strings = Directory.GetDirectories(pDir, pPattern, _
                          System.IO.SearchOption.TopDirectoryOnly)
            '配列にコピー
            pDirs = New ArrayList(strings)

            ' False for no matching folders as well as for an error; only Errmsg tells the two
            ' apart.
            If pDirs.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Errmsg = ex.Message
            Return False
        End Try

    End Function

    '---------------------------------------------------------
    ' フォルダーのコピー
    '---------------------------------------------------------
    ''' <summary>
    ''' フォルダをコピープロシージャ
    ''' </summary>
    ''' <param name="pSourceFolder"></param>
    ''' <param name="pDestFolder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyFolder(ByVal pSourceFolder As String, ByVal pDestFolder As String) As Boolean
        Dim bRet As Boolean = False

        Try
            'コピー先のフォルダが存在しない時は
            '新しく作成し、属性も合わせる
            If Not (Directory.Exists(pDestFolder)) Then
                ' A newly created destination takes the source folder's attributes. An existing
                ' destination keeps its own.
                Directory.CreateDirectory(pDestFolder)
                File.SetAttributes(pDestFolder, File.GetAttributes(pSourceFolder))
            End If

            'コピー先のフォルダ名(パス)の末尾に\がない時は付ける
            If (pDestFolder(pDestFolder.Length - 1) <> Path.DirectorySeparatorChar) Then
                pDestFolder = pDestFolder + Path.DirectorySeparatorChar
            End If

            'コピー元のフォルダにあるすべてのファイルをコピー
            Dim sFileCopy As String
            For Each sFileCopy In Directory.GetFiles(pSourceFolder)
                ' Existing files are overwritten. A read-only destination file makes File.Copy
                ' throw, which ends the whole copy.
                File.Copy(sFileCopy, pDestFolder + Path.GetFileName(sFileCopy), True)
            Next

            '再帰的にコピーする
            Dim sFolderCopy As String
            ' Depth first: each subfolder is copied completely, with its own subfolders, before
            ' the next one starts.
            For Each sFolderCopy In Directory.GetDirectories(pSourceFolder)
                ' A failed subfolder stops the copy at once. Everything copied so far stays in
                ' place, and Errmsg holds the message from the deepest failing call.
                If CopyFolder(sFolderCopy, pDestFolder + Path.GetFileName(sFolderCopy)) = False Then
                    bRet = False
                    Return bRet
                End If
            Next
            bRet = True

        Catch ex As Exception
            Errmsg = ex.Message
            bRet = False
        End Try
        Return bRet
    End Function

    '-------------------------------------------------------------------------
    '二重起動の確認
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 自分自身のプロセス名取得にて2件以上なら二重起動とみなす
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PrevInstance() As Boolean
        Try
            ' Matches by process name, which includes this process, so a count above 1 means
            ' another process with the same executable name is running. Any exception is ignored
            ' and reported as no second instance.
            If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
                Return True
            End If
        Catch Ex As Exception
        End Try
        Return False
    End Function

    '-------------------------------------------------------------------------
    'プロセスを別ユーザーで起動する
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' プロセスを別ユーザーで起動する
    ''' </summary>
    ''' <param name="strExecName"></param>
    ''' <param name="strArguments"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunAs(ByVal strExecName As String, Optional ByVal strArguments As String = "") As Integer
        Dim intRetval As Integer = 0
        Dim objProcess As New Process

        ' Cleared first, so a non-empty Errmsg after the call means the launch failed.
        Errmsg = ""
        objProcess.StartInfo.FileName = strExecName
        If strArguments <> "" Then
            objProcess.StartInfo.Arguments = strArguments
        End If
        ' The verb only takes effect when the shell starts the process. UseShellExecute is not set
        ' here, so this relies on its default.
        objProcess.StartInfo.Verb = "RunAs" 'Windows Vista以降で、昇格して起動するために必要

        Try
            objProcess.Start()
            ' Blocks the calling thread, and with it the form, until the child process exits.
            objProcess.WaitForExit()
            intRetval = objProcess.ExitCode
            objProcess.Close()
        Catch ex As Exception
            Errmsg = ex.Message
            ' Declining the elevation prompt also lands here. A child that itself exits with 200
            ' can only be told apart from a failure by checking Errmsg.
            intRetval = 200
        End Try

        Return intRetval
    End Function

    '-------------------------------------------------------------------------
    'プロセスの開始(WSHを使う)
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' プロセスの開始(WSHを使う)
    ''' </summary>
    ''' <param name="pExecPg"></param>
    ''' <param name="Para"></param>
    ''' <param name="pWait"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Process_Start(ByVal pExecPg As String, Optional ByVal Para As String = "", Optional ByVal pWait As Boolean = False) As Integer
        Dim pRetCode As Integer = 0

        Try
            ' Late-bound COM object, so the Run call below is resolved at run time.
            Dim sh As Object = CreateObject("WScript.Shell")
            ' The command line is pExecPg, a space, then Para, so a path containing spaces must be
            ' quoted by the caller. Window style 0 hides the window. When pWait is False, Run
            ' returns 0 immediately; when it is True, Run returns the program's exit code.
            pRetCode = sh.Run(pExecPg & " " & Para, 0, pWait)
        Catch ex As Exception
            ' -1 distinguishes a failure to create or run the command from a normal return.
            pRetCode = -1
            Errmsg = ex.Message
        Finally
        End Try

        Return pRetCode
    End Function

    '-------------------------------------------------------------------------
    '管理者権限で起動する
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 管理者権限で起動する
    ''' </summary>
    ''' <param name="pExecPg"></param>
    ''' <param name="Para"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Process_Start1(ByVal pExecPg As String, Optional ByVal Para As String = "", Optional pWait As Boolean = False) As Integer
        Dim pRetCode As Integer = 0
        Dim ps As Process = Nothing
        Dim psi As New ProcessStartInfo()
        psi.FileName = pExecPg
        '管理者権限で起動
        psi.UseShellExecute = True
        psi.Verb = "runas"
        '引数の指定
        psi.Arguments = Para

        'アプリケーションを起動する
        Try
            ' Without pWait this returns at once and the result stays 0.
            ps = Process.Start(psi)
            If pWait Then
                'プロセスが終了するまで待機する
                ps.WaitForExit()
                pRetCode = ps.ExitCode
            End If
        Catch ex As Exception
            Errmsg = ex.Message
            ' A failure also returns 0, the same value as a launch without waiting, so only Errmsg
            ' shows that something went wrong.
            pRetCode = 0
        Finally
            ' Releases the process handle whether or not the launch succeeded. GC.Collect forces a
            ' collection right after.
            If ps IsNot Nothing Then
                ps.Refresh()
                ps.Close()
                ps.Dispose()
                GC.Collect()
            End If
        End Try
        Return pRetCode
    End Function

    '-------------------------------------------------------------------------
    '   例 Process_Wait(20)  20秒処理を停止させる
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 例 Process_Wait(20)  20秒処理を停止させる
    ''' </summary>
    ''' <param name="pWtime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Process_Wait(ByVal pWtime As Integer) As Integer
        Dim pRetCode As Integer = 0

        Dim sw As New Stopwatch
        Try
            sw.Start()
            Do
                ' Sleeps in 100 ms slices and pumps messages between them, so the form keeps
                ' repainting and can handle events, including user clicks, during the wait.
                Thread.Sleep(100)
                Application.DoEvents()
            Loop Until sw.ElapsedMilliseconds >= (pWtime * 1000)
            sw.Stop()
        Catch ex As Exception
            Errmsg = ex.Message
            pRetCode = -1
        Finally
            sw = Nothing
        End Try

        Return pRetCode
    End Function

    ''' <summary>
    ''' ドライブの空き容量調査
    ''' </summary>
    ''' <param name="pDrv"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DrvSpace(ByVal pDrv As String) As Long
        Dim pSize As Long = 0

        Try
            ' DriveInfo accepts a drive letter such as C, C: or C:\. A UNC path or a drive that is
            ' not ready throws, and the result is -1.
            Dim d As New DriveInfo(pDrv)
            ' The free space available to the current user, which can be less than the drive's
            ' total free space when quotas apply.
            pSize = d.AvailableFreeSpace
        Catch ex As Exception
            Errmsg = ex.Message
            pSize = -1
        End Try

        Return pSize
    End Function

    '-------------------------------------------------------------------------
    'Zip解凍
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' Zip展開/圧縮
    ''' </summary>
    ''' <param name="pMode">1:展開 2:圧縮</param>
    ''' <param name="pZip"></param>
    ''' <param name="pPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ZipFile(ByVal pMode As Byte, ByVal pZip As String, ByVal pPath As String) As Boolean
        ' Any pMode other than 1 or 2 does nothing and returns True.
        ZipFile = True

        Try
            '展開の場合
            If pMode = 1 Then
                ' Extraction throws if a file being extracted already exists in pPath, so a second
                ' run into the same folder fails with False.
                System.IO.Compression.ZipFile.ExtractToDirectory(pZip, pPath)
            End If

            '圧縮の場合
            If pMode = 2 Then
                ' includeBaseDirectory True puts the folder's own name at the start of every
                ' entry. Entry names are encoded as Shift_JIS. An existing pZip makes creation
                ' fail.
                System.IO.Compression.ZipFile.CreateFromDirectory(pPath, pZip, CompressionLevel.Optimal, True, System.Text.Encoding.GetEncoding("sjis"))
            End If

        Catch ex As Exception
            Errmsg = ex.Message
            ZipFile = False
        End Try
    End Function

    ''' <summary>
    ''' ログファイルへの書込み
    ''' </summary>
    ''' <param name="pMess"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LogWrite(ByVal pMess As String) As Boolean
        ' Depends on Main having set TmpPath, which ends with a separator. If TmpPath is empty,
        ' the log is written to the current directory.
        Dim logFile As String = TmpPath & "KWSETUP.log"

        LogWrite = False
        Dim strmW As StreamWriter = Nothing
        Try
            ' Opens in append mode with the system ANSI encoding. Each call opens and closes the
            ' file, so every line is on disk when the call returns.
            strmW = New StreamWriter(logFile, True, System.Text.Encoding.Default)
            strmW.WriteLine(pMess)
            LogWrite = True
        Catch ex As Exception
            Errmsg = ex.Message
        Finally
            If strmW IsNot Nothing Then
                strmW.Close()
            End If
        End Try
    End Function

    '------------------------------------------------------------------------------
    '文字列操作関数													
    '------------------------------------------------------------------------------
    '概要:	stTarget の左端から iLength文字を取り出す							
    '引数:	stTarget ···編集元の文字列							
    '	   :	iLength  ···取り出す長さ							
    '戻値:	stTarget の左端から iLength文字							
    '------------------------------------------------------------------------------

    Public Function cmLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' A length beyond the string returns the whole string; for example, cmLeft("AB", 5) gives
        ' "AB". A negative length or a Nothing string throws, and nothing here catches it.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function
    '------------------------------------------------------------------------------
    '概要:	stTarget の iStart番目から末尾まで							
    '引数:	stTarget ···編集元の文字列							
    '	   :	iStart	 ···開始位置							
    '戻値:	stTarget の iStart番目から末尾まで							
    '------------------------------------------------------------------------------
    Public Function cmMid(ByVal stTarget As String, ByVal iStart As Integer) As String
        ' iStart is 1-based: cmMid("ABCDE", 2) calls Substring(1) and gives "BCDE". A start past
        ' the end gives an empty string, and iStart 0 or less throws.
        If iStart <= stTarget.Length Then
            Return stTarget.Substring(iStart - 1)
        Else
            Return String.Empty
        End If
    End Function
    '------------------------------------------------------------------------------
    '概要:	stTarget の iStart番目からiLength文字を取り出す							
    '引数:	stTarget ···編集元の文字列							
    '	   :	iStart 	 ···開始位置							
    '	   : iLength	 ···取り出す長さ							
    '戻値:	stTarget の iStart番目から iLength文字を取り出す							
    '------------------------------------------------------------------------------
    Public Function cmMid(ByVal stTarget As String, ByVal iStart As Integer, ByVal iLength As Integer) As String
        If iStart <= stTarget.Length Then
            ' Takes exactly iLength characters when they fit, otherwise the rest of the string.
            ' Example: cmMid("ABCDE", 4, 5) checks 4 + 5 - 1 = 8 > 5 and returns Substring(3) =
            ' "DE".
            If iStart + iLength - 1 <= stTarget.Length Then
                Return stTarget.Substring(iStart - 1, iLength)
            Else
                Return stTarget.Substring(iStart - 1)
            End If
        Else
            Return String.Empty
        End If
    End Function
    '------------------------------------------------------------------------------
    '概要:	stTargetの右側から iLengthの文字を取り出す							
    '引数:	stTarget ···編集元の文字列							
    '	   :	iLength	···取り出す長さ								
    '戻値:	stTargetの右側から iLengthの文字を取り出す							
    '------------------------------------------------------------------------------
    Public Function cmRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' cmRight("ABCDE", 2) calls Substring(3) and gives "DE". A length beyond the string
        ' returns it whole.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    '------------------------------------------------------------------------------
    '概要:	stTarget の左端から iLengthバイト分取り出す							
    '引数:	stTarget ···編集元の文字列							
    '	   :	iLength	···取り出す長さ								
    '戻値:	stTarget の左端から iLengthバイト分							
    '------------------------------------------------------------------------------
    Public Function LeftB(ByVal stTarget As String, ByVal iByteSize As Integer) As String
        ' Counts Shift_JIS bytes: one per ASCII character and two per full-width Japanese
        ' character. For "AあB" (4 bytes), LeftB(..., 3) gives "Aあ". Unlike cmLeft, a size beyond
        ' the byte count throws instead of being clamped.
        Return MidB(stTarget, 1, iByteSize)
    End Function

    '------------------------------------------------------------------------------
    '概要:	stTarget の iStart番目から末尾まで							
    '引数:	stTarget ···編集元の文字列							
    '	   :	iStart	 ···開始位置							
    '戻値:	stTarget の iStart番目から末尾まで							
    '------------------------------------------------------------------------------
    Public Function MidB(ByVal stTarget As String, ByVal iStart As Integer) As String
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim bByteArray() As Byte = sjis.GetBytes(stTarget)
        ' Takes the bytes from offset iStart - 1 to the end. For "AあB", iStart 2 gives offset 1
        ' and count 3, which decodes to "あB". A start that lands on the second byte of a two-byte
        ' character does not decode to that character.
        Return sjis.GetString(bByteArray, iStart - 1, bByteArray.Length - iStart + 1)
    End Function

    '------------------------------------------------------------------------------
    '概要:	stTarget の iStart番目から iLengthバイト分取り出す							
    '引数:	stTarget ···編集元の文字列							
    '	   : iStart 	 ···開始位置							
    '	   : iLength	 ···取り出す長さ							
    '戻値:	stTarget の iStart番目から iLengthバイト分を取り出す							
    '------------------------------------------------------------------------------
    Public Function MidB(ByVal stTarget As String, ByVal iStart As Integer, ByVal iByteSize As Integer) As String
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim bByteArray() As Byte = sjis.GetBytes(stTarget)
        ' There is no clamping: iStart - 1 + iByteSize beyond the byte length throws. A cut inside
        ' a two-byte character leaves a partial byte that does not decode to the original
        ' character.
        Return sjis.GetString(bByteArray, iStart - 1, iByteSize)
    End Function

    '------------------------------------------------------------------------------
    '概要:	stTargetの右側から iByteSizeバイト分取り出す							
    '引数:	stTarget ···編集元の文字列							
    '	   : iByteSize	 ···取り出す長さ							
    '戻値:	stTargetの右側から iByteSizeバイト分の文字を取り出す							
    '------------------------------------------------------------------------------
    Public Function RightB(ByVal stTarget As String, ByVal iByteSize As Integer) As String
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim bByteArray() As Byte = sjis.GetBytes(stTarget)
        ' The offset is the byte length minus iByteSize. For "AあB", RightB(..., 3) gives offset 1
        ' and returns "あB". A size larger than the byte length gives a negative offset and throws.
        Return sjis.GetString(bByteArray, bByteArray.Length - iByteSize, iByteSize)
    End Function
    '------------------------------------------------------------------------------
    '関数名:	LenB関数								
    '概要:	stTarget の バイト数を取得する							
    '引数:	stTarget ···文字列を指定する							
    '戻値:	stTarget のバイト文字列に直した場合のバイト文字列の長さが返ります							
    '------------------------------------------------------------------------------
    Public Function LenB(ByVal stTarget As String) As Integer
        ' For "AあB" this returns 4, not the 3 that String.Length gives. The byte functions above
        ' rely on this count.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

End Module
