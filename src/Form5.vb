' Shows one sticky note whose identifier sits in Label2 and names both a registry subkey under the
' current user's application key and a .txt file in the texts folder. Form5_Load restores the
' font, text and position, attaches the window to the desktop, records the form number and starts
' Timer1 when a stored timertime is not yet past. Dragging, moving and the menu items update that
' subkey as they go, and Timer1_Tick compares the stored time with the current minute. The editing
' paths pass the identifier to other forms through the shared values count and all, then close
' this note.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class Form5
    ''' <summary>
    ''' Used for short-lived registry handles; each handler that uses it opens and closes it within
    ''' the same call.
    ''' </summary>
    Private reg As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Cursor offset inside the form, captured at mouse-down and used by Form5_MouseMove while
    ''' dragging.
    ''' </summary>
    Private mousePoint As Point

    'ディスクトップ自動表示のための必要関数群。
    <DllImport("USER32.DLL", CharSet:=CharSet.Auto)> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function
    <DllImport("USER32.DLL", CharSet:=CharSet.Auto)> _
    Private Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Sets count to 1 and all to this note's identifier, the pair Form5_Load reads, before showing
    ''' Form8 and closing this note; Label1_DoubleClick and the edit menu item do the same.
    ''' </summary>
    Private Sub Form5_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub

    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles Me.Load
        ToolTip1 = New ToolTip(Me.components)
        Dim fontname, fontsize As String
        Dim regist As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        '保存しておいたフォントデータが変なデータだと新しい付箋はロードされません。
        '一回デフォルトフォントにしてやればロード可能になります。
        fontname = regist.GetValue("fontname")
        ' fontsize is converted only when fontname is non-empty, so the two values are expected to
        ' be stored together.
        fontsize = regist.GetValue("fontsize")
        If fontname = "" Then

        Else
            Label1.Font = New Font(fontname, CSng(fontsize))
        End If

        ' count chooses where the identifier comes from: 1 takes all, and any other value takes
        ' aika.
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If

        Label1.Text = Form1.TextBox1.Text
        ' CreateSubKey opens the key if it already exists, so this makes sure the subkey is
        ' present before later handlers open it.
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.Close()

        ' An empty TextBox2 keeps the default start position; otherwise TextBox2 and TextBox3
        ' supply X and Y.
        If Form1.TextBox2.Text = "" Then

        Else
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(Form1.TextBox2.Text, Form1.TextBox3.Text)
        End If

        Me.ContextMenuStrip = Me.ContextMenuStrip1

        Dim hWndProgman, hWndWorker As IntPtr

        'デスクトップに埋め込む処理である。
        IsAeroEnabled()
        'OSの検出 デスクトップ処理分岐
        If IsAeroEnabled() = True Then
            'Vista以降はこれでいいかもしれない
            SetWindowPos(Me.Handle, 1, 0, 0, 0, 0, 19)
        Else
            ' When IsAeroEnabled is not True, the note is reparented: to the Program Manager
            ' window if IsWindowVisible returns 0 for the WorkerW window, else to WorkerW.
            hWndProgman = FindWindow(Nothing, "Program Manager")

            'デスクトップアイコンの仮想菅理ウィンドウのハンドル
            hWndWorker = FindWindow("WorkerW", Nothing)

            'デスクトップアイコン非表示判定
            If IsWindowVisible(hWndWorker) = 0 Then
                'アイコン非表示の場合
                '親ウィンドウをデスクトップに設定
                SetParent(Me.Handle, hWndProgman)
            Else
                'アイコン表示の場合
                '親ウィンドウをデスクトップアイコンの仮想菅理ウィンドウに設定
                SetParent(Me.Handle, hWndWorker)
            End If
        End If

        Dim FormName As String
        ' The integer 5 is stored as the string "5" under FormName.
        FormName = 5
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.SetValue("FormName", FormName)
        If reg.GetValue("timertime") = Nothing Then
        Else
            Dim todaytime As String
            todaytime = DateTime.Now.ToString("yyyy/MM/dd HH:mm")
            Dim timertime As String
            timertime = reg.GetValue("timertime")

            ' Both sides are strings in the fixed-width yyyy/MM/dd HH:mm layout, so when the
            ' stored value uses the same layout, text order matches time order. A past time is
            ' deleted, while an equal or later time starts Timer1.
            If todaytime > timertime Then
                reg.DeleteValue("timertime")
            Else
                Timer1.Start()
            End If
        End If
        reg.Close()
    End Sub

    Private Sub この付箋を閉じるToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click
        Dim filepath As String
        ' File.Delete does not throw when the file is already missing.
        filepath = texts + "\" + Label2.Text + ".txt"
        File.Delete(filepath)

        If Form1.ログをとるToolStripMenuItem.Checked = True Then
            Dim logs As String
            Dim dt As DateTime
            logs = loglog + "\" + "log.txt"
            Dim log As System.IO.StreamWriter
            ' Appends to log.txt in code page 932 (Shift_JIS), writing a heading, the current
            ' timestamp and the note text.
            log = New System.IO.StreamWriter(logs, True, System.Text.Encoding.GetEncoding(932))
            dt = DateTime.Now
            log.Write(vbNewLine + "終了日")
            log.Write(dt.ToString + vbNewLine)
            log.Write(Label1.Text + vbNewLine)
            log.Close()
        End If

        ' Removes the note's subkey together with all its values, so nothing about this note is
        ' left in the registry.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" + Label2.Text)
        Me.Close()
    End Sub

    Private Sub Form5_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ' Runs on every position change, including each drag step, and copies the new X and Y to
        ' Label3/Label4 and to the subkey.
        locaX = Location.X
        Label3.Text = locaX
        locaY = Location.Y
        Label4.Text = locaY

        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.SetValue("LocationX", locaX)
        reg.SetValue("LocationY", locaY)

        reg.Close()

    End Sub

    Private Sub Label1_DoubleClick(sender As Object, e As EventArgs) Handles Label1.DoubleClick
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub

    Private Sub Form5_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown, Label1.MouseDown
        mousePoint.X = e.X
        mousePoint.Y = e.Y
    End Sub

    ''' <summary>
    ''' Shifts the form by the distance from the mouse-down point. For example, a press at (10, 5)
    ''' and a move to (14, 2) add 4 to Left and -3 to Top, so the cursor keeps its spot on the form.
    ''' </summary>
    Private Sub Form5_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove, Label1.MouseMove
        If (e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left Then
            Me.Left += e.X - mousePoint.X
            Me.Top += e.Y - mousePoint.Y
        End If
    End Sub

    ''' <summary>
    ''' The chosen font and colour go to Label1 only; nothing here writes them to the registry.
    ''' </summary>
    Private Sub フォントの変更ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        'Fontダイアログを表示する
        FontDialog1.FontMustExist = True
        If FontDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            'ラベルのフォント設定
            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color

        End If
        'ダイアログに使用するオブジェクトの廃棄
        FontDialog1.Dispose()
    End Sub

    Private Sub 内容の変更ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 内容の変更ToolStripMenuItem.Click
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub

    Private Sub 最前面に表示ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 最前面に表示ToolStripMenuItem.Click
        IsAeroEnabled()
        If IsAeroEnabled() = True Then
            Me.TopMost = True
        Else
            ' A zero parent makes the note a top-level window again, leaving the desktop parent
            ' set at load, so that TopMost can take effect.
            SetParent(Me.Handle, 0)
            Me.TopMost = True
        End If
    End Sub

    Private Sub 最背面に表示ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click
        Dim hWndProgman, hWndWorker As IntPtr
        IsAeroEnabled()
        If IsAeroEnabled() = True Then
            Me.TopMost = False
        Else
            ' Restores the same desktop parent choice that Form5_Load makes.
            Me.TopMost = False
            hWndProgman = FindWindow(Nothing, "Program Manager")
            hWndWorker = FindWindow("WorkerW", Nothing)

            If IsWindowVisible(hWndWorker) = 0 Then
                SetParent(Me.Handle, hWndProgman)
            Else
                SetParent(Me.Handle, hWndWorker)
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' On each tick, the current minute in yyyy/MM/dd HH:mm form goes to Label5 and the stored
        ' timertime goes to Label6.
        Dim regs As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" + Label2.Text, True)
        Dim todaytime As String
        Dim nowtime As DateTime = DateTime.Now
        todaytime = nowtime.ToString("yyyy/MM/dd HH:mm")
        Label5.Text = todaytime
        Label6.Text = regs.GetValue("timertime")

        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Label1, "タイマー設定時間 " + Label6.Text)
        End If


        ' Fires only while the current minute string exactly equals the stored one. It then stops
        ' Timer1, brings the note to the front and deletes timertime, so a reload will not restart
        ' the timer.
        If Label5.Text = Label6.Text Then
            Timer1.Enabled = False
            IsAeroEnabled()
            'タスクスイッチャーから最前面化及びアクティブ化する。
            If IsAeroEnabled() = True Then
                Me.Activate()
                Me.TopMost = True
            Else
                SetParent(Me.Handle, 0)
                Me.Activate()
                Me.TopMost = True
            End If

            regs.DeleteValue("timertime")
            MsgBox("タイマーで設定した時間が来ました。")
        End If
        regs.Close()
    End Sub

    Private Sub タイマーToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles タイマーToolStripMenuItem.Click
        Dim frm10 As New Form10
        frm10.Show()
        ' Timer1 starts at once, so Timer1_Tick reads whatever timertime is stored under this
        ' note's subkey.
        all = Label2.Text

        Timer1.Start()
    End Sub
End Class
