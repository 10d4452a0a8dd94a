''' <summary>
''' Checks the notes (Form2 to Form7 and Form9) through their life: each is pasted from the main
''' window, or seeded by Save as a file in textdata plus a numbered subkey, and is later brought
''' back by Start or Restart. Results are read back from Label1 for the text, from Label2 for the
''' number, and from the note's subkey for position, design and alarm. Restore is expected to
''' renumber notes from 101 in sorted order, keeping each file with its key. The remaining tests
''' drive dragging, closing, stacking, editing through Form8 and the alarm set in Form10.
''' </summary>
Public Class NoteTests
    ' Writes a saved note as the program leaves it: its file and its key.
    Private Shared Sub Save(number As Integer, text As String, design As Integer, x As Integer, y As Integer, Optional alarm As String = Nothing)
        ' UI.Run deleted textdata before the test, so the folder may not exist yet.
        Directory.CreateDirectory(texts)
        File.WriteAllText(UI.NoteFile(number), text, UI.Cp932)
        Dim key = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & number)
        key.SetValue("LocationX", x)
        key.SetValue("LocationY", y)
        ' FormName is the number in the note class's name, so design 5 comes back as a Form5.
        key.SetValue("FormName", CStr(design))
        If alarm IsNot Nothing Then key.SetValue("timertime", alarm)
    End Sub

    <Fact>
    Sub RestoreBringsNotesBackInDesignPositionAndText()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   ' Paste returns the note, so the restart must bring back the moved position
                   ' rather than the pasted one.
                   UI.Paste(f, "日本語のメモ", f.ダンボールねこ２ToolStripMenuItem).Location = New Point(10, 20)
                   UI.Paste(f, "second", f.ぐっすりねこToolStripMenuItem).Location = New Point(30, 40)
                   UI.Restart()
                   Dim notes = UI.Notes()
                   Assert.Equal({GetType(Form3), GetType(Form9)}, notes.Select(Function(n) n.GetType()))
                   Assert.Equal({"日本語のメモ", "second"}, notes.Select(AddressOf UI.NoteText))
                   Assert.Equal({New Point(10, 20), New Point(30, 40)}, notes.Select(Function(n) n.Location))
                   Assert.Equal({101, 102}, notes.Select(AddressOf UI.NoteNumber))
               End Sub)
    End Sub

    <Fact>
    Sub RestoreRenumbersFromOneHundredOneKeepingFilesAndKeysPaired()
        UI.Run(Sub()
                   ' Written in an order that sorts otherwise, so only sorted lists pair them up.
                   Save(115, "c", 7, 3, 3)
                   Save(104, "a", 5, 1, 1)
                   Save(110, "b", 9, 2, 2)
                   Dim f = UI.Start()
                   Dim notes = UI.Notes()
                   Assert.Equal({GetType(Form5), GetType(Form9), GetType(Form7)}, notes.Select(Function(n) n.GetType()))
                   Assert.Equal({"a", "b", "c"}, notes.Select(AddressOf UI.NoteText))
                   Assert.Equal({1, 2, 3}, notes.Select(Function(n) n.Left))
                   Assert.Equal({"101.txt", "102.txt", "103.txt"}, Directory.GetFiles(texts).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
                   Assert.Equal("c", File.ReadAllText(UI.NoteFile(103), UI.Cp932))
                   Assert.Equal("7", UI.NoteKey(103).GetValue("FormName"))
                   Assert.Null(UI.NoteKey(115))
                   ' The next paste follows the highest restored number, 103.
                   Assert.Equal(104, UI.NoteNumber(UI.Paste(f, "d")))

                   ' Files with no key left to pair with keep their text and come back too.
                   File.WriteAllText(UI.NoteFile(120), "e", UI.Cp932)
                   File.WriteAllText(UI.NoteFile(121), "f", UI.Cp932)
                   UI.Restart()
                   Assert.Equal({"a", "b", "c", "d", "e", "f"}, UI.Notes().Select(AddressOf UI.NoteText))
                   Assert.Equal("f", File.ReadAllText(UI.NoteFile(106), UI.Cp932))
               End Sub)
    End Sub

    <Fact>
    Sub ShownNoteKeepsAlarmAheadAndDropsPastOne()
        UI.Run(Sub()
                   Dim ahead = DateTime.Now.AddDays(1).ToString("yyyy/MM/dd HH:mm")
                   Dim past = DateTime.Now.AddDays(-1).ToString("yyyy/MM/dd HH:mm")
                   For i = 0 To 6
                       ' Each design gets two notes: 101 + 2i with a time a day ahead, and 102 +
                       ' 2i with a time a day past. That makes 14 notes, numbered 101 to 114.
                       Save(101 + 2 * i, "ahead", UI.Numbers(i), 0, 0, ahead)
                       Save(102 + 2 * i, "past", UI.Numbers(i), 0, 0, past)
                   Next
                   UI.Start()
                   For Each note In UI.Notes()
                       Dim number = UI.NoteNumber(note)
                       Dim kept = UI.NoteText(note) = "ahead"
                       ' Only a note whose alarm lies ahead keeps Timer1 running. A past alarm's
                       ' timertime is cleared, which is read here as "".
                       Assert.Equal(kept, CType(UI.Part(note, "Timer1"), Timer).Enabled)
                       Assert.Equal(If(kept, ahead, ""), If(UI.NoteKey(number).GetValue("timertime"), ""))
                   Next
                   Assert.Equal(14, UI.Notes().Length)
               End Sub)
    End Sub

    <Fact>
    Sub DraggingMovesEveryDesignAndTheEditWindowAndSavesPosition()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   For i = 0 To 6
                       Dim note = UI.Paste(f, "drag", UI.Designs(f)(i))
                       For Each part As Control In {note, note.Controls("Label1")}
                           Dim start = note.Location
                           ' Pressing at (10, 10) and moving to (15, 12) with the left button held
                           ' moves the note by (5, 2), from the note or its Label1, and stores the
                           ' new place.
                           UI.Raise(part, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
                           UI.Raise(part, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 15, 12, 0))
                           Assert.Equal(New Point(start.X + 5, start.Y + 2), note.Location)
                           Dim key = UI.NoteKey(UI.NoteNumber(note))
                           Assert.Equal(New Point(start.X + 5, start.Y + 2), New Point(CInt(key.GetValue("LocationX")), CInt(key.GetValue("LocationY"))))
                       Next
                   Next
                   ' The edit window, made directly here, follows the same drag from (50, 50) to
                   ' (55, 52), but it has no subkey to check.
                   Dim edit As New Form8()
                   edit.Location = New Point(50, 50)
                   UI.Raise(edit, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
                   UI.Raise(edit, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 15, 12, 0))
                   Assert.Equal(New Point(55, 52), edit.Location)
               End Sub)
    End Sub

    <Fact>
    Sub PeelingOffRemovesFileAndKeyAndLogs()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   f.ログをとるToolStripMenuItem.PerformClick()
                   For i = 0 To 6
                       Dim note = UI.Paste(f, "はがす" & i, UI.Designs(f)(i))
                       Dim number = UI.NoteNumber(note)
                       ' Closing a note by its menu disposes it and deletes its file and subkey.
                       ' It also logs a 終了日 line followed by the note's text.
                       UI.Menu(note, "この付箋を閉じる")
                       Assert.True(note.IsDisposed)
                       Assert.False(File.Exists(UI.NoteFile(number)))
                       Assert.Null(UI.NoteKey(number))
                       Assert.Matches("\r\n終了日[^\r\n]+\r\nはがす" & i & "\r\n$", File.ReadAllText(UI.LogFile, UI.Cp932))
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub FrontAndBackSetAndClearTopMost()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   For i = 0 To 6
                       Dim note = UI.Paste(f, "front", UI.Designs(f)(i))
                       UI.Menu(note, "最前面に表示")
                       Assert.True(note.TopMost)
                       UI.Menu(note, "最背面に表示")
                       Assert.False(note.TopMost)
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub EditReopensNoteUnderSameNumberDesignAndPosition()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   f.ログをとるToolStripMenuItem.PerformClick()
                   For i = 0 To 6
                       Dim note = UI.Paste(f, "前" & i, UI.Designs(f)(i))
                       Dim number = UI.NoteNumber(note)
                       ' A position other than the pasted one, and a different design chosen in
                       ' the menu, show that the reopened note keeps its own place and design
                       ' rather than the current ones.
                       note.Location = New Point(20 + i, 30)
                       UI.Designs(f)(0).PerformClick()
                       Dim open As Action(Of Form) = Sub(n) UI.Menu(n, "内容の変更")
                       ' There are three ways to open the edit window: the menu item, a double
                       ' click on the note, and a double click on its Label1. Each closes the
                       ' note, and each edit is committed with Form8's Button1.
                       For Each way In {open, Sub(n As Form) UI.Raise(n, "OnDoubleClick", EventArgs.Empty), Sub(n As Form) UI.Raise(n.Controls("Label1"), "OnDoubleClick", EventArgs.Empty)}
                           Dim before = UI.NoteText(note)
                           way(note)
                           Assert.True(note.IsDisposed)
                           Dim edit = Application.OpenForms.OfType(Of Form8).Single()
                           Assert.Equal(before, edit.TextBox1.Text)
                           Assert.False(f.ShowInTaskbar)
                           edit.TextBox1.Text = "後" & i
                           edit.Button1.PerformClick()
                           note = UI.Notes().Last()
                           Assert.IsType(UI.Kinds(i), note)
                           Assert.Equal(number, UI.NoteNumber(note))
                           Assert.Equal(New Point(20 + i, 30), note.Location)
                           Assert.Equal("後" & i, UI.NoteText(note))
                           Assert.Equal("後" & i, File.ReadAllText(UI.NoteFile(number), UI.Cp932))
                       Next
                       ' Only the first of the three edits changed the text, so only it is logged.
                       Dim log = File.ReadAllText(UI.LogFile, UI.Cp932)
                       ' The entry is a 変更日 line, then the old text under （変更前） and the new text
                       ' under （変更後）.
                       Assert.Matches("\r\n変更日[^\r\n]+\r\n（変更前）\r\n前" & i & "\r\n（変更後）\r\n後" & i & "\r\n$", log)
                       ' One entry is added per design, so after design i there are i + 1 entries.
                       Assert.Equal(i + 1, log.Split({"変更日"}, StringSplitOptions.None).Length - 1)
                   Next

                   ' Quitting while the edit window is open keeps the note as it was.
                   UI.Raise(UI.Notes().Last(), "OnDoubleClick", EventArgs.Empty)
                   UI.Restart()
                   Assert.Equal("後6", UI.NoteText(UI.Notes().Last()))
               End Sub)
    End Sub

    <Fact>
    Sub AlarmSetInTimerWindowFiresInThatMinute()
        UI.Run(Sub()
                   Dim f = UI.Start()
                   For i = 0 To 6
                       Dim note = UI.Paste(f, "alarm", UI.Designs(f)(i))
                       Dim key = UI.NoteKey(UI.NoteNumber(note))
                       ' Opening the timer window and closing it without its button leaves no
                       ' timertime.
                       UI.Menu(note, "タイマー")
                       Application.OpenForms.OfType(Of Form10).Single().Close()
                       Assert.Null(key.GetValue("timertime"))

                       ' The value due is read just before the button is pressed. Near the end of
                       ' a minute the test waits 3 seconds, so that both fall in the same minute.
                       If DateTime.Now.Second >= 58 Then UI.Pump(3000)
                       UI.Menu(note, "タイマー")
                       Dim timer = Application.OpenForms.OfType(Of Form10).Single()
                       Dim due = DateTime.Now.ToString("yyyy/MM/dd HH:mm")
                       timer.Button1.PerformClick()
                       Assert.True(timer.IsDisposed)
                       ' This is queued before the pump so that the message box the alarm shows is
                       ' answered with OK.
                       UI.Answer("OK")
                       UI.Pump(600)
                       ' After firing, Label1's tooltip shows the set time, the note is topmost,
                       ' timertime is removed, and one message per design has been shown.
                       Assert.Equal("タイマー設定時間 " & due, CType(UI.Part(note, "ToolTip1"), ToolTip).GetToolTip(note.Controls("Label1")))
                       Assert.True(note.TopMost)
                       Assert.Null(key.GetValue("timertime"))
                       Assert.Equal(i + 1, UI.Said.Count)
                       Assert.Equal("タイマーで設定した時間が来ました。", UI.Said.Last())
                   Next
               End Sub)
    End Sub
End Class
