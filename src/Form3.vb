' Shows one desktop note whose text is copied from Form1.TextBox1 and whose key, held in
' Label2.Text, names both a registry subkey under Software\ねこまみれふせん and a .txt file in the texts
' folder. Load reads the font, picks the key from count, all or aika, places the window and sets
' its z-order, then resumes any pending timer. Moves are saved to the subkey as they happen. The
' edit actions hand the key to Form8 through count and all before closing, and the close item
' removes the file, the log entry's source and the subkey.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Text
Imports System.IO

Public Class Form3
    ''' <summary>
    ''' Finds top-level windows by class or title, so the note can be re-parented under the
    ''' desktop's windows.
    ''' </summary>
    <DllImport("USER32.DLL", CharSet:=CharSet.Auto)> _
    Private Shared Function FindWindow( _
        ByVal lpClassName As String, _
        ByVal lpWindowName As String) _
    As IntPtr

    End Function
    ''' <summary>
    ''' Passing IntPtr.Zero as the new parent turns the note back into a top-level window.
    ''' </summary>
    <DllImport("USER32.DLL", CharSet:=CharSet.Auto)> _
    Private Shared Function SetParent( _
        ByVal hWndChild As IntPtr, _
        ByVal hWndNewParent As IntPtr) _
    As IntPtr

    End Function

    ''' <summary>
    ''' Each handler opens this key and closes it again, so no key stays open between events.
    ''' </summary>
    Dim reg As Microsoft.Win32.RegistryKey

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Both the form and Label1 record the press point, because the drag in Form3_MouseMove
        ' handles both.
        AddHandler Me.MouseDown, AddressOf Form3_MouseDown
        AddHandler Label1.MouseDown, AddressOf Form3_MouseDown
    End Sub

    ''' <summary>
    ''' Sets count to 1 and all to this note's key before Form8 opens, then closes this note;
    ''' Label1_DoubleClick and the edit menu item follow the same steps.
    ''' </summary>
    Private Sub Form3_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim frm8 As New Form8()
        count = 1
        all = Label2.Text
        frm8.Show()

        Me.Close()
    End Sub

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ToolTip1 = New ToolTip(Me.components)

        ' An empty fontname keeps the designer font; otherwise fontsize must convert to Single.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)

        Dim name As String = regKey.GetValue("fontname")
        Dim size As String = regKey.GetValue("fontsize")


        If name = "" Then
        Else
            Label1.Font = New Font(name, CSng(size))
        End If

       
        ' count = 1 reopens the key passed in all; any other value takes the key from aika.
        If count = 1 Then
            Label2.Text = all
        Else
            Label2.Text = aika
        End If
        Label1.Text = Form1.TextBox1.Text

        ' CreateSubKey opens the key or creates it, so later writes to it succeed.
        reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.Close()

        If Form1.TextBox2.Text = "" Then
        Else
            ' Manual start is needed, or the default start position would replace Location.
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(Form1.TextBox2.Text, Form1.TextBox3.Text)
        End If

        Me.ContextMenuStrip = ContextMenuStrip1

        Module1.IsAeroEnabled()
        ' Without Aero, the note becomes a child of WorkerW when that window is visible, otherwise
        ' of Program Manager.
        If Module1.IsAeroEnabled() = True Then

            Call SetWindowPos(Me.Handle, 1, 0, 0, 0, 0, 3 Or 16)
        Else
            Dim hFolder As IntPtr
            Dim hWorker As IntPtr

            hFolder = FindWindow(Nothing, "Program Manager")
            hWorker = FindWindow("WorkerW", Nothing)
            If IsWindowVisible(hWorker) = 0 Then
                SetParent(Me.Handle, hFolder)
            Else
                SetParent(Me.Handle, hWorker)
            End If
        End If

        Dim FormName As String
        ' The integer 3 is stored as the string "3".
        FormName = 3
        reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.SetValue("FormName", FormName)

        If reg.GetValue("timertime") = Nothing Then
        Else
            Dim dt As DateTime = DateTime.Now
            Dim tstr As String = dt.ToString("yyyy/MM/dd HH:mm")
            Dim timers As String = reg.GetValue("timertime")

            ' The zero-padded fixed-width format makes string order follow time order. An expired
            ' time is deleted; otherwise Timer1 keeps checking.
            If tstr > timers Then
                reg.DeleteValue("timertime")
            Else
                Timer1.Start()
            End If
        End If
        reg.Close()

    End Sub

    Private Sub この付箋を閉じるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles この付箋を閉じるToolStripMenuItem.Click
        Dim filepath As String
        '出力先のファイルパス
        filepath = texts & "\" & Label2.Text & ".txt"

        ' The file is removed first, while Label2.Text still names it.
        File.Delete(filepath)

        If Form1.ログをとるToolStripMenuItem.Checked = True Then
            Dim logfile As String
            logfile = loglog & "\log.txt"

            ' Appends to log.txt in code page 932.
            Dim sw As New StreamWriter(logfile, True, _
          System.Text.Encoding.GetEncoding(932))
            Dim dt As DateTime = DateTime.Now
            sw.Write(vbCrLf & "終了日")
            sw.Write(dt.ToString() & vbCrLf)
            sw.Write(Label1.Text & vbCrLf)
            sw.Close()


        End If

        ' Removes the whole subkey with all its values, timertime included.
        Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん\" & Label2.Text)

        Me.Close()

    End Sub

    Private Sub Form3_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        ' Every move, dragging included, writes X and Y at once, so the last position survives a
        ' restart.
        locaX = Me.Location.X
        Label3.Text = locaX
        locaY = Me.Location.Y
        Label4.Text = locaY
        reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & Label2.Text)
        reg.SetValue("LocationX", locaX)
        reg.SetValue("LocationY", locaY)
        reg.Close()
    End Sub

    Private Sub Label1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick
        Dim frm8 As New Form8()
        count = 1
        all = Label2.Text
        frm8.Show()
        Me.Close()
    End Sub

    Private mousePoint As Point
    Private Sub Form3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Coordinates are relative to whichever control was pressed, and MouseMove reads them from
        ' the same control.
        mousePoint = New Point(e.X, e.Y)
    End Sub

    Private Sub Form3_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Label1.MouseMove
        '移動中の処理（移動中のみ毎回呼ばれる）
        If (e.Button And System.Windows.Forms.MouseButtons.Left) = _
           System.Windows.Forms.MouseButtons.Left Then

            '移動方向計算
            Me.Left = Me.Left + (e.X - Me.mousePoint.X)
            ' Example: pressed at (10,5) and now at (14,2), the window moves +4 left and −3 top,
            ' bringing the cursor back to (10,5) relative to the control.
            Me.Top = Me.Top + (e.Y - Me.mousePoint.Y)
        End If
    End Sub


    ''' <summary>
    ''' Changes Label1's font and color only; nothing is written to the registry.
    ''' </summary>
    Private Sub フォントの変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FontDialog1.FontMustExist = True

        If FontDialog1.ShowDialog() = DialogResult.OK Then
            Label1.Font = FontDialog1.Font
            Label1.ForeColor = FontDialog1.Color
        End If

        FontDialog1.Dispose()

    End Sub

    Private Sub 内容の変更ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 内容の変更ToolStripMenuItem.Click
        Dim frm8 As New Form8()
        count = 1
        all = Label2.Text
        frm8.Show()

        Me.Close()
    End Sub

    Private Sub 最前面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最前面に表示ToolStripMenuItem.Click
        Module1.IsAeroEnabled()
        If Module1.IsAeroEnabled() = True Then
            TopMost = True
        Else
            ' Without Aero, the note is made top-level again before TopMost is set.
            SetParent(Me.Handle, IntPtr.Zero)
            TopMost = True
            
        End If
    End Sub

    Private Sub 最背面に表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最背面に表示ToolStripMenuItem.Click
        Module1.IsAeroEnabled()
        If Module1.IsAeroEnabled() = True Then
            TopMost = False
        Else
            ' Mirrors the Load placement, re-parenting under the desktop windows.
            TopMost = False

            Dim hFolder As IntPtr
            Dim hWorker As IntPtr

            hFolder = FindWindow(Nothing, "Program Manager")
            hWorker = FindWindow("WorkerW", Nothing)
            If IsWindowVisible(hWorker) = 0 Then
                SetParent(Me.Handle, hFolder)
            Else
                SetParent(Me.Handle, hWorker)
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" & Label2.Text, True)
        Dim dt As DateTime = DateTime.Now
        Dim todaytime As String = dt.ToString("yyyy/MM/dd HH:mm")


        Label5.Text = todaytime

        ' A missing timertime gives an empty label and no tooltip.
        Label6.Text = regKey.GetValue("timertime")
        If Label6.Text = "" Then
        Else
            ToolTip1.SetToolTip(Me.Label1, "タイマー設定時間 " & Label6.Text)
        End If

        ' Matches only at minute precision, so a tick must land within the target minute.
        If Label5.Text = Label6.Text Then
            Timer1.Enabled = False
            Module1.IsAeroEnabled()
            If Module1.IsAeroEnabled() = True Then

                Me.Activate()
                TopMost = True
            Else
                SetParent(Me.Handle, IntPtr.Zero)
                Me.Activate()
                TopMost = True
                
            End If
            ' The value is deleted so the alarm does not fire again on the next load.
            regKey.DeleteValue("timertime")
            MsgBox("タイマーで設定した時間が来ました。")
        End If
        regKey.Close()
    End Sub

    Private Sub タイマーToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles タイマーToolStripMenuItem.Click

        Dim frm10 As New Form10()

        frm10.Show()
        all = Label2.Text
        ' The timer starts right away, so later ticks pick up a timertime value written to this
        ' note's key.
        Timer1.Start()
    End Sub
End Class
