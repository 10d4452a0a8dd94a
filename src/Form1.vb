' Keeps a tray-resident main window that saves note text and reopens note forms in a chosen
' design. Each paste writes the text box to a numbered .txt file under texts, using the shared
' counter aika, and shows the form for the checked design. Placement and design for each note are
' read from numbered subkeys under the program's current-user registry key. At startup, Form1_Load
' pairs every saved file with a subkey by list position, deletes both, rewrites them under new
' numbers from 101 and reopens each note form, leaving aika ready for the next paste. A second
' launch sets the Visible registry value to 0 and ends, and Timer1 in the running copy sees that
' and restores its window; the logging, font and start-with-Windows settings are registry values
' mirrored in menu check marks.
Imports System.Text
Imports System.IO
Imports System.Drawing.Text
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.Generic


Public Class Form1
    ''' <summary>
    ''' Appends to the caller's list the names of the files in folder that match searchPattern; only
    ''' the top folder is searched, and Directory.GetFiles throws if folder does not exist, leaving
    ''' the list unchanged.
    ''' </summary>
    Public Sub GetAllFiles(ByVal folder As String, ByVal searchPattern As String, ByRef files As System.Collections.ArrayList)
        Dim fileNames As String() = System.IO.Directory.GetFiles(folder, searchPattern)
        files.AddRange(fileNames)
    End Sub
    'ペタリと貼るボタンをクリック
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim FileName As String
        'フォームを生成する
        Dim frm2 As New Form2()
        Dim frm3 As New Form3()
        Dim frm4 As New Form4()
        Dim frm5 As New Form5()
        Dim frm6 As New Form6()
        Dim frm7 As New Form7()
        Dim frm9 As New Form9()

        ' aika is raised before the file name is built, so each paste gets the next number: after
        ' a start that restored three notes aika is 103, and this click writes 104.txt.
        aika += 1

        ' Only the first checked design in this order opens a form, so just one of the seven new
        ' forms is shown; if no item is checked, no form opens but the text is still saved below.
        If ダンボールねこ１ToolStripMenuItem.Checked = True Then
            frm2.Show()
        ElseIf ダンボールねこ２ToolStripMenuItem.Checked = True Then
            frm3.Show()
        ElseIf くろねこToolStripMenuItem.Checked = True Then
            frm4.Show()
        ElseIf 白黒ねこToolStripMenuItem.Checked = True Then
            frm5.Show()
        ElseIf おしゃべりねこToolStripMenuItem.Checked = True Then
            frm6.Show()
        ElseIf ななめねこToolStripMenuItem.Checked = True Then
            frm7.Show()
        ElseIf ぐっすりねこToolStripMenuItem.Checked = True Then
            frm9.Show()
        End If

        ' The note file is named only by the counter, e.g. texts followed by \104.txt; the False
        ' append flag on the next line replaces any file of that name rather than adding to it.
        FileName = texts + "\" & aika & ".txt"

        Dim objStreamWriter As StreamWriter
        ' Written with code page 932, the same encoding Form1_Load uses when it reads these files
        ' back, so the text survives a restart unchanged.
        objStreamWriter = New StreamWriter(FileName, False, Encoding.GetEncoding(932))

        '出力するテキストファイルが存在しないときは、テキストファイルを生成する

        '書き込む
        objStreamWriter.Write(TextBox1.Text)

        'ファイルに書き込む
        objStreamWriter.Close()

        ' Each logged paste appends a blank line and a label, the current time from
        ' DateTime.ToString in the local culture, and the note text; the True append flag creates
        ' log.txt if it is missing, but the loglog folder must already exist.
        If ログをとるToolStripMenuItem.Checked = True Then
            Dim LogFileName As String
            LogFileName = loglog + "\log.txt"

            Dim objLogWriter As StreamWriter
            objLogWriter = New StreamWriter(LogFileName, True, Encoding.GetEncoding(932))

            Dim nowtime As DateTime = DateTime.Now()

            objLogWriter.Write(vbCrLf + "開始日")
            objLogWriter.Write(nowtime.ToString() + vbCrLf)
            objLogWriter.Write(TextBox1.Text + vbCrLf) 'テキストボックスの内容をログファイルに書き込む
            'ファイルに書き込む
            objLogWriter.Close()

        End If

        ' Cleared only after both writes have used the text; TextBox1 is also the buffer
        ' Form1_Load fills while restoring notes.
        TextBox1.Clear()
    End Sub

    '閉じる処理
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' OpenSubKey returns Nothing when the key is absent; Form1_Load creates the key with
        ' CreateSubKey, so it exists once loading has run.
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        ' The False argument avoids an exception when Visible is already gone; Form1_Load writes
        ' it again on the next start.
        regKey.DeleteValue("Visible", False)
        NotifyIcon1.Dispose()
        Timer1.Stop()
    End Sub
    '最小化処理
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' This one system command is consumed rather than passed to MyBase.WndProc: the window is
        ' minimized and dropped from the taskbar, so it comes back through NotifyIcon1 or a second
        ' launch. Every other message takes the default path.
        If m.Msg = &H112 And m.WParam.ToInt32 = &HF020 Then
            Me.WindowState = FormWindowState.Minimized
            Me.ShowInTaskbar = False
        Else
            MyBase.WndProc(m)
        End If
    End Sub
    '起動時に動く
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim finish As String
        Dim fontnames As String
        Dim fontsizes As String
        Dim ix As Integer
        Dim TextsX, TextsY, TextsName, TextsTime As String
        Dim fileCount As Integer
        Dim logSetting As Integer

        ' CreateSubKey opens the program's key and makes it on a first run, so the GetValue calls
        ' below return Nothing instead of failing when nothing has been saved yet.
        Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん")

        fontnames = regKey.GetValue("fontname")
        fontsizes = regKey.GetValue("fontsize")
        finish = regKey.GetValue("finish")

        ' A missing fontname compares equal to the empty string in Visual Basic, so a first run
        ' keeps the designer font; otherwise the size text saved by the font dialog handler is
        ' converted to a number for the Font constructor.
        If fontnames = "" Then

        Else
            TextBox1.Font = New Font(fontnames, fontsizes)
        End If

        ' PictureBox1_Click reuses this fixed point as the offset from Label5 at which
        ' ContextMenuStrip2 opens.
        Label5.Location = New Point(97, 96)

        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1


        Dim regGetValue As RegistryKey = Registry.CurrentUser.CreateSubKey( _
            "Software" & Chr(&H5C) & "ねこまみれふせん", _
            RegistryKeyPermissionCheck.Default)

        ' Timer1 ticks arrive through the message loop, so none fire while Load is still running,
        ' including in a copy that is about to end below.
        Timer1.Interval = 500
        Timer1.Start()

        Dim myProcessName As String

        '起動中のプロセスをすべて取得する
        myProcessName = Process.GetCurrentProcess().ProcessName
        ' More than one process with this executable's name means another copy is running. This
        ' copy sets Visible to 0, which that copy's Timer1 picks up within about 500 ms to restore
        ' its window, then removes its own tray icon and ends at once, skipping the rest of Load.
        ' Otherwise Visible is set to 1.
        If Process.GetProcessesByName(myProcessName).Length > 1 Then
            '２つ以上同時に起動することはできない
            regGetValue.SetValue("Visible", "0")
            NotifyIcon1.Dispose()
            End
        Else
            regGetValue.SetValue("Visible", "1")
        End If

        Timer1.Interval = 500
        Timer1.Start()

        ' The logging menu handler stores the flag as the text 0 or 1; a missing value converts to
        ' 0, so logging starts off on a first run.
        logSetting = regGetValue.GetValue("log")
        If logSetting = 0 Then
            ログをとるToolStripMenuItem.Checked = False
        Else
            ログをとるToolStripMenuItem.Checked = True
        End If


        ' Ensures that log.txt exists, so the view and copy commands find a file; opening with
        ' append True and closing at once creates it empty.
        Dim objLogWriter As StreamWriter

        '出力するファイルが存在するか？
        If File.Exists(loglog + "\log.txt") Then
            'ファイルが存在する場合の処理

        Else

            'ファイルが存在しない場合の処理

            Directory.CreateDirectory(texts)

            objLogWriter = New StreamWriter(loglog + "\log.txt", True, Encoding.GetEncoding("Shift_Jis"))

            objLogWriter.Close()


        End If

        ' fPath must be set before the autostart check mark is changed below, because that change
        ' raises CheckStateChanged, whose handler builds the Run entry from fPath.
        fPath = My.Application.Info.DirectoryPath
        fPath = fPath + "\"

        Dim runKey As RegistryKey
        'キーが存在しないときは作成する
        runKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")

        ' The check mark mirrors whether a Run value of this name exists. Setting it to True when
        ' it is unchecked raises CheckStateChanged, which rewrites the value with the current
        ' folder; setting it to the state it already has raises nothing.
        Dim runEntry As String = runKey.GetValue("ねこまみれふせん")
        If runEntry Is Nothing Then
            パソコン起動時に立ち上げるToolStripMenuItem.Checked = False

        Else
            パソコン起動時に立ち上げるToolStripMenuItem.Checked = True
        End If


        ' Every subkey name under the program's key goes into ListBox2, and every file under
        ' texts, subfolders included, goes into ListBox1. The loop pairs them by index, so file ix
        ' and subkey ix are treated as one note whatever their names.
        For Each key As String In regKey.GetSubKeyNames()
            ListBox2.Items.Add(key)
        Next
        If Directory.Exists(texts) Then
            '								   パス 　　検索パターン      サブフォルダ
            Dim fileNames As String() = Directory.GetFiles(texts, "*", System.IO.SearchOption.AllDirectories)
            ListBox1.Items.AddRange(fileNames)
            fileCount = ListBox1.Items.Count

            ' Each pass moves one note to a fresh number: it reads the text, deletes the old file,
            ' reads and deletes the old subkey, then writes both again under aika and shows the
            ' form for the note's design.
            For ix = 0 To fileCount - 1
                Dim delfilename As String '消すファイル名です
                Dim frm2 As New Form2()
                Dim frm3 As New Form3()
                Dim frm4 As New Form4()
                Dim frm5 As New Form5()
                Dim frm6 As New Form6()
                Dim frm7 As New Form7()
                Dim frm9 As New Form9()
                delfilename = ListBox1.Items(ix)
                'ファイルがあるかどうかチェック
                If Not File.Exists(delfilename) Then
                    ' A listed file that has vanished ends the whole Load handler, so no later
                    ' note in the list is restored.
                    Exit Sub
                End If
                'チェックに異常がなければ次の処理に入る

                'テキストを開く StreamReaderを用意する（内容をメモリに取り込む）
                Dim sr As New StreamReader(delfilename, Encoding.GetEncoding(932))
                'ファイルの終わりまでテキストボックスに書き込む
                TextBox1.Text = sr.ReadToEnd()
                ' StreamReader を閉じる
                sr.Close()

                ' The file is deleted right after it is read, so its text is held only in TextBox1
                ' until it is written under the new name below.
                File.Delete(delfilename)

                Dim DeleteKeys As String
                Try
                    ' When there are fewer subkeys than files, the index is out of range, and the
                    ' note falls back to a subkey named 0.
                    DeleteKeys = ListBox2.Items(ix)
                Catch ex As Exception
                    DeleteKeys = 0
                End Try

                Dim noteKey As RegistryKey = Registry.CurrentUser.OpenSubKey( _
                    "Software\ねこまみれふせん\" & DeleteKeys, False)

                ' A file with no subkey left to pair with keeps its text: an empty subkey stands in.
                If noteKey Is Nothing Then noteKey = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & DeleteKeys)

                ' CInt of a missing value gives 0. A note with no "FormName" therefore comes back in
                ' the first design below, as Form8 shows a note without one.
                TextBox2.Text = CInt(noteKey.GetValue("LocationX"))
                TextBox3.Text = CInt(noteKey.GetValue("LocationY"))
                TextBox4.Text = CInt(noteKey.GetValue("FormName"))
                ' timertime is copied as text and left empty when absent, unlike the three values
                ' above, which become 0.
                If noteKey.GetValue("timertime") = Nothing Then
                    TextBox5.Text = ""
                Else
                    TextBox5.Text = noteKey.GetValue("timertime")
                End If

                TextsX = TextBox2.Text
                TextsY = TextBox3.Text
                TextsName = TextBox4.Text
                TextsTime = TextBox5.Text


                ' Renumbering starts at 101: the note at ix 0 becomes 101.txt with subkey 101, ix
                ' 1 becomes 102, and so on, and aika keeps the last number for Button1_Click to
                ' continue from.
                aika = ix + 1 + 100

                ' The old subkey is removed before the new one is written; its values are already
                ' held in TextsX, TextsY, TextsName and TextsTime, so nothing is lost in between.
                Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" & DeleteKeys)

                Dim NewFileName As String
                NewFileName = texts + "\" & aika & ".txt"


                Dim objStreamWriter As StreamWriter
                objStreamWriter = New StreamWriter(NewFileName, False, Encoding.GetEncoding(932))

                '出力するテキストファイルが存在しないときは、テキストファイルを生成する

                '書き込む
                objStreamWriter.Write(TextBox1.Text)

                'ファイルに書き込む
                objStreamWriter.Close()


                Dim regGetValue1 As RegistryKey = Registry.CurrentUser.CreateSubKey( _
                    "Software" & Chr(&H5C) & "ねこまみれふせん" & Chr(&H5C) & aika, _
                    RegistryKeyPermissionCheck.Default)


                ' Stored as strings; on the next start, CInt turns them back into numbers.
                regGetValue1.SetValue("LocationX", TextsX)
                regGetValue1.SetValue("LocationY", TextsY)
                regGetValue1.SetValue("FormName", TextsName)
                regGetValue1.SetValue("timertime", TextsTime)

                ' TextsName holds one of the numbers Label4 gets from the design menus, 2 to 7 or
                ' 9, and picks Form2 to Form7 or Form9; any other value, such as 0 or 8, falls to
                ' Form2.
                If TextsName = 2 Then
                    frm2.Show()

                ElseIf TextsName = 3 Then
                    frm3.Show()

                ElseIf TextsName = 4 Then
                    frm4.Show()

                ElseIf TextsName = 5 Then
                    frm5.Show()

                ElseIf TextsName = 6 Then
                    frm6.Show()

                ElseIf TextsName = 7 Then
                    frm7.Show()

                ElseIf TextsName = 9 Then
                    frm9.Show()
                Else
                    frm2.Show()
                End If

                ' All five boxes are emptied, so the window shows no leftover note data once the
                ' loop ends.
                TextBox1.Clear()
                TextBox2.Clear()
                TextBox3.Clear()
                TextBox4.Clear()
                TextBox5.Clear()



            Next
        Else
            ' With no texts folder there is nothing to restore; the folder is created so that the
            ' first paste can write its file there.
            Directory.CreateDirectory(texts)
        End If

    End Sub
    ''' <summary>
    ''' The seven design items act as one exclusive choice: each handler checks itself and unchecks
    ''' the others, which is the state Button1_Click reads. Label4 gets the design's form number and
    ''' PictureBox1 a preview image; Image.FromFile throws if the file under Pictures is missing.
    ''' </summary>
    Private Sub ダンボールねこ１ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ダンボールねこ１ToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = True
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 2
        PictureBox1.Image = Image.FromFile(Pictures + "/1.png")

    End Sub

    Private Sub ダンボールねこ２ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ダンボールねこ２ToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = True
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 3
        PictureBox1.Image = Image.FromFile(Pictures + "/2.png")
    End Sub

    Private Sub くろねこToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles くろねこToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = True
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 4
        PictureBox1.Image = Image.FromFile(Pictures + "/3.png")
    End Sub

    Private Sub 白黒ねこToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 白黒ねこToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = True
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 5
        PictureBox1.Image = Image.FromFile(Pictures + "/4.png")
    End Sub

    Private Sub おしゃべりねこToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles おしゃべりねこToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = True
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 6
        PictureBox1.Image = Image.FromFile(Pictures + "/5.png")
    End Sub

    Private Sub ななめねこToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ななめねこToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = True
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 7
        PictureBox1.Image = Image.FromFile(Pictures + "/6.png")
    End Sub

    Private Sub ぐっすりねこToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ぐっすりねこToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = True
        ' This design uses number 9, not 8, matching the Form9 branch in Button1_Click and
        ' Form1_Load.
        Label4.Text = 9
        PictureBox1.Image = Image.FromFile(Pictures + "/7.png")

    End Sub

    ''' <summary>
    ''' Disposing the tray icon before Close removes it from the notification area at once; Close
    ''' then runs Form1_FormClosed.
    ''' </summary>
    Private Sub 付箋を終了するToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 付箋を終了するToolStripMenuItem1.Click
        NotifyIcon1.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reverses the hide-to-tray step in WndProc by putting the window back on the taskbar at
    ''' normal size.
    ''' </summary>
    Private Sub 付箋を開くToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 付箋を開くToolStripMenuItem.Click

        'タスクバーに表示する
        Me.ShowInTaskbar = True
        'フォームを通常の大きさに戻す
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Hides the window to the tray in the same way WndProc does for the intercepted minimize
    ''' command.
    ''' </summary>
    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'フォームを最小化する
        Me.WindowState = FormWindowState.Minimized
        'タスクバーに表示しない
        Me.ShowInTaskbar = False
    End Sub
    ''' <summary>
    ''' Runs every 500 ms. A Visible value of 0, written by a second launch, brings the window back
    ''' and resets the value to 1, so later ticks leave it alone. A missing value also converts to 0
    ''' and shows the window in the same way.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey( _
                "Software" & Chr(&H5C) & "ねこまみれふせん", _
                RegistryKeyPermissionCheck.Default)

        '表示要求を取得する
        Dim showRequest As Integer = regKey.GetValue("Visible")
        If showRequest = 0 Then
            'タスクバーに表示する
            Me.ShowInTaskbar = True
            'フォームを通常の大きさに戻す
            Me.WindowState = FormWindowState.Normal
            regKey.SetValue("Visible", "1")
        Else
        End If
        ' Closed each tick, so the next tick reads what a second start has written since.
        regKey.Close()
    End Sub
    ''' <summary>
    ''' Single and double clicks on the tray icon both restore the window.
    ''' </summary>
    Private Sub NotifyIcon1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click
        'タスクバーに表示する
        Me.ShowInTaskbar = True
        'フォームを通常の大きさに戻す
        Me.WindowState = FormWindowState.Normal
    End Sub
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        'タスクバーに表示する
        Me.ShowInTaskbar = True
        'フォームを通常の大きさに戻す
        Me.WindowState = FormWindowState.Normal
    End Sub
    Private Sub 閉じるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'フォームを最小化する
        Me.WindowState = FormWindowState.Minimized
        'タスクバーに表示しない
        Me.ShowInTaskbar = False
    End Sub
    ''' <summary>
    ''' Same steps as 付箋を終了するToolStripMenuItem1_Click: the tray icon is removed, then Close runs
    ''' Form1_FormClosed.
    ''' </summary>
    Private Sub すべて終了させるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles すべて終了させるToolStripMenuItem.Click
        NotifyIcon1.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Toggles the check mark and stores the new state as the text 1 or 0. Form1_Load reads this
    ''' back to restore the mark, which Button1_Click checks before logging.
    ''' </summary>
    Private Sub ログをとるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ログをとるToolStripMenuItem.Click
        Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey( _
                "Software" & Chr(&H5C) & "ねこまみれふせん", _
                RegistryKeyPermissionCheck.Default)

        If Me.ログをとるToolStripMenuItem.Checked = True Then
            Me.ログをとるToolStripMenuItem.Checked = False
            regKey.SetValue("log", "0")
        ElseIf Me.ログをとるToolStripMenuItem.Checked = False Then
            Me.ログをとるToolStripMenuItem.Checked = True
            regKey.SetValue("log", "1")
        Else
            regKey.SetValue("log", "1")
        End If
    End Sub
    '関連付けで開く
    Private Sub ログを見るToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ログを見るToolStripMenuItem1.Click


        ' Hands log.txt to the shell with the open verb, so it opens in the program associated
        ' with .txt files; Form1_Load creates the file when it is absent.
        Dim psi As New System.Diagnostics.ProcessStartInfo()
        psi.FileName = loglog + "\log.txt"
        psi.Verb = "open"
        System.Diagnostics.Process.Start(psi)

    End Sub

    Private Sub ログのクリアToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ログのクリアToolStripMenuItem.Click

        If MessageBox.Show( _
              "本当にログをクリアしますか？", _
              "ねこまみれふせん", _
              MessageBoxButtons.YesNo, _
              MessageBoxIcon.Question) = _
              Windows.Forms.DialogResult.Yes Then
            Dim FileName As String
            FileName = loglog + "\log.txt"

            Dim objStreamWriter As StreamWriter
            ' Opening with append False truncates log.txt, and writing an empty string adds
            ' nothing, so the file is left at zero length.
            objStreamWriter = New StreamWriter(FileName, False, Encoding.GetEncoding(932))

            objStreamWriter.Write("")

            'ファイルに書き込む
            objStreamWriter.Close()


            MsgBox("クリアしました。")
        Else
            MsgBox("キャンセルしました。")
        End If
    End Sub

    ''' <summary>
    ''' Copies log.txt into the chosen folder under the same name. When a file of that name already
    ''' exists there, the user must confirm first; cancelling the folder dialog does nothing.
    ''' </summary>
    Private Sub ログを他の場所に保存ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ログを他の場所に保存ToolStripMenuItem.Click
        If (FolderBrowserDialog1.ShowDialog() = DialogResult.OK) Then
            If File.Exists(FolderBrowserDialog1.SelectedPath + "\log.txt") Then
                If MessageBox.Show( _
                    "同名のファイルが存在します。上書きしますか？", _
                    "ねこまみれふせん", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = _
                    Windows.Forms.DialogResult.Yes Then
                    System.IO.File.Copy(loglog + "\log.txt", FolderBrowserDialog1.SelectedPath + "\log.txt", True)
                    MsgBox("保存しました。")
                Else
                    MsgBox("キャンセルされました。")
                End If
            Else
                System.IO.File.Copy(loglog + "\log.txt", FolderBrowserDialog1.SelectedPath + "\log.txt", True)
                MsgBox("保存しました。")
            End If
        End If

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' With a control argument, the point is taken relative to Label5, so the menu appears 97
        ' and 96 pixels right of and below Label5's top-left corner, the location fixed in
        ' Form1_Load.
        ContextMenuStrip2.Show(Label5, Label5.Location)
    End Sub

    ''' <summary>
    ''' The handlers for the items ending in 1 set the check marks on the first set of items, so a
    ''' choice from either menu is what Button1_Click sees.
    ''' </summary>
    Private Sub ダンボールねこ１ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ダンボールねこ１ToolStripMenuItem1.Click
        ダンボールねこ１ToolStripMenuItem.Checked = True
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 2
        PictureBox1.Image = Image.FromFile(Pictures + "/1.png")

    End Sub

    ''' <summary>
    ''' Also handles ダンボールねこ２ToolStripMenuItem.Click, so clicking that item runs both this and
    ''' ダンボールねこ２ToolStripMenuItem_Click; both set the same state, so the second run changes nothing.
    ''' </summary>
    Private Sub ダンボールねこ２ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ダンボールねこ２ToolStripMenuItem1.Click, ダンボールねこ２ToolStripMenuItem.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = True
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 3
        PictureBox1.Image = Image.FromFile(Pictures + "/2.png")
    End Sub

    Private Sub くろねこToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles くろねこToolStripMenuItem1.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = True
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 4
        PictureBox1.Image = Image.FromFile(Pictures + "/3.png")
    End Sub

    Private Sub 白黒ねこToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 白黒ねこToolStripMenuItem1.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = True
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 5
        PictureBox1.Image = Image.FromFile(Pictures + "/4.png")
    End Sub

    Private Sub おしゃべりねこToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles おしゃべりねこToolStripMenuItem1.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = True
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 6
        PictureBox1.Image = Image.FromFile(Pictures + "/5.png")
    End Sub

    Private Sub ななめねこToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ななめねこToolStripMenuItem1.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = True
        ぐっすりねこToolStripMenuItem.Checked = False
        Label4.Text = 7
        PictureBox1.Image = Image.FromFile(Pictures + "/6.png")
    End Sub

    Private Sub ぐっすりねこToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ぐっすりねこToolStripMenuItem1.Click
        ダンボールねこ１ToolStripMenuItem.Checked = False
        ダンボールねこ２ToolStripMenuItem.Checked = False
        くろねこToolStripMenuItem.Checked = False
        白黒ねこToolStripMenuItem.Checked = False
        おしゃべりねこToolStripMenuItem.Checked = False
        ななめねこToolStripMenuItem.Checked = False
        ぐっすりねこToolStripMenuItem.Checked = True
        Label4.Text = 9
        PictureBox1.Image = Image.FromFile(Pictures + "/7.png")
    End Sub

    ''' <summary>
    ''' Each of these menu handlers passes a fixed web address to the shell, which opens it in the
    ''' default browser.
    ''' </summary>
    Private Sub 楽天ショップToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 楽天ショップToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://www.rakuten.co.jp/sampleshop/")
    End Sub

    Private Sub lanvenixでその他のソフトをみるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lanvenixでその他のソフトをみるToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://www.software-maker.example/")
    End Sub

    Private Sub 作者のその他のソフトを見るToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 作者のその他のソフトを見るToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://www.vector.co.jp/vpack/browse/person/an000000.html")
    End Sub

    Private Sub 立山に行こうToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 立山に行こうToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://www.mountain-guide.example/")

    End Sub

    Private Sub 作者のページToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 作者のページToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://ameblo.jp/sampleauthor/")
    End Sub

    Private Sub フォントの変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles フォントの変更ToolStripMenuItem.Click
        ' The dialog starts from TextBox1's current font, limits sizes to 9 through 24 points and
        ' hides color and effects, so only the face and size are chosen and saved.
        Dim fontDialog1 As New FontDialog()

        fontDialog1.Font = Me.TextBox1.Font

        fontDialog1.Color = Me.TextBox1.ForeColor

        fontDialog1.MaxSize = 24

        fontDialog1.MinSize = 9

        fontDialog1.FontMustExist = True

        fontDialog1.ShowColor = False

        fontDialog1.ShowEffects = False

        fontDialog1.ShowHelp = False

        fontDialog1.ShowApply = False

        fontDialog1.ScriptsOnly = True

        fontDialog1.FixedPitchOnly = False

        If fontDialog1.ShowDialog() = DialogResult.OK Then
            '選択されたフォントを表示する
            Me.TextBox1.Font = fontDialog1.Font

            ' Opened only after the dialog: Timer1 closes the key of this name on each tick.
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

            ' regKeyにフォントを記録する
            regKey.SetValue("fontname", fontDialog1.Font.Name)
            ' The size is a Single, and RegistryKey.SetValue stores such a value as its text; for
            ' example, 10.5 is stored as the string 10.5, which Form1_Load converts back when it
            ' builds the font.
            regKey.SetValue("fontsize", fontDialog1.Font.Size)
        End If

        ' Reached whether or not the user pressed OK.
        fontDialog1.Dispose()
    End Sub

    ''' <summary>
    ''' Hovering over the form's own surface activates the window, so it gets focus without a click.
    ''' </summary>
    Private Sub Form1_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover
        Activate()
    End Sub

    ''' <summary>
    ''' Runs both on user changes and when Form1_Load sets the mark, so it relies on fPath being set
    ''' first. Unchecking deletes the Run value, with False avoiding an error when it is absent.
    ''' Checking writes fPath plus the fixed executable name: a DirectoryPath of D:\Notes gives
    ''' D:\Notes\ねこまみれふせん.exe.
    ''' </summary>
    Private Sub パソコン起動時に立ち上げるToolStripMenuItem_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles パソコン起動時に立ち上げるToolStripMenuItem.CheckStateChanged

        Dim regKey As Microsoft.Win32.RegistryKey

        ' 「HKEY_CURRENT_USER」にある、指定したキーを開く
        '書き込み
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")

        'レジストリへの登録
        If Me.パソコン起動時に立ち上げるToolStripMenuItem.Checked = False Then
            regKey.DeleteValue("ねこまみれふせん", False)

        Else

            regStart = fPath + "ねこまみれふせん.exe"
            regKey.SetValue("ねこまみれふせん", regStart)

        End If

        regKey.Close()
    End Sub

End Class
