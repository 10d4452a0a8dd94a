' Shows one sticky note window. On load it restores the note's font, number, text and position,
' sinks itself to the desktop layer and re-arms any pending reminder timer. The note number in
' Label2 ties everything together: it names the registry subkey under Software\ねこまみれふせん and the
' text file, and it is passed to Form8 through the shared count and all variables. The moving,
' layering and timer handlers each open that subkey, read or write it, and close it again. Closing
' the note deletes its file and its registry subtree.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class Form9

    Public Sub New()
        InitializeComponent()
        ' Both the form and Label1 record the grab point. The label covers much of the form, so a
        ' press on it must also be able to start a drag.
        AddHandler Me.MouseDown, AddressOf Form9_MouseDown
        AddHandler Label1.MouseDown, AddressOf Form9_MouseDown
    End Sub

    Private Sub Form9_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        'ダブルクリックしたとき内容の変更画面にする
        Dim f As New Form8
        ' Setting count to 1 makes the next Load take the note number from all instead of aika, so
        ' the edited note keeps its number.
        count = 1
        all = Label2.Text
        f.Show()
        Me.Close()

    End Sub
    '変数宣言
    Dim reg As RegistryKey
    Private Declare Auto Function FindWindow Lib "USER32.DLL" Alias "FindWindow" ( _
        ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    Private Declare Auto Function SetParent Lib "USER32.DLL" Alias "SetParent" ( _
        ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr

    Private Sub Form9_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)

        '*********************************************************************
        'Form8でフォントの設定をしていればその値をレジストリから読み込み、フォントの設定を行う。
        '*********************************************************************
        Dim strfont As String
        Dim strsize As String

        Dim keyCU As RegistryKey
        keyCU = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        ' GetValue returns Nothing for a value that was never saved, and Nothing compares equal to
        ' "" below, so the designer font is kept.
        strfont = keyCU.GetValue("fontname")
        strsize = keyCU.GetValue("fontsize")
        If strfont = "" Then
        Else
            Label1.Font = New Font(strfont, strsize)
        End If


        ' For example, with count = 1 and all = "3", Label2 becomes "3". Otherwise the number
        ' comes from aika.
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If

        'Labelにテキストファイルの内容をコピーする
        Label1.Text = Form1.TextBox1.Text
        '***************************
        '*ここにレジストリを読み込む*
        '***************************
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.Close()
        'レジストリを読み込む
        'レジストリに保存されているFormの位置座標を得る
        If Form1.TextBox2.Text = "" Then
        Else
            'Formの位置座標を設定する
            Me.StartPosition = FormStartPosition.Manual
            ' The text box strings are converted to Integer coordinates. Label2 is already set by
            ' this point, so the LocationChanged handler this triggers writes to this note's
            ' subkey.
            Me.Location = New Point(Form1.TextBox2.Text, Form1.TextBox3.Text)

        End If
        'コンテキストメニュー互換性
        Me.ContextMenuStrip = ContextMenuStrip1
        '*********************************************************************
        '指定した状態かどうか分岐
        '*********************************************************************
        IsAeroEnabled()
        If (IsAeroEnabled() = True) Then
            Const HWND_BOTTOM As Int32 = 1
            Const SWP_NOSIZE As Int32 = 1
            Const SWP_NOMOVE As Int32 = 2
            Const SWP_NOREACTIVE As Int32 = &H10
            ' The flags combine to 1 Or 2 Or &H10 = &H13. This drops the window to the bottom of
            ' the z-order without resizing, moving or activating it.
            SetWindowPos(Me.Handle, HWND_BOTTOM, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_NOREACTIVE)

        Else
            'レガシーテーマの場合

            Dim hwndProgMan As IntPtr, hwndWorker As IntPtr

            hwndProgMan = FindWindow(Nothing, "Program Manager")
            hwndWorker = FindWindow("WorkerW", Nothing)
            ' On the legacy path the note becomes a child of a desktop window. WorkerW is used
            ' when it is visible, and Program Manager is used otherwise, so the note stays behind
            ' ordinary windows.
            If (IsWindowVisible(hwndWorker) = 0) Then
                SetParent(Me.Handle, hwndProgMan)
            Else
                SetParent(Me.Handle, hwndWorker)
            End If
        End If
        Dim FormName As String
        FormName = 9
        '*********************************************************************
        '付箋に番号をつける
        '********************************************************************
        'レジストリを操作する
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        '自分の番号を書き込む
        reg.SetValue("FormName", FormName)
        'タイマー設定されている場合はタイマーを再スタートする
        If reg.GetValue("timertime") = Nothing Then
        Else
            Dim strDate, strTimer2 As String
            Dim nowtime As Date

            nowtime = Date.Now
            strDate = nowtime.ToString("yyyy/MM/dd HH:mm")
            strTimer2 = reg.GetValue("timertime")
            ' This is a text comparison. It follows time order only while timertime uses the same
            ' year-first, fixed-width pattern as strDate. A reminder that has already passed is
            ' deleted instead of re-armed.
            If strDate > strTimer2 Then
                reg.DeleteValue("timertime")
            Else
                ' Each tick re-reads timertime and fires when the current minute matches it.
                Timer1.Start()
            End If

        End If
        reg.Close()


    End Sub

    Private Sub この付箋を閉じるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click
        '********************************************************************************************
        'パーソナルディレクトリのtextdata\付箋番号.txtを削除する
        '********************************************************************************************
        Dim strPath As String
        strPath = texts & "\" & Label2.Text & ".txt"
        System.IO.File.Delete(strPath)
        '*****************************
        '**付箋を閉じた時間をログに記録
        '**日本語の場合
        '*****************************
        Dim strTime As DateTime

        If Form1.ログをとるToolStripMenuItem.Checked = True Then
            ' The log is opened in append mode with code page 932 (Shift_JIS), so entries from
            ' every closed note build up in one log.txt.
            Dim objWriter As New System.IO.StreamWriter(loglog & "\" & "log.txt", True, System.Text.Encoding.GetEncoding(932))
            strTime = DateTime.Now()
            objWriter.Write(vbCrLf & "終了日")
            objWriter.Write(strTime.ToString & vbCrLf)
            objWriter.Write(Label1.Text & vbCrLf)
            objWriter.Close()
        Else : End If
        ' The whole subkey goes, including position, timer and FormName. A note number that is
        ' reused later starts from empty values.
        Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" & Label2.Text)
        Me.Close()
    End Sub

    Private Sub Label1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick
        'ダブルクリックしたとき内容の変更画面にする
        Dim f As New Form8
        count = 1
        all = Label2.Text
        f.Show()
        Me.Close()
    End Sub

    Private Sub Form9_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged


        '*******************************************************
        'フォームの位置座標を変数に代入→レジストリに保存
        '*******************************************************

        locaX = Me.Location.X
        Label3.Text = locaX
        locaY = Me.Location.Y
        Label4.Text = locaY
        'レジストリを操作する
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        'レジストリに保存
        reg.SetValue("LocationX", locaX)
        reg.SetValue("LocationY", locaY)
        reg.Close()
    End Sub

    Private Sub Form9_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        mousePoint = New Point(e.X, e.Y)
    End Sub

    ''' <summary>
    ''' Handles both the form and Label1, matching the two MouseDown registrations, so dragging
    ''' works wherever the press began.
    ''' </summary>
    Private Sub Form9_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Label1.MouseMove
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            'マウスポインタの位置をスクリーン座標にし、Formの位置を移動する
            Me.Left += e.X - Me.mousePoint.X
            Me.Top += e.Y - Me.mousePoint.Y
        End If
    End Sub

    Dim mousePoint As Point
    Private Sub フォントの変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FontDialog1.FontMustExist = True
        If FontDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color
        End If
        FontDialog1.Dispose()
    End Sub

    Private Sub 内容の変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 内容の変更ToolStripMenuItem.Click
        Dim f As New Form8
        count = 1
        all = Label2.Text
        f.Show()
        Me.Close()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub 最前面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最前面に表示ToolStripMenuItem.Click
        '*********************************************************************
        '付箋を最前面に表示する
        '* TopMost = True
        '*********************************************************************
        IsAeroEnabled()
        If (IsAeroEnabled() = True) Then
            TopMost = True
        Else
            ' On the legacy path the note is still a desktop child, so it is detached from its
            ' parent first. Without this, TopMost could not lift it above other windows.
            SetParent(Me.Handle, IntPtr.Zero)
            TopMost = True
        End If
    End Sub

    Private Sub 最背面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click
        '*********************************************************************
        '付箋を最背面に表示する
        '*  TopMost = False
        '*********************************************************************
        IsAeroEnabled()
        If (IsAeroEnabled() = True) Then
            TopMost = False
        Else
            TopMost = False
            Dim hwndProgMan As IntPtr, hwndWorker As IntPtr

            hwndProgMan = FindWindow(Nothing, "Program Manager")
            hwndWorker = FindWindow("WorkerW", Nothing)
            If (IsWindowVisible(hwndWorker) = 0) Then
                SetParent(Me.Handle, hwndProgMan)
            Else
                SetParent(Me.Handle, hwndWorker)
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim keyCU As RegistryKey
        Dim strDate As String
        Dim nowtime As Date
        'レジストリを操作する
        keyCU = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" & Label2.Text, True)
        nowtime = Date.Now
        strDate = nowtime.ToString("yyyy/MM/dd HH:mm")
        Label5.Text = strDate
        ' Label5 and Label6 keep the current minute and the target minute as text, and the
        ' comparison below works on those labels.
        Label6.Text = keyCU.GetValue("timertime")
        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Me.Label1, "タイマー設定時間 " & Label6.Text)
        End If

        ' Matching is exact to the minute, in the same "yyyy/MM/dd HH:mm" format written at Load.
        If Label5.Text = Label6.Text Then
            ' The timer is stopped before the modal MsgBox, so further ticks cannot repeat the
            ' alert while it is open.
            Timer1.Enabled = False
            '*********************************************************************
            '時間が来た場合に最前面に表示する
            '*  TopMost = True
            '*********************************************************************
            IsAeroEnabled()
            If (IsAeroEnabled() = True) Then
                Me.Activate()
                TopMost = True
            Else
                ' The note leaves the desktop parent first, as in the bring-to-front menu, so that
                ' Activate and TopMost can raise it.
                SetParent(Me.Handle, IntPtr.Zero)
                Me.Activate()
                TopMost = True
            End If

            ' Removing timertime means a later Load finds no reminder and does not restart Timer1.
            keyCU.DeleteValue("timertime")
            MsgBox("タイマーで設定した時間が来ました。")

        Else
        End If
        keyCU.Close()
    End Sub

    Private Sub タイマーToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles タイマーToolStripMenuItem.Click

        'タイマー設定フォームを表示する
        Dim f As New Form10
        f.Show()
        ' The note number is placed in the shared all variable before Form10 is used.
        all = Label2.Text
        ' The timer starts right away. Ticks show the target time as a tooltip once timertime
        ' exists in this note's subkey.
        Timer1.Start()

    End Sub

End Class
