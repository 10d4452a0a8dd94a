' Shows one sticky note whose identity is the text in Label2, which names a subkey under the
' application's HKCU registry key holding its font, position, form type and optional alarm time.
' Load picks that identity from the shared variables count, all and aika, restores font and
' position, then either lowers the window or parents it to the desktop shell window, depending on
' IsAeroEnabled. Moving the window writes its position back to the same subkey, and closing the
' note deletes its text file and the whole subkey. Editing hands off to Form8 by setting count to
' 1 and all to the note's identity before this form closes.
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing

Public Class Form4

    Private reg As RegistryKey
    Private mousePoint As Point

    Private Declare Auto Function FindWindow Lib "USER32.DLL" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr


    Private Declare Auto Function SetParent Lib "USER32.DLL" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr


    Private Sub Form4_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick

        Dim frm8 As New Form8
        ' Form8 reads count and all, so both must be set before Show; the same three steps appear
        ' in Label1_DoubleClick and the edit menu item.
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()

    End Sub


    Private Sub Form4_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)

        Dim fontname As String
        Dim fontsize As String
        Dim regsub As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        fontname = regsub.GetValue("fontname")
        fontsize = regsub.GetValue("fontsize")

        ' An empty font name leaves the designer font in place, so fontsize is only converted when
        ' a name is stored.
        If fontname = "" Then

        Else
            Label1.Font = New System.Drawing.Font(fontname, fontsize)

        End If

        ' A count of 1 reopens an existing note under the identity in all; any other value takes
        ' the new identity in aika.
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If

        Label1.Text = Form1.TextBox1.Text

        ' The subkey is created before the font is read for later loads and before LocationChanged
        ' can fire from the Location assignment below.
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.Close()

        ' An empty TextBox2 keeps the default start position; otherwise TextBox2 and TextBox3 must
        ' hold integers or CInt throws.
        If Form1.TextBox2.Text = "" Then

        Else
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(CInt(Form1.TextBox2.Text), CInt(Form1.TextBox3.Text))
        End If

        Me.ContextMenuStrip = ContextMenuStrip1

        Call IsAeroEnabled()

        If IsAeroEnabled() = True Then
            SetWindowPos(Me.Handle, 1, 0, 0, 0, 0, 19)

        Else

            ' Without Aero the note is made a child of the shell's desktop window: WorkerW when it
            ' is visible, otherwise Program Manager.
            Dim HWNDtop As IntPtr = FindWindow(Nothing, "Program Manager")

            Dim HWNDback As IntPtr = FindWindow("WorkerW", Nothing)

            If IsWindowVisible(HWNDback) = 0 Then
                SetParent(Me.Handle, HWNDtop)
            Else
                SetParent(Me.Handle, HWNDback)
            End If
        End If


        Dim formsName As String = 4
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.SetValue("FormName", formsName)


        ' A missing timertime value reads as Nothing, so no timer is started.
        If reg.GetValue("timertime") = Nothing Then

        Else

            Dim DateTimeNow As System.DateTime = DateTime.Now
            Dim timertimeNOW1 As String = DateTimeNow.ToString("yyyy/MM/dd HH:mm")

            Dim timertime As String = reg.GetValue("timertime")


            ' Both sides use the zero-padded year-first format, so ordinal string order matches
            ' time order; a past time is deleted, while an equal or later time starts polling.
            If timertimeNOW1 > timertime Then
                reg.DeleteValue("timertime")

            Else
                Timer1.Start()

            End If

        End If
        reg.Close()

    End Sub


    Private Sub この付箋を閉じるToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click

        Dim filename As String = texts & "\" & Label2.Text & ".txt"
        System.IO.File.Delete(filename)
        If Form1.ログをとるToolStripMenuItem.Checked = True Then

            Dim logfile As String = loglog & "\log.txt"

            Dim sw As StreamWriter
            ' The log is appended in code page 932 and, after a blank line, the "終了日" label, each
            ' entry records the closing time and the note text.
            sw = New StreamWriter(logfile, True, Encoding.GetEncoding(932))

            Dim DateTimeNow1 As System.DateTime = DateTime.Now

            sw.Write(vbCrLf & "終了日")
            sw.Write(DateTimeNow1.ToString & vbCrLf)
            sw.Write(Label1.Text + vbCrLf)
            sw.Close()
        End If

        ' Removing the whole subtree drops the font, position, form type and any pending timer
        ' together, after the note's text file is deleted.
        Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" & Label2.Text)
        Me.Close()


    End Sub


    Private Sub Label1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick

        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()

    End Sub


    Private Sub Form4_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Label1.MouseMove

        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then

            ' e.X and e.Y are relative to whichever control raised the event, and Form4_MouseDown
            ' stores the grab point in the same coordinates, so the window moves by the pointer's
            ' offset from that point.
            Me.Left += (e.X - mousePoint.X)
            Me.Top += (e.Y - mousePoint.Y)

        End If
    End Sub


    Private Sub フォントの変更ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)

        FontDialog1.FontMustExist = True

        Dim ret As DialogResult = FontDialog1.ShowDialog()

        If ret = Windows.Forms.DialogResult.OK Then

            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color

        End If

        ' The dialog is disposed after every use, whether or not the user pressed OK.
        FontDialog1.Dispose()

    End Sub


    Private Sub Form4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, Label1.MouseDown

        mousePoint = New Point(e.X, e.Y)

    End Sub


    Private Sub Form4_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

        locaX = Location.X
        Label3.Text = locaX
        locaY = Location.Y
        Label4.Text = locaY

        ' This runs on each position change during a drag, so the registry is rewritten on each
        ' step, and locaX and locaY also keep the latest position.
        reg = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.SetValue("LocationX", locaX)
        reg.SetValue("LocationY", locaY)
        reg.Close()
    End Sub


    Private Sub 内容の変更ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 内容の変更ToolStripMenuItem.Click
        Dim frm8 As New Form8
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub


    Private Sub 最前面に表示ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 最前面に表示ToolStripMenuItem.Click

        Call IsAeroEnabled()

        If IsAeroEnabled() = True Then

            Me.TopMost = True

        Else

            ' Without Aero the note is first detached from the desktop parent, because TopMost
            ' alone does not lift a child window above other windows.
            SetParent(Me.Handle, 0)
            Me.TopMost = True

        End If
    End Sub


    Private Sub 最背面に表示ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click

        Call IsAeroEnabled()

        If IsAeroEnabled() = True Then

            Me.TopMost = False

        Else
            Me.TopMost = False

            Dim HWNDtop As IntPtr = FindWindow(Nothing, "Program Manager")

            Dim HWNDback As IntPtr = FindWindow("WorkerW", Nothing)

            If IsWindowVisible(HWNDback) = 0 Then
                SetParent(Me.Handle, HWNDtop)
            Else
                SetParent(Me.Handle, HWNDback)
            End If
        End If

    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim regsub As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" & Label2.Text, True)

        Dim DateTimeNow As System.DateTime = DateTime.Now
        Dim timertimeNOW As String = DateTimeNow.ToString("yyyy/MM/dd HH:mm")

        Label5.Text = timertimeNOW

        ' The alarm time is reread on every tick, so a value written elsewhere while the timer
        ' runs is picked up, and it is shown as Label1's tooltip.
        Label6.Text = regsub.GetValue("timertime", "")

        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Me.Label1, "タイマー設定時間 " & Label6.Text)
        End If

        ' Matching is by exact minute string, so the alarm fires on the first tick within the
        ' stored minute; the timer then stops and the value is deleted so it fires only once.
        If Label5.Text = Label6.Text Then
            Timer1.Enabled = False
            Call IsAeroEnabled()

            If IsAeroEnabled() = True Then

                Me.Activate()
                Me.TopMost = True

            Else

                SetParent(Me.Handle, 0)
                Me.Activate()
                Me.TopMost = True

            End If

            regsub.DeleteValue("timertime")
            MsgBox("タイマーで設定した時間が来ました。")

        End If
        regsub.Close()
    End Sub


    Private Sub タイマーToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles タイマーToolStripMenuItem.Click

        Dim frm10 As New Form10
        frm10.Show()
        ' all carries this note's identity to Form10, and starting Timer1 lets the tick handler
        ' poll for whatever alarm time appears in the subkey.
        all = Label2.Text
        Timer1.Start()
    End Sub

End Class
