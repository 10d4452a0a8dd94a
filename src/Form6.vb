' Shows a desktop note whose text comes from Form1.TextBox1 and whose name, held in Label2, picks
' a subkey under the current user's Software key. Load restores font, position and desktop layer,
' stores FormName 6 in that subkey, and starts Timer1 when a "timertime" value is not yet past.
' LocationChanged keeps LocationX/LocationY in that subkey current. Editing hands the note name to
' Form8 through the shared count and all variables, then closes this form. Closing the note
' deletes its text file, may append to a log, and removes its subkey.
Imports Microsoft.Win32

Public Class Form6

    ''' <summary>
    ''' Reused by Load and LocationChanged; each use opens the note's subkey and closes it again.
    ''' </summary>
    Dim reg As RegistryKey

    ''' <summary>
    ''' Cursor position inside the form at mouse-down; MouseMove moves the form by the cursor's
    ''' offset from it.
    ''' </summary>
    Dim mousePoint As Point

    Private Declare Auto Function FindWindow Lib "USER32.DLL" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Auto Function SetParent Lib "USER32.DLL" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr

    Private Sub Form6_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim frm8 As New Form8
        ' Setting count to 1 and all to this note's name before showing Form8 is how the note's
        ' identity is passed on, since Form8 gets no arguments.
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub

    Private Sub Form6_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '変数宣言
        ToolTip1 = New ToolTip(Me.components)
        Dim regRoot As RegistryKey
        Dim fontname, fontsize As String

        regRoot = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        Dim FormName As String
        fontname = regRoot.GetValue("fontname")
        fontsize = regRoot.GetValue("fontsize")
        ' An empty fontname leaves the designer font on Label1.
        If fontname = "" Then
        Else
            Label1.Font = New System.Drawing.Font(fontname, fontsize)
        End If

        ' Load uses the same pair: count 1 takes the note name from all, anything else takes it
        ' from aika.
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If


        '付箋の内容を表示
        Label1.Text = Form1.TextBox1.Text
        'レジストリの中身
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.Close()

        '座標が代入されていれば移動
        If Form1.TextBox2.Text = "" Then
        Else
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(Form1.TextBox2.Text, Form1.TextBox3.Text)
        End If

        '右クリックを使用可にする
        Me.ContextMenuStrip = Me.ContextMenuStrip1

        'Windows7か否か
        IsAeroEnabled()
        'ビスタ↑
        If IsAeroEnabled() = True Then
            SetWindowPos(Me.Handle, 1, 0, 0, 0, 0, 19)
            'XP以下
        Else
            Dim WorkerW As IntPtr
            Dim PM As IntPtr
            PM = FindWindow(Nothing, "Program Manager")
            WorkerW = FindWindow("WorkerW", Nothing)
            '確認
            If IsWindowVisible(WorkerW) = 0 Then
                SetParent(Me.Handle, PM)
            Else
                SetParent(Me.Handle, WorkerW)
            End If
        End If
        ' FormName is a String, so the value stored is the text "6".
        FormName = 6
        '実体が6であることをレジストリに保存
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.SetValue("FormName", FormName)

        'タイマー
        If reg.GetValue("timertime") = Nothing Then
        Else
            Dim TimerStr As String
            Dim TimerStr2 As String
            Dim DTime As DateTime = DateTime.Now

            TimerStr = DTime.ToString("yyyy/MM/dd HH:mm")
            TimerStr2 = reg.GetValue("timertime")

            Label5.Text = TimerStr

            ' Both strings use the zero-padded "yyyy/MM/dd HH:mm" layout, ordered from year to
            ' minute, so the string that sorts higher is the later time. A past time is cleared to
            ' "" rather than started.
            If TimerStr > TimerStr2 Then
                '期間が過ぎていたとき
                Dim noteKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" + Label2.Text, True)
                noteKey.SetValue("timertime", "")
                noteKey.Close()
            Else
                Timer1.Start()
            End If
        End If
        reg.Close()

    End Sub

    Private Sub この付箋を閉じるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click

        '付箋のテキスト削除
        Dim sakujotxt As String
        ' Each note's text lives in the texts folder as a file named after the note.
        sakujotxt = texts + "\" + Label2.Text + ".txt"
        Call System.IO.File.Delete(sakujotxt)

        If Form1.ログをとるToolStripMenuItem.Checked = True Then

            Dim LogFile As String
            Dim nowtime As DateTime

            LogFile = loglog + "\" + "log.txt"

            ' Opens the log in append mode with code page 932.
            Dim sw As New System.IO.StreamWriter _
            (LogFile, True, System.Text.Encoding.GetEncoding(932))

            '現在日時取得
            nowtime = DateTime.Now

            sw.Write(vbCrLf + "終了日")
            sw.Write(nowtime.ToString() + vbCrLf)
            sw.Write(Label1.Text + vbCrLf)

            sw.Close()

        End If

        ' Deletes the whole subkey with all its values, so nothing of this note is restored later.
        Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" + Label2.Text)

        Me.Close()

    End Sub

    Private Sub Form6_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        locaX = Me.Location.X
        Label3.Text = locaX
        locaY = Me.Location.Y
        Label4.Text = locaY

        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.SetValue("LocationX", locaX)
        reg.SetValue("LocationY", locaY)
        reg.Close()
    End Sub

    Private Sub Label1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()

    End Sub

    Private Sub Form6_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseMove, MyBase.MouseMove
        ' Only moves while the left button is held. Mouse-down at (10,10) and a move to (15,12)
        ' shift the form 5 right and 2 down.
        If (e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left Then
            Me.Left = Me.Left + (e.X - mousePoint.X)
            Me.Top = Me.Top + (e.Y - mousePoint.Y)
        End If
    End Sub

    Private Sub Form6_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseDown, MyBase.MouseDown
        mousePoint = New Point(e.X, e.Y)
    End Sub

    ''' <summary>
    ''' Font and colour chosen here apply only to Label1 and are not written to the registry.
    ''' </summary>
    Private Sub フォントの変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FontDialog1.FontMustExist = True
        If FontDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color
        End If
        FontDialog1.Dispose()
    End Sub

    Private Sub 内容の変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 内容の変更ToolStripMenuItem.Click
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub

    Private Sub 最前面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最前面に表示ToolStripMenuItem.Click
        'Windows7か否か
        IsAeroEnabled()
        'ビスタ↑
        If IsAeroEnabled() = True Then
            Me.TopMost = True
            'XP以下
        Else
            ' Detaching from the desktop parent lets TopMost lift the note above other windows.
            SetParent(Me.Handle, 0)
            Me.TopMost = True
        End If
    End Sub

    Private Sub 最背面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click
        'Windows7か否か
        IsAeroEnabled()
        'ビスタ↑
        If IsAeroEnabled() = True Then
            Me.TopMost = False
            'XP以下
        Else
            ' Re-parents to the desktop window exactly as Load does.
            Me.TopMost = False
            Dim WorkerW As IntPtr
            Dim PM As IntPtr
            PM = FindWindow(Nothing, "Program Manager")
            WorkerW = FindWindow("WorkerW", Nothing)
            '確認
            If IsWindowVisible(WorkerW) = 0 Then
                SetParent(Me.Handle, PM)
            Else
                SetParent(Me.Handle, WorkerW)
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Opened writable each tick because a matching time deletes the timertime value.
        Dim noteKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" + Label2.Text, True)
        Dim DTime As DateTime = DateTime.Now
        Dim TimerStr As String
        TimerStr = DTime.ToString("yyyy/MM/dd HH:mm")


        Label5.Text = TimerStr
        Label6.Text = noteKey.GetValue("timertime")

        ' The tooltip is set only when a time is stored.
        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Label1, "タイマー設定時間 " + Label6.Text)
        End If

        ' Exact string equality, so this fires only during the matching minute. The timer is
        ' stopped and the value deleted so the alert shows once.
        If Label5.Text = Label6.Text Then
            Timer1.Enabled = False
            'Windows7か否か
            IsAeroEnabled()
            'ビスタ↑
            If IsAeroEnabled() = True Then
                Me.Activate()
                Me.TopMost = True
                'XP以下
            Else
                SetParent(Me.Handle, 0)
                Me.Activate()
                Me.TopMost = True
            End If
            noteKey.DeleteValue("timertime")
            MsgBox("タイマーで設定した時間が来ました。")
        End If
        noteKey.Close()
    End Sub

    Private Sub タイマーToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles タイマーToolStripMenuItem.Click
        Dim frm10 As New Form10
        frm10.Show()
        ' Starting Timer1 at once means each tick rereads timertime from the registry, so a time
        ' written while Form10 is open is picked up.
        all = Label2.Text

        Timer1.Start()

    End Sub

End Class
