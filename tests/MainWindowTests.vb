Imports System.Reflection
Imports MyForms = ねこまみれふせん.My.MyProject

''' <summary>
''' Each test drives the main window, Form1's default instance, and checks what it leaves in the
''' registry, in textdata and in log.txt.
''' </summary>
Public Class MainWindowTests
    <Fact>
    Sub StartCreatesFolderLogAndKeyAndReadsCheckMarksBack()
        UI.Run(Sub()
                   ' Showing the window is expected to create textdata, an empty log.txt and the
                   ' program key. Both check items start off because UI.Run removed the "log"
                   ' value and the Run entry.
                   Dim f = UI.Start()
                   Assert.True(Directory.Exists(texts))
                   Assert.Equal(0, New FileInfo(UI.LogFile).Length)
                   Assert.NotNull(Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん"))
                   Assert.False(f.ログをとるToolStripMenuItem.Checked)
                   Assert.False(f.パソコン起動時に立ち上げるToolStripMenuItem.Checked)

                   Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True).SetValue("log", "1")
                   ' Any value under the program's name in the Run key, even "x", is expected to
                   ' check the start-up item on the next start, as a "log" value of "1" checks the
                   ' logging item.
                   Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).SetValue("ねこまみれふせん", "x")
                   f = UI.Restart()
                   Assert.True(f.ログをとるToolStripMenuItem.Checked)
                   Assert.True(f.パソコン起動時に立ち上げるToolStripMenuItem.Checked)
               End Sub)
    End Sub

    <Fact>
    Sub PasteWritesNoteShowsItAndLogs()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   ' Logging is off after a fresh start, so it is switched on first, or the paste
                   ' would add nothing to log.txt.
                   f.ログをとるToolStripMenuItem.PerformClick()
                   ' With no design clicked the note is a Form2, and since aika starts at 100 the
                   ' first paste gets number 101.
                   Dim note = UI.Paste(f, "買い物メモ")
                   Assert.IsType(Of Form2)(note)
                   Assert.Equal(101, UI.NoteNumber(note))
                   Assert.Equal("買い物メモ", UI.NoteText(note))
                   Assert.Equal("買い物メモ", File.ReadAllText(UI.NoteFile(101), UI.Cp932))
                   Assert.Equal("", f.TextBox1.Text)
                   Dim log = File.ReadAllText(UI.LogFile, UI.Cp932)
                   ' The entry opens with a line break and a 開始日 line, and closes with the note's
                   ' text and a line break.
                   Assert.StartsWith(vbCrLf & "開始日", log)
                   Assert.EndsWith("買い物メモ" & vbCrLf, log)

                   UI.Paste(f, "二枚目")
                   ' The second paste gets 102, so each paste adds one to the newest number.
                   Assert.True(File.Exists(UI.NoteFile(102)))
               End Sub)
    End Sub

    <Fact>
    Sub PasteWithoutLoggingLeavesLogEmpty()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   UI.Paste(f, "memo")
                   Assert.Equal("", File.ReadAllText(UI.LogFile))
               End Sub)
    End Sub

    <Fact>
    Sub DesignMenusCheckExactlyOneAndShowItsPicture()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   Dim items = UI.Designs(f)
                   ' The picture menu's items are taken in the same order as the seven designs, so
                   ' index i names one design in both menus.
                   Dim pictureItems = f.ContextMenuStrip2.Items.OfType(Of ToolStripMenuItem).ToArray()
                   ' Each step clicks the design item and then the picture item of the same
                   ' design. The second click, on the design already chosen, must still replace
                   ' the picture with a new Image object.
                   For i = 6 To 0 Step -1
                       For Each item In {items(i), pictureItems(i)}
                           Dim before = f.PictureBox1.Image
                           item.PerformClick()
                           Dim index = i
                           ' Exactly one item is checked, the one just clicked, so a click in the
                           ' picture menu also moves the check in the design menu.
                           Assert.Equal({index}, Enumerable.Range(0, 7).Where(Function(j) items(j).Checked))
                           Assert.NotSame(before, f.PictureBox1.Image)
                       Next
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub EachDesignShowsItsFormAndRecordsItsNumber()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   For i = 0 To 6
                       Dim note = UI.Paste(f, "note " & i, UI.Designs(f)(i))
                       Assert.IsType(UI.Kinds(i), note)
                       Assert.Equal(101 + i, UI.NoteNumber(note))
                       ' FormName holds the number in the note class's name: i = 6 gives a Form9
                       ' numbered 107 with FormName "9". 8 is skipped because Form8 is the edit
                       ' window.
                       Assert.Equal(CStr(UI.Numbers(i)), UI.NoteKey(101 + i).GetValue("FormName"))
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub LoggingTogglesAndIsKeptAcrossStarts()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   Dim key = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん")
                   f.ログをとるToolStripMenuItem.PerformClick()
                   Assert.True(f.ログをとるToolStripMenuItem.Checked)
                   Assert.Equal("1", key.GetValue("log"))
                   Assert.True(UI.Restart().ログをとるToolStripMenuItem.Checked)

                   ' Restart disposed the window that f pointed at and made a new default
                   ' instance, so f is fetched again before the second click.
                   f = MyForms.Forms.Form1
                   f.ログをとるToolStripMenuItem.PerformClick()
                   Assert.False(f.ログをとるToolStripMenuItem.Checked)
                   Assert.Equal("0", key.GetValue("log"))
                   Assert.False(UI.Restart().ログをとるToolStripMenuItem.Checked)
               End Sub)
    End Sub

    <Fact>
    Sub ClearLogAsksFirst()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   File.WriteAllText(UI.LogFile, "old")
                   UI.Answer("No", "OK")
                   f.ログのクリアToolStripMenuItem.PerformClick()
                   Assert.Equal("old", File.ReadAllText(UI.LogFile))
                   UI.Answer("Yes", "OK")
                   f.ログのクリアToolStripMenuItem.PerformClick()
                   Assert.Equal("", File.ReadAllText(UI.LogFile))
                   Assert.Equal({"本当にログをクリアしますか？", "キャンセルしました。", "本当にログをクリアしますか？", "クリアしました。"}, UI.Said)
               End Sub)
    End Sub

    <Fact>
    Sub SaveLogElsewhereCopiesAndAsksBeforeReplacing()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   Dim folder = Path.Combine(loglog, "saved")
                   Directory.CreateDirectory(folder)
                   Dim copy = Path.Combine(folder, "log.txt")
                   ' With no copy present the first save asks nothing about replacing, so two
                   ' buttons suffice: OK for the folder dialog, which adds nothing to Said, and OK
                   ' for the notice.
                   File.Delete(copy)
                   f.FolderBrowserDialog1.SelectedPath = folder
                   File.WriteAllText(UI.LogFile, "first")
                   UI.Answer("OK", "OK")
                   f.ログを他の場所に保存ToolStripMenuItem.PerformClick()
                   Assert.Equal("first", File.ReadAllText(copy))

                   File.WriteAllText(UI.LogFile, "second")
                   ' With a copy present three dialogs come: the folder dialog, the replace
                   ' question and the notice. No leaves the copy as it was.
                   UI.Answer("OK", "No", "OK")
                   f.ログを他の場所に保存ToolStripMenuItem.PerformClick()
                   Assert.Equal("first", File.ReadAllText(copy))
                   UI.Answer("OK", "Yes", "OK")
                   f.ログを他の場所に保存ToolStripMenuItem.PerformClick()
                   Assert.Equal("second", File.ReadAllText(copy))
                   Assert.Equal({"保存しました。", "同名のファイルが存在します。上書きしますか？", "キャンセルされました。", "同名のファイルが存在します。上書きしますか？", "保存しました。"}, UI.Said)
               End Sub)
    End Sub

    <Fact>
    Sub FontGoesToTextBoxRegistryAndLaterWindows()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   ' The size set here is expected to pass through the font dialog, answered with
                   ' OK, into fontname and fontsize.
                   f.TextBox1.Font = New Font(f.TextBox1.Font.FontFamily, 14)
                   UI.Answer("OK")
                   f.フォントの変更ToolStripMenuItem.PerformClick()
                   Dim key = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん")
                   Assert.Equal(f.TextBox1.Font.Name, key.GetValue("fontname"))
                   Assert.Equal(14.0F, CSng(key.GetValue("fontsize")))

                   Dim note = UI.Paste(f, "font")
                   ' Notes pasted after the change take the stored size, and so does the edit
                   ' window opened from one of them.
                   Assert.Equal(14.0F, note.Controls("Label1").Font.Size)
                   UI.Raise(note, "OnDoubleClick", EventArgs.Empty)
                   Dim edit = Application.OpenForms.OfType(Of Form8).Single()
                   Assert.Equal(14.0F, edit.TextBox1.Font.Size)
               End Sub)
    End Sub

    <Fact>
    Sub StartWithWindowsWritesAndDeletesRunEntry()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   Dim run = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
                   f.パソコン起動時に立ち上げるToolStripMenuItem.PerformClick()
                   ' The Run entry holds the path of ねこまみれふせん.exe in the test assembly's folder. A
                   ' second click removes the entry.
                   Assert.Equal(Path.GetDirectoryName(GetType(Form1).Assembly.Location) & "\ねこまみれふせん.exe", run.GetValue("ねこまみれふせん"))
                   f.パソコン起動時に立ち上げるToolStripMenuItem.PerformClick()
                   Assert.Null(run.GetValue("ねこまみれふせん"))
               End Sub)
    End Sub

    <Fact>
    Sub QuitClosesWindowTrayIconAndShowRequest()
        UI.Run(Sub()
                   ' The two passes quit through the two quit items in turn. Restart opens a fresh
                   ' window each time because the pass before disposed it.
                   For i = 0 To 1
                       Dim f = UI.Restart()
                       Dim key = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん")
                       Assert.Equal("1", key.GetValue("Visible"))
                       If i = 0 Then f.すべて終了させるToolStripMenuItem.PerformClick() Else f.付箋を終了するToolStripMenuItem1.PerformClick()
                       Assert.True(f.IsDisposed)
                       Assert.Null(key.GetValue("Visible"))
                       Assert.Null(f.NotifyIcon1.Icon)
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub MinimizeGoesToTrayAndTrayBringsItBack()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   For Each reopen In {"OnClick", "OnDoubleClick", "開く"}
                       ' WndProc is protected, so it is reached by reflection. The message is
                       ' WM_SYSCOMMAND (&H112) with SC_MINIMIZE (&HF020), after which the window
                       ' is expected to leave the taskbar.
                       GetType(Form1).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Message.Create(f.Handle, &H112, New IntPtr(&HF020), IntPtr.Zero)})
                       ' Mono's ShowInTaskbar makes the window anew, normal again, so only that is seen here.
                       UI.Pump(300)
                       Assert.False(f.ShowInTaskbar)
                       If reopen = "開く" Then
                           f.付箋を開くToolStripMenuItem.PerformClick()
                       Else
                           ' Tray clicks are raised through NotifyIcon's protected OnClick and
                           ' OnDoubleClick. The third way clicks the tray menu's item instead.
                           GetType(NotifyIcon).GetMethod(reopen, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.NotifyIcon1, {EventArgs.Empty})
                       End If
                       UI.Pump(300)
                       Assert.Equal(FormWindowState.Normal, f.WindowState)
                       Assert.True(f.ShowInTaskbar)
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub MouseRestingOnMainWindowBringsItToFront()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   Dim other As New Form()
                   other.Show()
                   ' Another form is made active first, so that the hover is what brings the main
                   ' window forward.
                   other.Activate()
                   UI.Pump(200)
                   Assert.NotSame(f, Form.ActiveForm)
                   UI.Raise(f, "OnMouseHover", EventArgs.Empty)
                   UI.Pump(200)
                   Assert.Same(f, Form.ActiveForm)
               End Sub)
    End Sub
End Class
