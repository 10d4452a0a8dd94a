' Shows one sticky note whose settings live under a per-note registry subkey named after the note
' id in Label2. Form2_Load picks the id, copies the text from Form1, applies the saved font and
' position, and sends the window to the back of the desktop. Moves are written back to the
' registry as they happen. Timer1 compares the current minute with a stored "timertime" value and
' raises the note when they match. Editing or reopening goes through the shared variables count
' and all, which Load reads again when a note opens.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Class Form2
    ''' <summary>
    ''' Each handler that uses this field opens the note's subkey and closes it before returning.
    ''' </summary>
    Private reg As RegistryKey

    Public Const GW_HWNDLAST As Integer = 1

    <DllImport("USER32.DLL", EntryPoint:="FindWindow", CharSet:=CharSet.Auto)> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("USER32.DLL", EntryPoint:="SetParent", CharSet:=CharSet.Auto)> _
    Private Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    Public Declare Function GetWindow Lib "user32.dll" (ByVal hWnd As Integer, ByVal uCmd As Integer) As Integer

    ''' <summary>
    ''' The form and Label1 share one MouseDown handler, and Form2_MouseMove handles both, so the
    ''' note can be dragged from either surface.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.MouseDown, AddressOf Form2_MouseDown
        AddHandler Label1.MouseDown, AddressOf Form2_MouseDown
    End Sub

    ''' <summary>
    ''' Passes this note's id through all, with count = 1, before showing Form8 and closing; Load
    ''' uses the same pair to choose Label2's id.
    ''' </summary>
    Private Sub Form2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim frm8 As New Form8

        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub
    Private Sub Form2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ToolTip1 = New ToolTip(Me.components)

        Dim FormName As String
        Dim FontName As String
        Dim FontSize As String
        Dim regRoot As RegistryKey

        ' The key is opened writable. A missing "fontname" comes back as Nothing, which VB treats
        ' as equal to "", so the designer font stays.
        regRoot = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        FontName = regRoot.GetValue("fontname")
        FontSize = regRoot.GetValue("fontsize")
        If FontName = "" Then
        Else
            Label1.Font = New Font(FontName, FontSize)
        End If


        ' When count is 1, the id comes from all, as set by the edit handlers; otherwise it comes
        ' from aika.
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If

        Label1.Text = Form1.TextBox1.Text

        ' CreateSubKey makes sure the note's key exists before anything below writes to it.
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.Close()

        Dim hWndProgman As IntPtr
        Dim hWndWorker As IntPtr


        ' An empty TextBox2 leaves the default start position; otherwise the text in TextBox2 and
        ' TextBox3 is converted implicitly to the X and Y coordinates.
        If Form1.TextBox2.Text = "" Then
        Else
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(Form1.TextBox2.Text, Form1.TextBox3.Text)
        End If
        Me.ContextMenuStrip = ContextMenuStrip1

        IsAeroEnabled()
        ' With Aero, SetWindowPos uses insert-after 1 (HWND_BOTTOM) and flags 19 = NOSIZE 1 +
        ' NOMOVE 2 + NOACTIVATE 16. Without Aero, the window is reparented into the desktop: into
        ' WorkerW when it is visible, otherwise into Program Manager.
        If IsAeroEnabled() Then
            SetWindowPos(Me.Handle, 1, 0, 0, 0, 0, 19)
        Else
            hWndProgman = FindWindow(Nothing, "Program Manager")
            hWndWorker = FindWindow("WorkerW", Nothing)
            If IsWindowVisible(hWndWorker) = 0 Then
                SetParent(Me.Handle, hWndProgman)
            Else
                SetParent(Me.Handle, hWndWorker)
            End If
        End If


        '最背面設定

        FormName = 2
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" + Label2.Text)
        reg.SetValue("FormName", FormName)

        Dim nowtime As Date
        Dim todaytime As String


        ' Both strings are fixed-width and zero-padded as "yyyy/MM/dd HH:mm", so ordinal
        ' comparison follows time order. A past time is deleted; the current or a future minute
        ' restarts Timer1.
        If reg.GetValue("timertime") = Nothing Then
        Else

            nowtime = DateTime.Now
            todaytime = nowtime.ToString("yyyy/MM/dd HH:mm")
            Dim timertime As String
            timertime = reg.GetValue("timertime")
            If todaytime > timertime Then
                reg.DeleteValue("timertime")
            Else
                Timer1.Start()
            End If
        End If
        reg.Close()

    End Sub

    ''' <summary>
    ''' Deletes the note's text file, appends a log entry in code page 932 if logging is checked,
    ''' then removes the whole registry subtree. The log uses Label1.Text, so it must run before
    ''' Close.
    ''' </summary>
    Private Sub この付箋を閉じるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click
        Dim del As String
        del = texts + "\" + Label2.Text + ".txt"
        File.Delete(del)
        If Form1.ログをとるToolStripMenuItem.Checked Then
            Dim logfile As String
            logfile = loglog + "\log.txt"
            Dim nowtime As Date
            Dim sw1 As New StreamWriter(logfile, True, System.Text.Encoding.GetEncoding(932))
            nowtime = DateTime.Now
            sw1.Write(vbCrLf + "終了日")
            sw1.Write(nowtime.ToString() + vbCrLf)
            sw1.Write(Label1.Text + vbCrLf)
            sw1.Close()
        End If
        Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" + Label2.Text)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every move, including the drag steps, and saves the position immediately so the next
    ''' Load can restore it.
    ''' </summary>
    Private Sub Form2_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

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
    ''' <summary>
    ''' Holds the press point in the coordinates of the control that was clicked.
    ''' </summary>
    Private mousePoint As Point
    Private Sub Form2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        mousePoint = New Point(e.X, e.Y)
    End Sub

    ''' <summary>
    ''' Adds the pointer's offset from the press point on each move. For example, pressed at (10,5)
    ''' and now at (14,8), the note moves 4 right and 3 down.
    ''' </summary>
    Private Sub Form2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseMove, Me.MouseMove
        '左ボタンが押されている場合

        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            'マウスが動いた場合、フォームをドラッグ中の位置に反映する
            Me.Left = Me.Left + (e.X - mousePoint.X)
            Me.Top = Me.Top + (e.Y - mousePoint.Y)
        End If
    End Sub

    Private Sub フォントの変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The dialog is disposed after each use.
        FontDialog1.FontMustExist = True
        If FontDialog1.ShowDialog() = DialogResult.OK Then
            'OKボタンがクリックされたとき、選択されたフォントと色を表示する
            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color
        End If
        'リソースを解放する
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

        IsAeroEnabled()
        If IsAeroEnabled() Then
            TopMost = True
        Else
            ' SetParent with 0 detaches the window from the desktop parent so that TopMost can
            ' take effect.
            SetParent(Me.Handle, 0)
            TopMost = True
        End If


    End Sub

    Private Sub 最背面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click
        IsAeroEnabled()
        If IsAeroEnabled() Then
            TopMost = False
        Else
            TopMost = False

            ' Repeats the WorkerW or Program Manager choice from Load.
            Dim hWndProgman As IntPtr = FindWindow(Nothing, "Program Manager")
            Dim hWndWorker As IntPtr = FindWindow("WorkerW", Nothing)
            If IsWindowVisible(hWndWorker) = 0 Then
                SetParent(Me.Handle, hWndProgman)
            Else
                SetParent(Me.Handle, hWndWorker)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows Form10 with the note id in all, then starts Timer1, which reads "timertime" from the
    ''' registry on every tick.
    ''' </summary>
    Private Sub タイマーToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles タイマーToolStripMenuItem.Click

        Dim frm10 As New Form10
        frm10.Show()
        all = Label2.Text


        Timer1.Start()

    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim todaytime As String
        Dim nowtime As Date
        Dim reg1 As RegistryKey

        ' Opened writable so the value can be deleted once it fires.
        reg1 = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" + Label2.Text, True)

        nowtime = DateTime.Now
        todaytime = nowtime.ToString("yyyy/MM/dd HH:mm")
        Label5.Text = todaytime
        Label6.Text = reg1.GetValue("timertime")


        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Label1, "タイマー設定時間 " + Label6.Text)
        End If

        ' The match is at minute precision and needs a tick to land within that minute. On a
        ' match, the timer stops, the note is raised, and the value is deleted so it cannot fire
        ' again.
        If Label5.Text = Label6.Text Then
            Timer1.Enabled = False
            IsAeroEnabled()
            If IsAeroEnabled() Then
                Activate()
                TopMost = True
            Else
                SetParent(Me.Handle, 0)
                Activate()
                TopMost = True
            End If


            reg1.DeleteValue("timertime")

            MsgBox("タイマーで設定した時間が来ました。")

        End If
        reg1.Close()

    End Sub
End Class
