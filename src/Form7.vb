' Shows one note window whose text, font, position, alarm time and stacking are kept under a
' per-note registry subkey named by Label2.Text. Load sets Label2 from the shared values count,
' all and aika, then uses that name for every registry call and for the text file deleted on
' close. Moving the window saves its location, the context menu switches between topmost and
' desktop-attached, and the edit items hand the note to Form8 and close this window. Timer1 polls
' the stored timertime minute by minute and raises the note when it matches.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class Form7
    Private reg As Microsoft.Win32.RegistryKey

    'SetParentのためAPI
    <DllImport("USER32.DLL", EntryPoint:="FindWindow", CharSet:=CharSet.Auto)> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("USER32.DLL", EntryPoint:="SetParent", CharSet:=CharSet.Auto)> _
    Private Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    '移動時必要
    Private mousePoint As Point

    ''' <summary>
    ''' MouseDown is wired by hand to both the form and Label1, so a drag works even when the label
    ''' covers the grab point; MouseMove is wired through its Handles clause.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.MouseDown, AddressOf Form7_MouseDown
        AddHandler Label1.MouseDown, AddressOf Form7_MouseDown
    End Sub

    Private Sub Form7_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick

        '変更mode(内容変更の場合)
        Dim frm8 As New Form8
        ' These shared values are read back by Load: count = 1 makes Label2 take the name from all
        ' instead of aika, so the note keeps the same registry key.
        count = 1
        all = Label2.Text
        'Form8が表示された後、Form8のonLoadが開始される。
        frm8.Show()
        Me.Close()
    End Sub

    'Form7が読み込まれる時の処理
    Private Sub Form7_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ツールチップ
        ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)

        'フォントの設定があればそのまま設定
        Dim fontname, fontsize As String

        Dim regkey As RegistryKey
        regkey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)
        fontname = regkey.GetValue("fontname")
        fontsize = regkey.GetValue("fontsize")

        ' A missing fontname value leaves the designer font; fontsize is converted only when a
        ' name is present.
        If fontname = "" Then
        Else
            Label1.Font = New Font(fontname, CType(fontsize, Single))
        End If

        'ファイルあった場合処理
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If

        Label1.Text = Form1.TextBox1.Text

        'レジストリに値を作成または開く(開く場合書き込み可能で開く)
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        ' Opened and closed at once only so the subkey exists before later code such as
        ' Timer1_Tick reaches it with OpenSubKey.
        reg.Close()


        '前回の位置にして開ける
        If Form1.TextBox2.Text = "" Then
        Else
            ' Manual is needed, or the start position would replace the Location set next; setting
            ' Location also raises LocationChanged, which writes the position back under the key
            ' named by Label2.
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(CInt(Form1.TextBox2.Text), CInt(Form1.TextBox3.Text))
        End If

        'メニュー設定
        Me.ContextMenuStrip = ContextMenuStrip1


        'デスクトップに張り付かせるかどうか
        IsAeroEnabled()

        If IsAeroEnabled() Then
            SetWindowPos(Me.Handle, 1, 0, 0, 0, 0, 19)
        Else 'デスクトップに張り付く
            '1.フォルダビューの上
            Dim pm As IntPtr = FindWindow(Nothing, "Program Manager")
            '2.フォルダビューの下
            Dim wk As IntPtr = FindWindow("WorkerW", Nothing)
            ' With no visible WorkerW window the note is parented to the Program Manager window,
            ' otherwise to WorkerW, so it stays attached to the desktop layer.
            If IsWindowVisible(wk) = 0 Then
                'デスクトップにICONがある
                SetParent(Me.Handle, pm)
            Else
                'デスクトップにICONがない
                SetParent(Me.Handle, wk)
            End If
        End If

        'タイマーのため
        Dim formno As String = 7

        Dim nowtimestring As String
        Dim timerstring As String

        ' FormName is stored as the string "7" because formno is declared as String.
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.SetValue("FormName", formno)

        If reg.GetValue("timertime") = Nothing Then
        Else
            Dim nowtime As Date
            nowtime = DateTime.Now
            nowtimestring = nowtime.ToString("yyyy/MM/dd HH:mm")
            timerstring = reg.GetValue("timertime")


            ' The text comparison follows time order because both strings use the same zero-padded
            ' yyyy/MM/dd HH:mm layout, so a stored time already past is removed and the timer
            ' never starts.
            If nowtimestring > timerstring Then
                '削除
                reg.DeleteValue("timertime")
                '設定時間を越えている場合
            Else
                Timer1.Start()
            End If
        End If
        reg.Close()
    End Sub

    Private Sub この付箋を閉じるToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click
        '削除
        Dim delname As String = texts & "\" & Label2.Text & ".txt"
        ' The note's text file is found from texts and the Label2 name, the same name used for the
        ' registry subtree removed below.
        System.IO.File.Delete(delname)

        'ログを書くかどうか
        If Form1.ログをとるToolStripMenuItem.Checked Then
            ' The StreamWriter opens in append mode, so each closed note adds a close time and its
            ' text to one shared log.
            Dim logfile As String = loglog & "\" & "log" & ".txt"
            '新しくバッファ作成
            Dim sw As New System.IO.StreamWriter(logfile, True, System.Text.Encoding.GetEncoding(932))

            Dim nowtime As DateTime
            nowtime = DateTime.Now
            'ファイルに書き込む 終了日
            sw.Write(vbNewLine & "終了日")
            sw.Write(nowtime.ToString & vbNewLine)
            sw.Write(Label1.Text & vbNewLine)
            'ファイルを閉じる
            sw.Close()
        Else

        End If
        'レジストリの削除
        Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" & Label2.Text)

        Me.Close()
    End Sub

    'ダブルクリックでFORM8に
    Private Sub Label1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick

        '変更mode(内容変更の場合)
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        'Form8が表示された後、Form8のonLoadが開始される。
        frm8.Show()
        Me.Close()
    End Sub

    'フォームが移動された時の処理 &レジストリの書き込み
    Private Sub Form7_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        locaX = Me.Location.X
        Label3.Text = locaX
        locaY = Me.Location.Y
        Label4.Text = locaY

        'レジストリに値を作成または開く(開く場合書き込み可能で開く)
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)

        ' テキストの書き込み
        reg.SetValue("LocationX", locaX)
        reg.SetValue("LocationY", locaY)

        'レジストリを閉じる
        reg.Close()
    End Sub

    'マウスを動かし、左クリックなら移動する。
    Private Sub Form7_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The press point is in the coordinates of whichever control received it, the form or
        ' Label1.
        mousePoint = New Point(e.X, e.Y)
    End Sub

    Private Sub Form7_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Label1.MouseMove
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            ' Each move shifts the window by the cursor's offset from the press point: pressed at
            ' X = 10 and now at X = 14, Left grows by 4, which puts the grab point back under the
            ' cursor.
            Me.Left += e.X - mousePoint.X
            Me.Top += e.Y - mousePoint.Y
        End If
    End Sub

    'フォントの変更
    Private Sub フォントの変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The chosen font and colour change only Label1 here; nothing is written to the registry,
        ' so the next Load applies the stored fontname and fontsize again.
        Me.FontDialog1.FontMustExist = True
        If Me.FontDialog1.ShowDialog() = DialogResult.OK Then
            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color

        End If
        Me.FontDialog1.Dispose()
    End Sub

    '内容の変更
    Private Sub 内容の変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 内容の変更ToolStripMenuItem.Click

        '変更mode(内容変更の場合)
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        'Form8が表示された後、Form8のonLoadが開始される。
        frm8.Show()
        Me.Close()
    End Sub

    '最前面表示でTopMostをTrue
    Private Sub 最前面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最前面に表示ToolStripMenuItem.Click

        Module1.IsAeroEnabled()
        If IsAeroEnabled() Then
            Me.TopMost = True
        Else
            ' Parent Zero turns the window back into a top-level window so that TopMost can take
            ' effect.
            SetParent(Me.Handle, IntPtr.Zero)
            Me.TopMost = True
        End If

    End Sub

    Private Sub 最背面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click
        Module1.IsAeroEnabled()
        If IsAeroEnabled() Then
            Me.TopMost = False
        Else
            Me.TopMost = False
            '1.フォルダビューの上
            Dim pm As IntPtr = FindWindow(Nothing, "Program Manager")
            '2.フォルダビューの下
            Dim wk As IntPtr = FindWindow("WorkerW", Nothing)
            If IsWindowVisible(wk) = 0 Then
                'デスクトップにICONがある
                SetParent(Me.Handle, pm)
            Else
                'デスクトップにICONがない
                SetParent(Me.Handle, wk)
            End If
        End If
    End Sub

    'タイマー
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim regkey As RegistryKey
        Dim nowtime As Date
        Dim nowtimestring As String
        regkey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" & Label2.Text, True)

        nowtime = DateTime.Now
        nowtimestring = nowtime.ToString("yyyy/MM/dd HH:mm")


        Label5.Text = nowtimestring
        ' When timertime is absent, Label6 ends up empty, which never equals the time string, so
        ' the tick does nothing.
        Label6.Text = regkey.GetValue("timertime")

        'ツールチップ設定
        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Label1, "タイマー設定時間" & " " & Label6.Text)
        End If

        ' The match must be exact to the minute, so a tick must land within that minute for the
        ' alarm to fire.
        If Label5.Text = Label6.Text Then
            ' The timer is stopped before the modal message box so later ticks cannot repeat the
            ' alarm while it is open.
            Timer1.Enabled = False
            'アクティブにして、最前面な移動する
            'deleteしてmsg出す

            Module1.IsAeroEnabled()
            If IsAeroEnabled() Then
                Me.Activate()
                Me.TopMost = True
            Else
                SetParent(Me.Handle, IntPtr.Zero)
                Me.Activate()
                Me.TopMost = True
            End If


            ' Removing the value stops the next Load from restarting the timer for this note.
            regkey.DeleteValue("timertime")
            MsgBox("タイマーで設定した時間が来ました。")

        End If
        regkey.Close()

    End Sub

    Private Sub タイマーToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles タイマーToolStripMenuItem.Click
        Dim frm10 As New Form10
        frm10.Show()
        ' all is set to this note's name and Timer1 starts polling, so a timertime saved under
        ' that key later is picked up on a following tick.
        all = Label2.Text
        Timer1.Start()
    End Sub
End Class
